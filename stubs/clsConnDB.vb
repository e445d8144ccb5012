' Stand-in for the maker's database layer ALVEDOR.Basics.bnNETDbConn.clsConnDB: one connection to a
' database file, run on SQLite through Mono.Data.Sqlite. The Jet / SQL Server style SQL of the callers is
' translated by Translate (TOP n, #MM/dd/yyyy# date literals); dates are stored as yyyy-MM-dd HH:mm:ss.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ALVEDOR.Basics.bnNETDbConn

    Public Class clsConnDB
        Implements IDisposable

        Friend Connection As SqliteConnection
        Friend Transaction As SqliteTransaction
        Private m_nTransDepth As Integer
        Private ReadOnly m_Columns As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' A leading "SQL:=" (server form) and a trailing "#" are stripped; the rest is a database file,
        ''' which must exist. Failure comes back in nError (0 = open).
        ''' </summary>
        Public Sub OpenDatabase(ByVal sPath As String, ByRef nError As Short, Optional ByVal bReadOnly As Boolean = False, Optional ByVal sUser As String = "", Optional ByVal sPassword As String = "")
            CloseDatabase()
            nError = 0
            Dim oFailure As Exception = Nothing
            Try
                Dim sFile As String = FilePath(sPath)
                If Not IO.File.Exists(sFile) Then Throw New IO.FileNotFoundException("Datenbank nicht gefunden", sFile)
                Connection = New SqliteConnection("Data Source=" & sFile & ";Version=3;FailIfMissing=True")
                Connection.Open()
                Using cmd As SqliteCommand = Connection.CreateCommand()
                    cmd.CommandText = "PRAGMA busy_timeout=5000"
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Connection = Nothing
                nError = 1
                oFailure = ex
            End Try
            ' The failure stays pending in Err for the callers' Err.GetException, as in clsConnRS.SQL.
            If oFailure IsNot Nothing Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(oFailure)
        End Sub

        Friend Shared Function FilePath(ByVal sPath As String) As String
            Dim s As String = If(sPath, "").Trim()
            If s.StartsWith("SQL:=", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(5)
            s = s.TrimEnd("#"c)
            Return s.Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Public Sub CloseDatabase()
            If Transaction IsNot Nothing Then RollBack()
            If Connection IsNot Nothing Then Connection.Dispose()
            Connection = Nothing
        End Sub

        Public Sub Begintrans()
            If m_nTransDepth = 0 Then Transaction = Connection.BeginTransaction()
            m_nTransDepth += 1
        End Sub

        Public Sub CommitTrans()
            If m_nTransDepth = 0 Then Exit Sub
            m_nTransDepth -= 1
            If m_nTransDepth = 0 Then
                Transaction.Commit()
                Transaction = Nothing
            End If
        End Sub

        ''' <summary>Rolls back the open transaction; does nothing when none is open.</summary>
        Public Sub RollBack()
            If Transaction IsNot Nothing Then
                Transaction.Rollback()
                Transaction = Nothing
            End If
            m_nTransDepth = 0
        End Sub

        ''' <summary>Runs a statement that returns no rows; errors are thrown.</summary>
        Public Function ExecuteSQL(ByVal sSQL As String, Optional ByVal oParam As Object = Nothing) As Integer
            Using cmd As SqliteCommand = Command(sSQL)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function Command(ByVal sSQL As String) As SqliteCommand
            If Connection Is Nothing Then Throw New InvalidOperationException("Die Datenbank ist nicht geöffnet")
            Dim cmd As SqliteCommand = Connection.CreateCommand()
            cmd.CommandText = Translate(sSQL)
            cmd.Transaction = Transaction
            Return cmd
        End Function

        ''' <summary>Column name → declared type of a table, read once per connection.</summary>
        Friend Function Columns(ByVal sTable As String) As Dictionary(Of String, String)
            Dim oCols As Dictionary(Of String, String) = Nothing
            If m_Columns.TryGetValue(sTable, oCols) Then Return oCols
            oCols = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As SqliteCommand = Command("PRAGMA table_info([" & sTable & "])")
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        oCols(r.GetString(1)) = If(r.IsDBNull(2), "", r.GetString(2)).ToUpperInvariant() & If(r.GetInt32(5) > 0, " PK", "")
                    End While
                End Using
            End Using
            m_Columns(sTable) = oCols
            Return oCols
        End Function

        ''' <summary>
        ''' Jet / SQL Server → SQLite, outside string literals only: #MM/dd/yyyy[ time]# becomes
        ''' 'yyyy-MM-dd HH:mm:ss', and SELECT TOP n becomes a LIMIT n at the end of that SELECT.
        ''' </summary>
        Friend Shared Function Translate(ByVal sSQL As String) As String
            Dim oLiterals As New List(Of String)
            Dim s As String = Regex.Replace(sSQL, "'(?:[^']|'')*'", Function(m)
                                                                          oLiterals.Add(m.Value)
                                                                          Return ChrW(1) & (oLiterals.Count - 1) & ChrW(1)
                                                                      End Function)
            s = Regex.Replace(s, "#([^#]+)#", Function(m) "'" & DateText(DateTime.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)) & "'")
            Dim oTop As New Regex("\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            Dim mTop As Match = oTop.Match(s)
            While mTop.Success
                Dim nEnd As Integer = s.Length
                Dim nDepth As Integer = 0
                For i As Integer = mTop.Index + mTop.Length To s.Length - 1
                    If s(i) = "("c Then nDepth += 1
                    If s(i) = ")"c Then
                        If nDepth = 0 Then nEnd = i : Exit For
                        nDepth -= 1
                    End If
                Next
                Dim sHead As String = s.Substring(0, nEnd)
                Dim sTail As String = s.Substring(nEnd)
                Dim mSemi As Match = Regex.Match(sHead, "\s*;?\s*$")
                sHead = sHead.Substring(0, mSemi.Index) & " LIMIT " & mTop.Groups(2).Value & sHead.Substring(mSemi.Index)
                s = sHead.Substring(0, mTop.Index) & "SELECT " & mTop.Groups(1).Value & sHead.Substring(mTop.Index + mTop.Length) & sTail
                mTop = oTop.Match(s)
            End While
            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(1), Function(m) oLiterals(CInt(m.Groups(1).Value)))
        End Function

        Friend Shared Function DateText(ByVal d As DateTime) As String
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseDatabase()
        End Sub
    End Class

End Namespace
