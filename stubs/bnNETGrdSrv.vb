' Stand-in for the maker's base-data server ALVEDOR.Basics.bnNETGrdSrv.clsBnNETGrdSrv: named settings of
' the installation (e.g. FIBU0004, ADRESS0005), kept in AppPath & "bnGrdSrv.ini", section [Grunddaten].
Imports System.Text

Namespace ALVEDOR.Basics.bnNETGrdSrv

    Public Enum enumFeldtyp
        Kurztext
        kToggle
    End Enum

    Public Class clsBnNETGrdSrv
        Implements IDisposable

        Private Const SECTION As String = "[Grunddaten]"
        Private m_sFile As String = ""

        Public Function init(ByVal sAppPath As String, ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean, ByVal sParam As String) As Boolean
            m_sFile = (If(sAppPath, "") & "bnGrdSrv.ini").Replace("\"c, IO.Path.DirectorySeparatorChar)
            Return True
        End Function

        Private Function Lines() As List(Of String)
            If Not IO.File.Exists(m_sFile) Then Return New List(Of String) From {SECTION}
            Return New List(Of String)(IO.File.ReadAllLines(m_sFile, Encoding.UTF8))
        End Function

        Private Shared Function KeyOf(ByVal sLine As String) As String
            Return If(sLine.Contains("="), sLine.Substring(0, sLine.IndexOf("="c)).Trim(), "")
        End Function

        ''' <summary>The value of the setting, or Nothing when it is not set.</summary>
        Public Function Lesen(ByVal sKey As String, ByVal nTyp As enumFeldtyp) As String
            For Each sLine As String In Lines()
                If String.Equals(KeyOf(sLine), sKey, StringComparison.OrdinalIgnoreCase) Then Return sLine.Substring(sLine.IndexOf("="c) + 1).Trim()
            Next
            Return Nothing
        End Function

        Public Sub Schreiben(ByVal sKey As String, ByVal nTyp As enumFeldtyp, ByVal sValue As String)
            Dim oLines As List(Of String) = Lines()
            Dim i As Integer = oLines.FindIndex(Function(s) String.Equals(KeyOf(s), sKey, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then
                oLines.Add(sKey & "=" & sValue)
            Else
                oLines(i) = sKey & "=" & sValue
            End If
            IO.File.WriteAllLines(m_sFile, oLines, Encoding.UTF8)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
