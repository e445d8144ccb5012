' Stand-in for the maker's recordset ALVEDOR.Basics.bnNETDbConn.clsConnRS on SQLite: SQL loads the whole
' result into memory, so other statements may run while it is looped over. AddNew / Edit / Update / Delete
' write the current row back to the query's base table (the first table after FROM) by its key; select-list
' aliases map to their columns and the autonumber is read back after an insert.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace ALVEDOR.Basics.bnNETDbConn

    Public Class clsConnRS
        Implements IDisposable

        Private Enum enuMode
            None
            Edit
            AddNew
        End Enum

        Private m_oDB As clsConnDB
        Private m_sTable As String = ""
        Private ReadOnly m_Names As New List(Of String)
        Private ReadOnly m_BaseTables As New List(Of String)
        Private ReadOnly m_BaseColumns As New List(Of String)
        Private ReadOnly m_Rows As New List(Of Object())
        Private m_nPos As Integer
        Private m_nMode As enuMode = enuMode.None
        Private m_Original As Object()
        Private ReadOnly m_Changed As New HashSet(Of Integer)

        Public Property Database As clsConnDB
            Get
                Return m_oDB
            End Get
            Set(value As clsConnDB)
                m_oDB = value
            End Set
        End Property

        ''' <summary>
        ''' Runs sSQL and keeps every row it returns; sName is a label only. Failure comes back in nError
        ''' (0 = ran) and leaves the recordset empty.
        ''' </summary>
        Public Sub SQL(ByVal sSQL As String, ByVal sName As String, ByRef nError As Short, Optional ByVal nMode As Integer = 0)
            SQL(sSQL, sName, nError, nMode, New Object() {})
        End Sub

        ''' <summary>The same, with the values of the statement's ? placeholders in order.</summary>
        Public Sub SQL(ByVal sSQL As String, ByVal sName As String, ByRef nError As Short, ByVal nMode As Integer, ByVal ParamArray aValues() As Object)
            nError = 0
            Dim oFailure As Exception = Nothing
            m_Names.Clear() : m_BaseTables.Clear() : m_BaseColumns.Clear() : m_Rows.Clear()
            m_nPos = 0 : m_nMode = enuMode.None : m_Changed.Clear()
            m_sTable = BaseTable(sSQL)
            Try
                Using cmd As SqliteCommand = m_oDB.Command(sSQL)
                    For Each oValue As Object In aValues
                        cmd.Parameters.Add(New SqliteParameter With {.Value = DbValue(oValue, "")})
                    Next
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        If r.FieldCount > 0 Then
                            Dim oSchema As DataTable = r.GetSchemaTable()
                            For i As Integer = 0 To r.FieldCount - 1
                                m_Names.Add(r.GetName(i))
                                m_BaseTables.Add(oSchema.Rows(i)("BaseTableName").ToString())
                                m_BaseColumns.Add(oSchema.Rows(i)("BaseColumnName").ToString())
                            Next
                        End If
                        While r.Read()
                            Dim oRow(r.FieldCount - 1) As Object
                            For i As Integer = 0 To r.FieldCount - 1
                                oRow(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                            Next
                            m_Rows.Add(oRow)
                        End While
                    End Using
                End Using
            Catch ex As Exception
                m_Rows.Clear()
                nError = 1
                oFailure = ex
            End Try
            ' As in the framework the failure stays pending in Err, where the callers read it with
            ' Err.GetException (a Catch block clears Err when it ends).
            If oFailure IsNot Nothing Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(oFailure)
        End Sub

        Private Shared Function BaseTable(ByVal sSQL As String) As String
            Dim s As String = Regex.Replace(sSQL, "'(?:[^']|'')*'", "''")
            Dim nDepth As Integer = 0
            For i As Integer = 0 To s.Length - 1
                If s(i) = "("c Then nDepth += 1
                If s(i) = ")"c Then nDepth -= 1
                If nDepth = 0 Then
                    Dim m As Match = Regex.Match(s.Substring(i), "^\bFROM[\s(]*\[?(\w+)", RegexOptions.IgnoreCase)
                    If m.Success AndAlso (i = 0 OrElse Not Char.IsLetterOrDigit(s(i - 1))) Then Return m.Groups(1).Value
                End If
            Next
            Return ""
        End Function

        Public ReadOnly Property RecordCount As Integer
            Get
                Return m_Rows.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return m_nPos >= m_Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return m_nPos < 0 OrElse m_Rows.Count = 0
            End Get
        End Property

        Public Sub MoveFirst()
            m_nPos = 0
        End Sub

        Public Sub MoveLast()
            m_nPos = m_Rows.Count - 1
        End Sub

        Public Sub MoveNext(Optional ByVal n As Integer = 1)
            m_nPos = Math.Min(m_nPos + n, m_Rows.Count)
        End Sub

        Public Sub MovePrevious(Optional ByVal n As Integer = 1)
            m_nPos = Math.Max(m_nPos - n, -1)
        End Sub

        Private Function IndexOf(ByVal sName As String) As Integer
            For i As Integer = 0 To m_Names.Count - 1
                If String.Equals(m_Names(i), sName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' A field of the current row by name (case-insensitive); Nothing for NULL. Setting a field
        ''' outside AddNew starts an Edit of the current row.
        ''' </summary>
        Default Public Property Field(ByVal sName As String) As Object
            Get
                Dim i As Integer = IndexOf(sName)
                If i < 0 Then Throw New ArgumentException("Feld nicht gefunden: " & sName)
                If m_nPos < 0 OrElse m_nPos >= m_Rows.Count Then Throw New InvalidOperationException("Kein aktueller Datensatz")
                Return m_Rows(m_nPos)(i)
            End Get
            Set(value As Object)
                Dim i As Integer = IndexOf(sName)
                If i < 0 Then
                    If Not m_oDB.Columns(m_sTable).ContainsKey(sName) Then Throw New ArgumentException("Feld nicht gefunden: " & sName)
                    m_Names.Add(sName) : m_BaseTables.Add(m_sTable) : m_BaseColumns.Add(sName)
                    For r As Integer = 0 To m_Rows.Count - 1
                        Dim oRow As Object() = m_Rows(r)
                        ReDim Preserve oRow(m_Names.Count - 1)
                        m_Rows(r) = oRow
                    Next
                    i = m_Names.Count - 1
                End If
                If m_nMode = enuMode.None Then Edit()
                m_Rows(m_nPos)(i) = If(TypeOf value Is DBNull, Nothing, value)
                m_Changed.Add(i)
            End Set
        End Property

        Public Sub AddNew()
            Dim oRow(m_Names.Count - 1) As Object
            m_Rows.Add(oRow)
            m_nPos = m_Rows.Count - 1
            m_nMode = enuMode.AddNew
            m_Changed.Clear()
        End Sub

        ''' <summary>Edit right after AddNew keeps the new row.</summary>
        Public Sub Edit()
            If m_nMode = enuMode.AddNew Then Exit Sub
            If m_nPos < 0 OrElse m_nPos >= m_Rows.Count Then Throw New InvalidOperationException("Kein aktueller Datensatz")
            m_Original = CType(m_Rows(m_nPos).Clone(), Object())
            m_nMode = enuMode.Edit
            m_Changed.Clear()
        End Sub

        ''' <summary>Writes the new or edited row; errors are thrown.</summary>
        Public Sub Update()
            Dim oCols As Dictionary(Of String, String) = m_oDB.Columns(m_sTable)
            Dim sNames As New List(Of String)
            Dim sValues As New List(Of String)
            Using cmd As SqliteCommand = m_oDB.Command("")
                For Each i As Integer In m_Changed
                    Dim sCol As String = WriteColumn(i, oCols)
                    If sCol Is Nothing Then Continue For
                    cmd.Parameters.AddWithValue("@p" & i, DbValue(m_Rows(m_nPos)(i), oCols(sCol)))
                    sNames.Add("[" & sCol & "]") : sValues.Add("@p" & i)
                Next
                If m_nMode = enuMode.AddNew Then
                    cmd.CommandText = If(sNames.Count = 0, "INSERT INTO [" & m_sTable & "] DEFAULT VALUES",
                        "INSERT INTO [" & m_sTable & "] (" & String.Join(", ", sNames) & ") VALUES (" & String.Join(", ", sValues) & ")")
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                    cmd.CommandText = "SELECT * FROM [" & m_sTable & "] WHERE rowid = last_insert_rowid()"
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        If r.Read() Then
                            For c As Integer = 0 To r.FieldCount - 1
                                Dim i As Integer = ColumnIndex(r.GetName(c))
                                If i >= 0 Then m_Rows(m_nPos)(i) = If(r.IsDBNull(c), Nothing, r.GetValue(c))
                            Next
                        End If
                    End Using
                ElseIf m_nMode = enuMode.Edit AndAlso sNames.Count > 0 Then
                    Dim sAssign As New List(Of String)
                    For n As Integer = 0 To sNames.Count - 1
                        sAssign.Add(sNames(n) & " = " & sValues(n))
                    Next
                    cmd.CommandText = "UPDATE [" & m_sTable & "] SET " & String.Join(", ", sAssign) & " WHERE " & KeyFilter(cmd, oCols)
                    cmd.ExecuteNonQuery()
                End If
            End Using
            m_nMode = enuMode.None
            m_Changed.Clear()
        End Sub

        ''' <summary>Deletes the current row from the base table.</summary>
        Public Sub Delete()
            Dim oCols As Dictionary(Of String, String) = m_oDB.Columns(m_sTable)
            m_Original = m_Rows(m_nPos)
            Using cmd As SqliteCommand = m_oDB.Command("")
                cmd.CommandText = "DELETE FROM [" & m_sTable & "] WHERE " & KeyFilter(cmd, oCols)
                cmd.ExecuteNonQuery()
            End Using
            m_Rows.RemoveAt(m_nPos)
            m_nMode = enuMode.None
        End Sub

        ''' <summary>The base-table column a result column writes to, or Nothing for a joined column.</summary>
        Private Function WriteColumn(ByVal i As Integer, ByVal oCols As Dictionary(Of String, String)) As String
            Dim sCol As String = If(m_BaseColumns(i) = "", m_Names(i), m_BaseColumns(i))
            If m_BaseTables(i) <> "" AndAlso Not String.Equals(m_BaseTables(i), m_sTable, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            If Not oCols.ContainsKey(sCol) Then Return Nothing
            Return sCol
        End Function

        Private Function ColumnIndex(ByVal sColumn As String) As Integer
            Dim oCols As Dictionary(Of String, String) = m_oDB.Columns(m_sTable)
            For i As Integer = 0 To m_Names.Count - 1
                If String.Equals(WriteColumn(i, oCols), sColumn, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>WHERE by the primary key's old value, or by all old values of the table's columns.</summary>
        Private Function KeyFilter(ByVal cmd As SqliteCommand, ByVal oCols As Dictionary(Of String, String)) As String
            Dim sWhere As New List(Of String)
            For Each bKeyOnly As Boolean In {True, False}
                For i As Integer = 0 To m_Names.Count - 1
                    Dim sCol As String = WriteColumn(i, oCols)
                    If sCol Is Nothing OrElse (bKeyOnly AndAlso Not oCols(sCol).EndsWith(" PK")) Then Continue For
                    If sWhere.Exists(Function(w) w.StartsWith("[" & sCol & "]", StringComparison.OrdinalIgnoreCase)) Then Continue For
                    cmd.Parameters.AddWithValue("@k" & i, DbValue(m_Original(i), oCols(sCol)))
                    sWhere.Add("[" & sCol & "] IS @k" & i)
                Next
                If sWhere.Count > 0 Then Exit For
            Next
            Return String.Join(" AND ", sWhere)
        End Function

        ''' <summary>
        ''' A value as it is stored: dates (also date text in the current culture) as yyyy-MM-dd HH:mm:ss,
        ''' Booleans as 1/0, an empty text in a non-text column as NULL.
        ''' </summary>
        Private Shared Function DbValue(ByVal value As Object, ByVal sType As String) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Date Then Return clsConnDB.DateText(CDate(value))
            If TypeOf value Is Boolean Then Return If(CBool(value), 1, 0)
            Dim bText As Boolean = sType.Contains("CHAR") OrElse sType.Contains("TEXT") OrElse sType.Contains("MEMO")
            If TypeOf value Is String AndAlso Not bText Then
                If CStr(value) = "" Then Return DBNull.Value
                Dim d As Date
                If sType.StartsWith("DATE") AndAlso Date.TryParse(CStr(value), CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return clsConnDB.DateText(d)
            End If
            Return value
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Rows.Clear()
        End Sub

        ''' <summary>
        ''' Rewrites the table names of a query so that it reaches tables kept in other databases. All
        ''' kinds lie in one database file here unless bnContrl.ini names others, so the query stays.
        ''' </summary>
        Public Shared Sub ErsetzeTabelleDurchDBTabelleAll(ByRef sQuery As String, ByVal lstDBArten As List(Of ALVEDOR.Basics.bnNETDBConnect.DBArten), ByRef sInfo As String, ByVal sParam As String)
            sInfo = ""
        End Sub
    End Class

    Public Module modConnRS
        ''' <summary>The callers' form of setting a field: rs.set_Field(name, value).</summary>
        <Extension>
        Public Sub set_Field(ByVal rs As clsConnRS, ByVal sName As String, ByVal value As Object)
            rs.Field(sName) = value
        End Sub
    End Module

End Namespace
