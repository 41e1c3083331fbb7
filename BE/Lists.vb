''' <summary>
''' Lists with their items. GetListItemsRows follows the relation from Lists.GID to
''' ListItems.fListGID, which enforces no constraint.
''' </summary>
Public Class Lists
    Inherits DataSet

    Private ReadOnly tableLists As ListsDataTable = New ListsDataTable()
    Private ReadOnly tableListItems As ListItemsDataTable = New ListItemsDataTable()

    Public Sub New()
        Me.DataSetName = "Lists"
        Me.Tables.Add(Me.tableLists)
        Me.Tables.Add(Me.tableListItems)
        ' Relations.Add needs both tables already in this dataset, so the two Tables.Add calls
        ' must come first. The final False creates no constraints. An item whose fListGID matches
        ' no list is therefore accepted, and removing a list leaves its items in place.
        ' GetListItemsRows looks the relation up again by the name Lists_ListItems, so renaming it
        ' here breaks that call.
        Me.Relations.Add("Lists_ListItems", Me.tableLists.Columns("GID"), Me.tableListItems.Columns("fListGID"), False)
    End Sub

    Public ReadOnly Property _Lists() As ListsDataTable
        Get
            Return Me.tableLists
        End Get
    End Property

    Public ReadOnly Property ListItems() As ListItemsDataTable
        Get
            Return Me.tableListItems
        End Get
    End Property

    Public Class ListsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("Lists")
            ' GID is the key, so a second row with the same GID, or a row without one, is refused
            ' when added.
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            Me.Columns.Add("Comment", GetType(String))
            ' ExecuteInThreads has no default value and no null setter. On a new row it holds
            ' DBNull, so its getter throws until a value is assigned.
            Me.Columns.Add("ExecuteInThreads", GetType(Boolean))
        End Sub

        ''' <summary>
        ''' Counts every entry in Rows, including rows deleted but not yet accepted. It returns zero
        ''' for an empty table.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return Me.Rows.Count
            End Get
        End Property

        Public Function NewListsRow() As ListsRow
            Return CType(Me.NewRow(), ListsRow)
        End Function

        Public Sub AddListsRow(ByVal row As ListsRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ListsRow(builder)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ListsRow)
        End Function
    End Class

    Public Class ListItemsDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ListItems")
            Me.PrimaryKey = New DataColumn() {Me.Columns.Add("GID", GetType(Guid))}
            ' This column is the child end of Lists_ListItems. Since the relation has no
            ' constraint, nothing requires the value to match a GID in Lists.
            Me.Columns.Add("fListGID", GetType(Guid))
            ' No uniqueness or ordering is enforced on SeqNum, so two items of one list may share
            ' a number.
            Me.Columns.Add("SeqNum", GetType(Integer))
            ' No table in this dataset is tied to this column. The example program fills it with
            ' the GID of a test case.
            Me.Columns.Add("fTestCaseGID", GetType(Guid))
            Me.Columns.Add("Name", GetType(String))
            Me.Columns.Add("Description", GetType(String))
            Me.Columns.Add("Inactive", GetType(Boolean))
        End Sub

        Public Function NewListItemsRow() As ListItemsRow
            Return CType(Me.NewRow(), ListItemsRow)
        End Function

        Public Sub AddListItemsRow(ByVal row As ListItemsRow)
            Me.Rows.Add(row)
        End Sub

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ListItemsRow(builder)
        End Function

        ''' <summary>
        ''' Arrays of rows that the table hands out, such as the child rows of a relation, are
        ''' created with this type. That is why the cast in GetListItemsRows holds.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ListItemsRow)
        End Function
    End Class

    Public Class ListsRow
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
                ' Throws while the column is still DBNull, which is the state of every new row.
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

        Public Function GetListItemsRows() As ListItemsRow()
            ' Returns the items whose fListGID equals this row's GID, or an empty array when there
            ' are none. Nothing here sorts them by SeqNum, so a caller that needs order must sort
            ' them itself.
            Return CType(Me.GetChildRows("Lists_ListItems"), ListItemsRow())
        End Function
    End Class

    Public Class ListItemsRow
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

        Public Property fListGID() As Guid
            Get
                Return CType(Me("fListGID"), Guid)
            End Get
            Set(ByVal value As Guid)
                Me("fListGID") = value
            End Set
        End Property

        Public Property SeqNum() As Integer
            Get
                ' Throws after SetSeqNumNull, or on a row whose SeqNum was never set.
                Return CType(Me("SeqNum"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SeqNum") = value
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

        Public Sub SetSeqNumNull()
            Me("SeqNum") = Convert.DBNull
        End Sub

        Public Sub SetfTestCaseGIDNull()
            Me("fTestCaseGID") = Convert.DBNull
        End Sub

        ''' <summary>
        ''' This is the only IsNull helper in this dataset. Call it before reading fTestCaseGID,
        ''' whose getter throws on DBNull.
        ''' </summary>
        Public Function IsfTestCaseGIDNull() As Boolean
            Return Me.IsNull("fTestCaseGID")
        End Function

        Public Sub SetNameNull()
            Me("Name") = Convert.DBNull
        End Sub

        Public Sub SetDescriptionNull()
            Me("Description") = Convert.DBNull
        End Sub
    End Class

End Class
