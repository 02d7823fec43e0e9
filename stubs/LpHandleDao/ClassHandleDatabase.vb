' Stand-in for ClassHandleDatabase of the maker's database library (Access .mdb files through
' Jet). This one opens SQLite files under the same names through Mono.Data.Sqlite, and turns
' the few Access SQL forms that the program uses and SQLite rejects into SQLite's own.
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Keeps one SQLite connection per instance, opened from ConnectionPath by ConnectionOpen, which
''' closes any earlier connection first. Every query member needs that connection open and otherwise
''' throws InvalidOperationException. Execute, DataTable and the scalar readers first pass their SQL
''' through ToSqlite. ToSqlite rewrites each recognised function call after rewriting its arguments.
''' It then turns TOP, DELETE with * and joined DELETE or UPDATE into LIMIT, EXISTS and UPDATE…FROM
''' forms, finding closing brackets, commas and WHERE by a scan that skips quotes and nested
''' parentheses. Rows are appended in three steps that share msNewTable and mNewFields: AddNew names
''' the table and clears the buffer, and AddData sets one field, replacing an earlier value of the
''' same name regardless of case. AddUpdate then empties the buffer and runs a parameterised INSERT
''' built from it.
''' </summary>
Public Class ClassHandleDatabase

    Private mConnection As SqliteConnection
    Private msNewTable As String
    Private mNewFields As New List(Of KeyValuePair(Of String, Object))

    Public Property ConnectionPath As String

    ' The code's paths use \ ; MONO_IOMAP does not reach the native library.
    Friend Shared Function ToNativePath(ByVal sPath As String) As String
        Return sPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    Friend Shared Function OpenFile(ByVal sPath As String) As SqliteConnection
        ' Jet fails on a missing file; SQLite would create an empty one.
        Dim cn As New SqliteConnection("Data Source=" & ToNativePath(sPath) & ";FailIfMissing=True;Pooling=False")
        cn.Open()
        Return cn
    End Function

    Public Sub ConnectionOpen(Optional ByVal s As String = "")
        ConnectionClose()
        mConnection = OpenFile(ConnectionPath)
    End Sub

    Public Sub ConnectionClose(Optional ByVal s As String = "")
        If mConnection IsNot Nothing Then
            mConnection.Close()
            mConnection.Dispose()
            mConnection = Nothing
        End If
    End Sub

    Public Sub ConnectionDispose()
        ConnectionClose()
    End Sub

    Private Function NewCommand(ByVal sSql As String, ByVal values() As Object) As SqliteCommand
        If mConnection Is Nothing Then Throw New InvalidOperationException("The database is not open: " & ConnectionPath)
        Return NewCommand(mConnection, sSql, values)
    End Function

    ' A command on cn whose ? placeholders take values in order.
    Friend Shared Function NewCommand(ByVal cn As SqliteConnection, ByVal sSql As String, ByVal values() As Object) As SqliteCommand
        Dim cmd As SqliteCommand = cn.CreateCommand()
        cmd.CommandText = sSql
        If values IsNot Nothing Then
            For Each v As Object In values
                cmd.Parameters.Add(New SqliteParameter() With {.Value = If(v, DBNull.Value)})
            Next
        End If
        Return cmd
    End Function

    ' One statement; values fill its ? placeholders in order.
    Public Sub Execute(ByVal sSql As String, ByVal ParamArray values() As Object)
        Using cmd As SqliteCommand = NewCommand(ToSqlite(sSql), values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function DataTable(ByVal sSql As String) As DataTable
        Dim dt As New DataTable
        Using cmd As SqliteCommand = NewCommand(ToSqlite(sSql), Nothing)
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                dt.Load(reader)
            End Using
        End Using
        Return dt
    End Function

    Private Function Scalar(ByVal sSql As String) As Object
        Using cmd As SqliteCommand = NewCommand(ToSqlite(sSql), Nothing)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function ExecuteScalarString(ByVal sSql As String) As String
        Dim o As Object = Scalar(sSql)
        If o Is Nothing OrElse IsDBNull(o) Then Return ""
        Return o.ToString()
    End Function

    Public Function ExecuteScalarInteger(ByVal sSql As String) As Integer
        Dim o As Object = Scalar(sSql)
        If o Is Nothing OrElse IsDBNull(o) Then Return 0
        Return Convert.ToInt32(o)
    End Function

    Public Function IsExistTable(ByVal sTable As String) As Boolean
        Using cmd As SqliteCommand = NewCommand("SELECT COUNT(*) FROM sqlite_master WHERE type IN ('table','view') AND name=? COLLATE NOCASE", New Object() {sTable})
            Return Convert.ToInt32(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Public Function IsExistDbField(ByVal sTable As String, ByVal sField As String) As Boolean
        Using dt As DataTable = DataTable("PRAGMA table_info([" & sTable & "])")
            For Each row As DataRow In dt.Rows
                If String.Equals(CStr(row("name")), sField, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
        End Using
        Return False
    End Function

    ' A DAO-style append of one row: AddNew, AddData for each field, AddUpdate.
    Public Sub AddNew(ByVal sTable As String)
        msNewTable = sTable
        mNewFields.Clear()
    End Sub

    Public Sub AddData(ByVal sField As String, ByVal value As Object)
        mNewFields.RemoveAll(Function(f) String.Equals(f.Key, sField, StringComparison.OrdinalIgnoreCase))
        mNewFields.Add(New KeyValuePair(Of String, Object)(sField, value))
    End Sub

    Public Sub AddUpdate()
        Dim names As New List(Of String)
        Dim marks As New List(Of String)
        Dim values As New List(Of Object)
        For Each f As KeyValuePair(Of String, Object) In mNewFields
            names.Add("[" & f.Key & "]")
            marks.Add("?")
            values.Add(f.Value)
        Next
        mNewFields.Clear()
        Execute("INSERT INTO [" & msNewTable & "] (" & String.Join(",", names) & ") VALUES (" & String.Join(",", marks) & ")", values.ToArray())
    End Sub

    '
    ' Access SQL that SQLite rejects, in the forms the program writes them.
    '
    Friend Shared Function ToSqlite(ByVal sSql As String) As String
        Dim s As String = sSql.Trim().TrimEnd(";"c).Trim()
        s = RewriteCalls(s)

        Dim m As Match = Regex.Match(s, "^SELECT\s+TOP\s+(\d+)\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then s = "SELECT " & m.Groups(2).Value & " LIMIT " & m.Groups(1).Value

        m = Regex.Match(s, "^DELETE\s+(?:\S+\.)?\*\s+FROM\s+(\S+)\s+INNER\s+JOIN\s+(\S+)\s+ON\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            Dim sOn As String = Nothing, sWhere As String = Nothing
            SplitAtWhere(m.Groups(3).Value, sOn, sWhere)
            Return "DELETE FROM " & m.Groups(1).Value & " WHERE EXISTS (SELECT 1 FROM " & m.Groups(2).Value & " WHERE (" & sOn & ")" & If(sWhere Is Nothing, "", " AND (" & sWhere & ")") & ")"
        End If
        s = Regex.Replace(s, "^DELETE\s+(?:\S+\.)?\*\s+FROM\s+", "DELETE FROM ", RegexOptions.IgnoreCase)

        m = Regex.Match(s, "^UPDATE\s+(\S+)\s+INNER\s+JOIN\s+(\S+)\s+ON\s+(.*?)\s+SET\s+(.*)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If m.Success Then
            Dim sSet As String = Nothing, sWhere As String = Nothing
            SplitAtWhere(m.Groups(4).Value, sSet, sWhere)
            Dim assignments As New List(Of String)
            For Each a As String In SplitTopLevel(sSet, ","c)
                Dim nEq As Integer = a.IndexOf("="c)
                Dim sLeft As String = a.Substring(0, nEq).Trim()
                ' The left side of SET is a column of the updated table, unqualified in SQLite.
                sLeft = sLeft.Substring(sLeft.LastIndexOf("."c) + 1)
                assignments.Add(sLeft & "=" & a.Substring(nEq + 1).Trim())
            Next
            Return "UPDATE " & m.Groups(1).Value & " SET " & String.Join(",", assignments) & " FROM " & m.Groups(2).Value &
                " WHERE (" & m.Groups(3).Value.Trim() & ")" & If(sWhere Is Nothing, "", " AND (" & sWhere & ")")
        End If
        Return s
    End Function

    ' Access functions: ISNULL(x), INT(x), LEFT(x,n), LEN(x), CCur(x).
    Private Shared Function RewriteCalls(ByVal s As String) As String
        Dim m As Match = Regex.Match(s, "(?<![\w\.\[])(ISNULL|INT|LEFT|LEN|CCUR)\s*\(", RegexOptions.IgnoreCase)
        Do While m.Success
            Dim nOpen As Integer = m.Index + m.Length - 1
            Dim nClose As Integer = FindClose(s, nOpen)
            Dim args As List(Of String) = SplitTopLevel(RewriteCalls(s.Substring(nOpen + 1, nClose - nOpen - 1)), ","c)
            Dim sNew As String
            Select Case m.Groups(1).Value.ToUpperInvariant()
                Case "ISNULL" : sNew = "(" & args(0) & " IS NULL)"
                Case "INT" : sNew = "CAST(floor(" & args(0) & ") AS INTEGER)"
                Case "LEFT" : sNew = "substr(" & args(0) & ",1," & args(1) & ")"
                Case "LEN" : sNew = "length(" & args(0) & ")"
                Case Else : sNew = "round(" & args(0) & ",4)"
            End Select
            s = s.Substring(0, m.Index) & sNew & s.Substring(nClose + 1)
            m = Regex.Match(s, "(?<![\w\.\[])(ISNULL|INT|LEFT|LEN|CCUR)\s*\(", RegexOptions.IgnoreCase)
        Loop
        Return s
    End Function

    ' The places from nStart on that stand outside quotes and at the parentheses depth that
    ' nStart began with, each taken after its own character is read.
    Private Shared Iterator Function TopLevel(ByVal s As String, Optional ByVal nStart As Integer = 0) As IEnumerable(Of Integer)
        Dim nDepth As Integer = 0
        Dim bQuote As Boolean = False
        For i As Integer = nStart To s.Length - 1
            If s(i) = "'"c Then bQuote = Not bQuote
            If Not bQuote Then
                If s(i) = "("c Then nDepth += 1
                If s(i) = ")"c Then nDepth -= 1
                If nDepth = 0 Then Yield i
            End If
        Next
    End Function

    Private Shared Function FindClose(ByVal s As String, ByVal nOpen As Integer) As Integer
        For Each i As Integer In TopLevel(s, nOpen)
            If s(i) = ")"c Then Return i
        Next
        Throw New ArgumentException("Unbalanced parentheses: " & s)
    End Function

    ' Splits on a separator outside parentheses and quotes.
    Private Shared Function SplitTopLevel(ByVal s As String, ByVal sep As Char) As List(Of String)
        Dim parts As New List(Of String)
        Dim nStart As Integer = 0
        For Each i As Integer In TopLevel(s)
            If s(i) = sep Then
                parts.Add(s.Substring(nStart, i - nStart).Trim())
                nStart = i + 1
            End If
        Next
        parts.Add(s.Substring(nStart).Trim())
        Return parts
    End Function

    ' Splits "head WHERE tail" at the first WHERE outside parentheses and quotes.
    Private Shared Sub SplitAtWhere(ByVal s As String, ByRef sHead As String, ByRef sWhere As String)
        For Each i As Integer In TopLevel(s)
            If Regex.IsMatch(s.Substring(i), "^\sWHERE\s", RegexOptions.IgnoreCase) Then
                sHead = s.Substring(0, i).Trim()
                sWhere = s.Substring(i + 7).Trim()
                Return
            End If
        Next
        sHead = s.Trim()
        sWhere = Nothing
    End Sub

End Class
