'----------------------------------------------------------------------------------------------
'Stand-in for Microsoft's ADODB, a Windows COM library that can't be had here. It holds only
'the members that CostForm.vb calls: a Connection opens the file named by AttachDBFileName as
'an SQLite database through Mono.Data.Sqlite, and a Recordset holds the rows of its query.
'----------------------------------------------------------------------------------------------

Public Enum CursorLocationEnum
    adUseClient = 3
End Enum

Public Enum CursorTypeEnum
    adOpenForwardOnly = 0
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum

Public Class Connection
    Public ConnectionString As String
    Friend Conn As SqliteConnection

    ' Provider, Data Source, Initial Catalog and Integrated Security are left alone. A missing
    ' file is an error, not a new empty database.
    Public Sub Open()
        Dim Parts As New DbConnectionStringBuilder
        Parts.ConnectionString = ConnectionString
        Conn = New SqliteConnection("Data Source=" & CStr(Parts("AttachDBFileName")) & ";FailIfMissing=True")
        Conn.Open()
    End Sub

    Public Sub Close()
        Conn.Close()
    End Sub
End Class

Public Class Field
    Public Value As Object
End Class

Public Class Recordset
    Public CursorLocation As CursorLocationEnum
    Private Rows As DataView
    Private Position As Integer

    ' The rows are read at once, with the first one current.
    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
        Dim Table As New DataTable
        Dim Adapter As New SqliteDataAdapter(Source, ActiveConnection.Conn)
        Adapter.Fill(Table)
        Rows = Table.DefaultView
        Position = 0
    End Sub

    Public Sub Close()
        Rows = Nothing
    End Sub

    Public ReadOnly Property BOF() As Boolean
        Get
            BOF = Rows.Count = 0
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            EOF = Position >= Rows.Count
        End Get
    End Property

    ' ADO's list form, "BlockName ASC, UtilityRef ASC", is also DataView's.
    Public WriteOnly Property Sort() As String
        Set(ByVal Value As String)
            Rows.Sort = Value
        End Set
    End Property

    Public Sub MoveFirst()
        Position = 0
    End Sub

    Public Sub MoveNext()
        Position = Position + 1
    End Sub

    Public ReadOnly Property Fields(ByVal Name As String) As Field
        Get
            If EOF Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
            Fields = New Field
            Fields.Value = Rows(Position)(Name)
        End Get
    End Property
End Class
