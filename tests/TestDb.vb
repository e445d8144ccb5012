Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A fresh AppPath folder with alvedor.db built from the parts' schema.sql files, and their sample settings.</summary>
Public Class TestDb
    Implements IDisposable

    ''' <summary>
    ''' Ends with the directory separator, so file names are appended to it directly without
    ''' Path.Combine.
    ''' </summary>
    Public ReadOnly AppPath As String

    Public Sub New()
        ' A new GUID-named folder under the temp directory for each instance keeps tests from
        ' sharing a database.
        AppPath = IO.Path.Combine(IO.Path.GetTempPath(), "alvedor-" & Guid.NewGuid().ToString("N")) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(AppPath)
        Dim sRoot As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries' folder, one parent at a time, until it reaches the
        ' folder that holds "stubs".
        While Not IO.Directory.Exists(IO.Path.Combine(sRoot, "stubs"))
            sRoot = IO.Path.GetDirectoryName(sRoot.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        ' Sorting by name runs the schemas in part order, so later parts can rely on tables
        ' created by earlier ones.
        For Each sPart As String In IO.Directory.GetDirectories(sRoot, "00*").OrderBy(Function(s) s)
            Dim sSchema As String = IO.Path.Combine(sPart, "src", "schema.sql")
            If IO.File.Exists(sSchema) Then Run(IO.File.ReadAllText(sSchema))
            For Each sIni As String In IO.Directory.GetFiles(IO.Path.Combine(sPart, "src"), "*.ini")
                ' Copying without overwrite throws if two parts ship an ini file with the same
                ' name.
                IO.File.Copy(sIni, AppPath & IO.Path.GetFileName(sIni))
            Next
        Next
    End Sub

    ''' <summary>Runs SQL on the database directly, for rows a test needs.</summary>
    Public Sub Run(ByVal sSQL As String)
        ' Each call opens and closes its own connection, so no handle remains open when Dispose
        ' deletes the folder.
        Using c As New SqliteConnection("Data Source=" & AppPath & "alvedor.db")
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = sSQL
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>The first value a query returns.</summary>
    Public Function Value(ByVal sSQL As String) As Object
        Using c As New SqliteConnection("Data Source=" & AppPath & "alvedor.db")
            c.Open()
            Using cmd As SqliteCommand = c.CreateCommand()
                cmd.CommandText = sSQL
                ' Returns the first column of the first row.
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Errors are swallowed so that a failed cleanup does not fail the test.
            IO.Directory.Delete(AppPath, True)
        Catch
        End Try
    End Sub
End Class
