' Stand-in for ClassHandleDao of the maker's database library, which links and clones tables
' between Access .mdb files through DAO. Here the files are SQLite: a link is a table of the
' same structure in the destination file, filled from the source through ATTACH.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class ClassHandleDao

    ' linkName in the destination reads the source table's rows.
    Public Sub MakeLinkTable(ByVal sSourcePath As String, ByVal sTargetPath As String, ByVal sSourceTable As String, ByVal sLinkName As String)
        CopyStructure(sSourcePath, sTargetPath, sSourceTable, sLinkName, True)
    End Sub

    ' The same structure, with no rows.
    Public Sub CloneTable(ByVal sSourcePath As String, ByVal sTargetPath As String, ByVal sSourceTable As String, ByVal sTargetTable As String)
        CopyStructure(sSourcePath, sTargetPath, sSourceTable, sTargetTable, False)
    End Sub

    ' Converts a copied Jet file for the product; a SQLite file needs no conversion.
    Public Sub ChangeMdb(ByVal sPath As String)
    End Sub

    Private Sub CopyStructure(ByVal sSourcePath As String, ByVal sTargetPath As String, ByVal sSourceTable As String, ByVal sTargetTable As String, ByVal bRows As Boolean)
        Using cn As SqliteConnection = ClassHandleDatabase.OpenFile(sTargetPath)
            Dim sSchema As String = "main"
            If Not String.Equals(IO.Path.GetFullPath(ClassHandleDatabase.ToNativePath(sSourcePath)), IO.Path.GetFullPath(ClassHandleDatabase.ToNativePath(sTargetPath))) Then
                sSchema = "linksource"
                Run(cn, "ATTACH DATABASE ? AS linksource", ClassHandleDatabase.ToNativePath(sSourcePath))
            End If
            Dim sCreate As String
            Using cmd As SqliteCommand = ClassHandleDatabase.NewCommand(cn, "SELECT sql FROM " & sSchema & ".sqlite_master WHERE type='table' AND name=? COLLATE NOCASE", {sSourceTable})
                sCreate = TryCast(cmd.ExecuteScalar(), String)
            End Using
            If sCreate Is Nothing Then Throw New ArgumentException("No table " & sSourceTable & " in " & sSourcePath)
            ' The source's CREATE TABLE text keeps the declared column types.
            Run(cn, Regex.Replace(sCreate, "^CREATE\s+TABLE\s+(""[^""]*""|\[[^\]]*\]|`[^`]*`|[^\s(]+)", "CREATE TABLE main.[" & sTargetTable & "]", RegexOptions.IgnoreCase))
            If bRows Then Run(cn, "INSERT INTO main.[" & sTargetTable & "] SELECT * FROM " & sSchema & ".[" & sSourceTable & "]")
            If sSchema <> "main" Then Run(cn, "DETACH DATABASE linksource")
        End Using
    End Sub

    Private Sub Run(ByVal cn As SqliteConnection, ByVal sSql As String, ByVal ParamArray values() As Object)
        Using cmd As SqliteCommand = ClassHandleDatabase.NewCommand(cn, sSql, values)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

End Class
