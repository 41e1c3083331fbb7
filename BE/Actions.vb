''' <summary>
''' One action a row, keyed by GID.
''' </summary>
Public Class Actions
    Inherits DataSet

    ''' <summary>
    ''' This instance is created with the dataset and returned as is by _Actions, so rows added
    ''' through that property belong to this dataset.
    ''' </summary>
    Private ReadOnly tableActions As ActionsDataTable = New ActionsDataTable()

    Public Sub New()
        Me.DataSetName = "Actions"
        Me.Tables.Add(Me.tableActions)
    End Sub

    Public ReadOnly Property _Actions() As ActionsDataTable
        Get
            Return Me.tableActions
        End Get
    End Property

    Public Class ActionsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Actions")
            ' Columns.Add returns the new column, so GID is created and made the key in one
            ' statement. The key makes GID unique and non-null, so adding a row whose GID is
            ' already present, or a row with no GID set, throws.
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            Me.Columns.Add("ExecutionClass", GetType(String))
            Me.Columns.Add("Params", GetType(String))
        End Sub

        ''' <summary>
        ''' The new row is detached and every column holds DBNull. It joins the table only through
        ''' AddActionsRow, and its GID must be set before that call.
        ''' </summary>
        Public Function NewActionsRow() As ActionsRow
            Return CType(Me.NewRow(), ActionsRow)
        End Function

        Public Sub AddActionsRow(ByVal row As ActionsRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            ' NewRow calls this override, so every row the table creates is an ActionsRow and the
            ' cast in NewActionsRow holds.
            Return New ActionsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ActionsRow)
        End Function
    End Class

    Public Class ActionsRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property GID() As Guid
            Get
                ' Each getter casts the stored value, so a column holding DBNull makes it throw
                ' InvalidCastException. This class has no IsNull helpers, so callers check IsNull
                ' on the column first.
                Return CType(Me("GID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("GID") = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return CType(Me("Name"), String)
            End Get
            Set(ByVal value As String)
                Me("Name") = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return CType(Me("Description"), String)
            End Get
            Set(ByVal value As String)
                Me("Description") = value
            End Set
        End Property

        Public Property ExecutionClass() As String
            Get
                Return CType(Me("ExecutionClass"), String)
            End Get
            Set(ByVal value As String)
                Me("ExecutionClass") = value
            End Set
        End Property

        Public Property Params() As String
            Get
                Return CType(Me("Params"), String)
            End Get
            Set(ByVal value As String)
                Me("Params") = value
            End Set
        End Property

        Public Sub SetNameNull()
            ' Stores Convert.DBNull. After this call, the Name getter throws until a new value is
            ' set.
            Me("Name") = Convert.DBNull
        End Sub

        Public Sub SetDescriptionNull()
            Me("Description") = Convert.DBNull
        End Sub

        Public Sub SetExecutionClassNull()
            Me("ExecutionClass") = Convert.DBNull
        End Sub

        Public Sub SetParamsNull()
            Me("Params") = Convert.DBNull
        End Sub
    End Class

End Class
