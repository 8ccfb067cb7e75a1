' Stand-in for the ADODB COM library (ADO with the Jet engine), which these machines lack. It holds
' only the members that konv2 calls and hands the SQL to SQLite through Mono.Data.Sqlite: the file
' that Data Source names is an SQLite database file, still named .mdb.

Public Enum CursorTypeEnum
    adOpenDynamic = 2
End Enum

Public Enum LockTypeEnum
    adLockOptimistic = 3
End Enum

Public Class Connection
    Friend Db As SqliteConnection

    ''' <summary>Opens the file that Data Source names. A missing file is an error, never a new base.</summary>
    Public Sub Open(ByVal ConnectionString As String)
        Dim path As String = Regex.Match(ConnectionString, "Data Source=([^;]*)", RegexOptions.IgnoreCase).Groups(1).Value
        Db = New SqliteConnection("Data Source=" & MustExist(path))
        Db.Open()
    End Sub

    Public Sub Close()
        Db.Close()
        Db = Nothing
    End Sub

    Friend Shared Function MustExist(ByVal path As String) As String
        If Not File.Exists(path) Then Throw New FileNotFoundException("Could not find file '" & path & "'.", path)
        Return path
    End Function
End Class

Public Class Command
    Public CommandText As String
    Public ActiveConnection As Connection

    ''' <summary>
    ''' Runs CommandText, with Parameters (an array of values) for its ? placeholders. Jet's
    ''' INSERT INTO T IN 'file' SELECT * FROM T appends the rows of T to table T of that file,
    ''' matching the columns by name.
    ''' </summary>
    Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByVal Parameters As Object = Nothing) As Recordset
        Dim copy As Match = Regex.Match(CommandText, "^\s*INSERT\s+INTO\s+(\w+)\s+IN\s+'((?:[^']|'')*)'\s+SELECT\s+\*\s+FROM\s+(\w+)\s*;?\s*$", RegexOptions.IgnoreCase)
        Dim rs As New Recordset
        If Not copy.Success Then
            RecordsAffected = rs.Load(ActiveConnection, CommandText, Parameters)
            Return rs
        End If
        rs.Load(ActiveConnection, "ATTACH DATABASE ? AS target", {Connection.MustExist(copy.Groups(2).Value.Replace("''", "'"))})
        Try
            rs.Load(ActiveConnection, "SELECT * FROM main.[" & copy.Groups(3).Value & "] LIMIT 0", Nothing)
            Dim names As String = "[" & String.Join("], [", rs.Names) & "]"
            RecordsAffected = rs.Load(ActiveConnection, "INSERT INTO target.[" & copy.Groups(1).Value & "] (" & names & ") SELECT " & names & " FROM main.[" & copy.Groups(3).Value & "]", Nothing)
        Finally
            rs.Load(ActiveConnection, "DETACH DATABASE target", Nothing)
        End Try
        Return New Recordset
    End Function
End Class

Public Class Field
    Private ReadOnly Rs As Recordset
    Private ReadOnly Index As Integer

    Friend Sub New(ByVal rs As Recordset, ByVal index As Integer)
        Me.Rs = rs
        Me.Index = index
    End Sub

    ''' <summary>The field in the current row; NULL reads as DBNull.Value. Update writes a changed value back.</summary>
    Public Property Value() As Object
        Get
            Return Rs.Rows(Rs.Position)(Index)
        End Get
        Set(ByVal v As Object)
            Rs.Rows(Rs.Position)(Index) = v
            If Not Rs.Changed.Contains(Index) Then Rs.Changed.Add(Index)
        End Set
    End Property
End Class

''' <summary>
''' The rows of a query, read at once. Open also reads each row's rowid, so that Update can write the
''' changed fields back to that row of the table the query reads.
''' </summary>
Public Class Recordset
    Private Const RowId As String = "rowid__"
    Friend Names As String() = {}
    Friend Rows As New List(Of Object())
    Friend Changed As New List(Of Integer)
    Friend Position As Integer
    Private Conn As Connection
    Private Table As String

    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, ByVal CursorType As CursorTypeEnum, ByVal LockType As LockTypeEnum)
        Table = Regex.Match(Source, "\bFROM\s+\[?(\w+)", RegexOptions.IgnoreCase).Groups(1).Value
        Load(ActiveConnection, Regex.Replace(Source, "^\s*SELECT\s", "SELECT rowid AS " & RowId & ", ", RegexOptions.IgnoreCase), Nothing)
    End Sub

    ''' <summary>Runs sql and keeps the rows it returns; gives the count of rows it changed.</summary>
    Friend Function Load(ByVal connection As Connection, ByVal sql As String, ByVal parameters As Object) As Integer
        Conn = connection
        Using cmd As New SqliteCommand(sql, connection.Db)
            If parameters IsNot Nothing Then
                For Each p As Object In parameters
                    cmd.Parameters.Add(New SqliteParameter With {.Value = p})
                Next
            End If
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                Names = New String(reader.FieldCount - 1) {}
                For i As Integer = 0 To reader.FieldCount - 1
                    Names(i) = reader.GetName(i)
                Next
                Rows.Clear()
                While reader.Read()
                    Dim row As Object() = New Object(reader.FieldCount - 1) {}
                    reader.GetValues(row)
                    Rows.Add(row)
                End While
                Position = 0
                Return reader.RecordsAffected
            End Using
        End Using
    End Function

    ''' <summary>An error on an empty set, as ADO gives.</summary>
    Public Sub MoveFirst()
        If Rows.Count = 0 Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.")
        Position = 0
        Changed.Clear()
    End Sub

    Public Sub MoveNext()
        Position += 1
        Changed.Clear()
    End Sub

    Public ReadOnly Property EOF() As Boolean
        Get
            Return Position >= Rows.Count
        End Get
    End Property

    Public ReadOnly Property Fields(ByVal Name As String) As Field
        Get
            Dim index As Integer = Array.FindIndex(Names, Function(n) String.Equals(n, Name, StringComparison.OrdinalIgnoreCase))
            If index < 0 Then Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
            Return New Field(Me, index)
        End Get
    End Property

    Public Sub Update()
        If Changed.Count = 0 Then Return
        Dim sets As New List(Of String)
        Dim values As New List(Of Object)
        For Each i As Integer In Changed
            sets.Add("[" & Names(i) & "] = ?")
            values.Add(Rows(Position)(i))
        Next
        values.Add(Rows(Position)(Array.IndexOf(Names, RowId)))
        Call New Recordset().Load(Conn, "UPDATE [" & Table & "] SET " & String.Join(", ", sets) & " WHERE rowid = ?", values.ToArray())
        Changed.Clear()
    End Sub

    Public Sub Close()
        Rows.Clear()
        Names = New String() {}
    End Sub
End Class
