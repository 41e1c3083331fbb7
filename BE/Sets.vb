''' <summary>
''' A set with its test cases and the parameter values of those test cases.
''' </summary>
Public Class Sets
    Inherits DataSet

    Private ReadOnly tableSets As SetsDataTable = New SetsDataTable()
    Private ReadOnly tableTestCases As TestCasesDataTable = New TestCasesDataTable()
    Private ReadOnly tableParamValues As ParamValuesDataTable = New ParamValuesDataTable()

    Public Sub New()
        Me.DataSetName = "Sets"
        Me.Tables.Add(Me.tableSets)
        Me.Tables.Add(Me.tableTestCases)
        ' No relation is added among the three tables, so nothing checks the links between them
        ' and there is no child-row helper as in Lists. A set's test cases are found by filtering
        ' TestCases on fSetGID, and parameter values by filtering ParamValues on fTestCaseGID.
        Me.Tables.Add(Me.tableParamValues)
    End Sub

    Public ReadOnly Property _Sets() As SetsDataTable
        Get
            Return Me.tableSets
        End Get
    End Property

    Public ReadOnly Property TestCases() As TestCasesDataTable
        Get
            Return Me.tableTestCases
        End Get
    End Property

    Public ReadOnly Property ParamValues() As ParamValuesDataTable
        Get
            Return Me.tableParamValues
        End Get
    End Property

    Public Class SetsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Sets")
            ' GID is the only key. Adding a duplicate GID, or a row without one, throws.
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            Me.Columns.Add("Comment", GetType(String))
            ' Like every Boolean column here, ExecuteInThreads has no default, so it stays DBNull
            ' and its getter throws until it is set.
            Me.Columns.Add("ExecuteInThreads", GetType(Boolean))
        End Sub

        Public Function NewSetsRow() As SetsRow
            Return CType(Me.NewRow(), SetsRow)
        End Function

        Public Sub AddSetsRow(ByVal row As SetsRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New SetsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(SetsRow)
        End Function
    End Class

    ''' <summary>
    ''' This table has the same name as the table in BE.TestCases but different columns. It adds
    ''' fSetGID, SeqNum, fTestCaseGID and Inactive, and lacks Comment and _Namespace, so the two
    ''' typed tables are not interchangeable.
    ''' </summary>
    Public Class TestCasesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("TestCases")
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            ' Holds the GID of the owning set. Nothing checks this value against the Sets table.
            Me.Columns.Add("fSetGID", GetType(Guid))
            ' No ordering or uniqueness is enforced, so two test cases in one set may carry the
            ' same SeqNum.
            Me.Columns.Add("SeqNum", GetType(Integer))
            ' This value is separate from the row's own GID. ParamValues rows also carry an
            ' fTestCaseGID, and no relation here says which of the two columns they match.
            Me.Columns.Add("fTestCaseGID", GetType(Guid))
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            ' Inactive has no null setter but starts as DBNull on a new row, so it must be
            ' assigned before it is read.
            Me.Columns.Add("Inactive", GetType(Boolean))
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
    ''' Only GID is unique here. The same ParamName can therefore appear twice for one fTestCaseGID,
    ''' and nothing in this table chooses between the two rows.
    ''' </summary>
    Public Class ParamValuesDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ParamValues")
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("fTestCaseGID", GetType(Guid))
            ' ParamName and ParamValue are plain strings. Any parsing of the value is left to the
            ' caller.
            Me.Columns.Add("ParamName", GetType(String))
            Me.Columns.Add("ParamValue", GetType(String))
        End Sub

        Public Function NewParamValuesRow() As ParamValuesRow
            Return CType(Me.NewRow(), ParamValuesRow)
        End Function

        Public Sub AddParamValuesRow(ByVal row As ParamValuesRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ParamValuesRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ParamValuesRow)
        End Function
    End Class

    ''' <summary>
    ''' None of the row classes in this dataset has an IsNull helper. Before reading a column that
    ''' may hold DBNull, call IsNull with its name.
    ''' </summary>
    Public Class SetsRow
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

        Public Property ExecuteInThreads() As Boolean
            Get
                ' Throws InvalidCastException while ExecuteInThreads still holds DBNull.
                Return CType(Me("ExecuteInThreads"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ExecuteInThreads") = value
            End Set
        End Property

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

        Public Property fSetGID() As Guid
            Get
                Return CType(Me("fSetGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fSetGID") = value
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

        Public Property fTestCaseGID() As Guid
            Get
                ' fTestCaseGID can be cleared with SetfTestCaseGIDNull but has no matching check,
                ' so test IsNull("fTestCaseGID") before calling this getter.
                Return CType(Me("fTestCaseGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fTestCaseGID") = value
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

        Public Property Inactive() As Boolean
            Get
                Return CType(Me("Inactive"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Inactive") = value
            End Set
        End Property

        ''' <summary>
        ''' After this call, the SeqNum getter throws until a number is stored again.
        ''' </summary>
        Public Sub SetSeqNumNull()
            Me("SeqNum") = Convert.DBNull
        End Sub

        Public Sub SetfTestCaseGIDNull()
            Me("fTestCaseGID") = Convert.DBNull
        End Sub

        Public Sub SetNameNull()
            Me("Name") = Convert.DBNull
        End Sub

        Public Sub SetDescriptionNull()
            Me("Description") = Convert.DBNull
        End Sub
    End Class

    Public Class ParamValuesRow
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
                ' Nothing checks this value against the TestCases table of this dataset.
                Return CType(Me("fTestCaseGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fTestCaseGID") = value
            End Set
        End Property

        Public Property ParamName() As String
            Get
                Return CType(Me("ParamName"), String)
            End Get
            Set(ByVal value As String)
                Me("ParamName") = value
            End Set
        End Property

        Public Property ParamValue() As String
            Get
                Return CType(Me("ParamValue"), String)
            End Get
            Set(ByVal value As String)
                Me("ParamValue") = value
            End Set
        End Property

        ''' <summary>
        ''' After this call, ParamName reads throw, so code that scans parameters by name must skip
        ''' such rows.
        ''' </summary>
        Public Sub SetParamNameNull()
            Me("ParamName") = Convert.DBNull
        End Sub

        Public Sub SetParamValueNull()
            Me("ParamValue") = Convert.DBNull
        End Sub
    End Class

End Class
