''' <summary>
''' Test cases with their actions. _Namespace is filled only when test cases are read for export.
''' </summary>
Public Class TestCases
    Inherits DataSet

    Private ReadOnly tableTestCases As TestCasesDataTable = New TestCasesDataTable()
    Private ReadOnly tableActions As ActionsDataTable = New ActionsDataTable()

    Public Sub New()
        Me.DataSetName = "TestCases"
        Me.Tables.Add(Me.tableTestCases)
        ' No relation or constraint joins the two tables. A test case's actions are found by
        ' filtering Actions on fTestCaseGID, and an action pointing at no test case is accepted.
        Me.Tables.Add(Me.tableActions)
    End Sub

    Public ReadOnly Property _TestCases() As TestCasesDataTable
        Get
            Return Me.tableTestCases
        End Get
    End Property

    Public ReadOnly Property Actions() As ActionsDataTable
        Get
            Return Me.tableActions
        End Get
    End Property

    Public Class TestCasesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("TestCases")
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            Me.Columns.Add("Comment", GetType(String))
            ' _Namespace has no null helpers. On rows that hold DBNull here the getter throws, so
            ' check IsNull("_Namespace") before reading it.
            Me.Columns.Add("_Namespace", GetType(String))
        End Sub

        Public Function NewTestCasesRow() As TestCasesRow
            Return CType(Me.NewRow(), TestCasesRow)
        End Function

        Public Sub AddTestCasesRow(ByVal row As TestCasesRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New TestCasesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(TestCasesRow)
        End Function
    End Class

    ''' <summary>
    ''' This table shares the name Actions with BE.Actions.ActionsDataTable, but it holds
    ''' fTestCaseGID, fActionGID, SeqNum, fParentActionGID, Inactive and ExpectedException and has
    ''' no ExecutionClass. Code that names these nested types must qualify them with the outer
    ''' class, as Program does.
    ''' </summary>
    Public Class ActionsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Actions")
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("fTestCaseGID", GetType(Guid))
            ' Stores a Guid only. Nothing in this dataset checks it against the rows of
            ' BE.Actions.
            Me.Columns.Add("fActionGID", GetType(Guid))
            Me.Columns.Add("SeqNum", GetType(Integer))
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            ' Nothing checks that this value names another row's GID, so dangling or circular
            ' references between actions are not caught here.
            Me.Columns.Add("fParentActionGID", GetType(Guid))
            Me.Columns.Add("Params", GetType(String))
            Me.Columns.Add("Inactive", GetType(Boolean))
            ' Inactive and ExpectedException have no null setters, yet a new row holds DBNull in
            ' both, so their getters throw until each is assigned.
            Me.Columns.Add("ExpectedException", GetType(Boolean))
        End Sub

        Public Function NewActionsRow() As ActionsRow
            Return CType(Me.NewRow(), ActionsRow)
        End Function

        Public Sub AddActionsRow(ByVal row As ActionsRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ActionsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ActionsRow)
        End Function
    End Class

    Public Class TestCasesRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property GID() As Guid
            Get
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

        Public Property Comment() As String
            Get
                Return CType(Me("Comment"), String)
            End Get
            Set(ByVal value As String)
                Me("Comment") = value
            End Set
        End Property

        Public Property _Namespace() As String
            Get
                Return CType(Me("_Namespace"), String)
            End Get
            Set(ByVal value As String)
                Me("_Namespace") = value
            End Set
        End Property

        ''' <summary>
        ''' Only Name and Description have IsNull helpers. For Comment and _Namespace, use IsNull
        ''' with the column name.
        ''' </summary>
        Public Function IsNameNull() As Boolean
            Return Me.IsNull("Name")
        End Function

        Public Function IsDescriptionNull() As Boolean
            Return Me.IsNull("Description")
        End Function

        Public Sub SetNameNull()
            Me("Name") = Convert.DBNull
        End Sub

        Public Sub SetDescriptionNull()
            Me("Description") = Convert.DBNull
        End Sub

        Public Sub SetCommentNull()
            Me("Comment") = Convert.DBNull
        End Sub
    End Class

    ''' <summary>
    ''' Every getter below casts directly. Read any column that may be DBNull only after checking
    ''' IsNull with the column's name.
    ''' </summary>
    Public Class ActionsRow
        Inherits DataRow

        Friend Sub New(ByVal rb As DataRowBuilder)
            MyBase.New(rb)
        End Sub

        Public Property GID() As Guid
            Get
                Return CType(Me("GID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("GID") = value
            End Set
        End Property

        Public Property fTestCaseGID() As Guid
            Get
                Return CType(Me("fTestCaseGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fTestCaseGID") = value
            End Set
        End Property

        Public Property fActionGID() As Guid
            Get
                Return CType(Me("fActionGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fActionGID") = value
            End Set
        End Property

        Public Property SeqNum() As Integer
            Get
                Return CType(Me("SeqNum"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SeqNum") = value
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

        Public Property fParentActionGID() As Guid
            Get
                ' Throws on a new row or after SetfParentActionGIDNull. Use
                ' IsNull("fParentActionGID") first, since no helper exists.
                Return CType(Me("fParentActionGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fParentActionGID") = value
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

        Public Property Inactive() As Boolean
            Get
                Return CType(Me("Inactive"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Inactive") = value
            End Set
        End Property

        Public Property ExpectedException() As Boolean
            Get
                Return CType(Me("ExpectedException"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ExpectedException") = value
            End Set
        End Property

        ''' <summary>
        ''' After this call, fActionGID is DBNull and its getter throws.
        ''' </summary>
        Public Sub SetfActionGIDNull()
            Me("fActionGID") = Convert.DBNull
        End Sub

        Public Sub SetSeqNumNull()
            Me("SeqNum") = Convert.DBNull
        End Sub

        Public Sub SetNameNull()
            Me("Name") = Convert.DBNull
        End Sub

        Public Sub SetDescriptionNull()
            Me("Description") = Convert.DBNull
        End Sub

        Public Sub SetfParentActionGIDNull()
            Me("fParentActionGID") = Convert.DBNull
        End Sub

        Public Sub SetParamsNull()
            Me("Params") = Convert.DBNull
        End Sub
    End Class

End Class
