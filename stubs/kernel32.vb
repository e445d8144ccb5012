' Stand-in for Windows' kernel32 GetPrivateProfileStringA (ini reading), which the callers reach instead
' of their Declare lines where kernel32 is missing. As on Windows, the file name ignores case, and a key
' of Nothing returns the section's key names, each ended by a null character.
Imports System.Text

Public Module kernel32

    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim sValue As String = If(lpDefault, "")
        Dim sFile As String = IniFile(lpFileName)
        If sFile IsNot Nothing Then
            Dim sSection As String = Nothing
            Dim sKeys As New StringBuilder
            For Each sLine As String In IO.File.ReadAllLines(sFile, Encoding.Default)
                Dim s As String = sLine.Trim()
                If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                    sSection = s.Substring(1, s.Length - 2).Trim()
                ElseIf String.Equals(sSection, lpApplicationName, StringComparison.OrdinalIgnoreCase) AndAlso s.Contains("=") AndAlso Not s.StartsWith(";") Then
                    Dim sKey As String = s.Substring(0, s.IndexOf("="c)).Trim()
                    If lpKeyName Is Nothing Then
                        sKeys.Append(sKey).Append(ChrW(0))
                    ElseIf String.Equals(sKey, lpKeyName, StringComparison.OrdinalIgnoreCase) Then
                        ' Quotation marks around a value stay part of it in this stub, unlike
                        ' Windows, which drops quotes enclosing the value.
                        sValue = s.Substring(s.IndexOf("="c) + 1).Trim()
                        Exit For
                    End If
                End If
            Next
            ' The key list ends after the last key's null here, without the extra null that
            ' Windows adds after the final name.
            If lpKeyName Is Nothing Then sValue = sKeys.ToString()
        End If
        If sValue.Length > nSize - 1 Then sValue = sValue.Substring(0, Math.Max(nSize - 1, 0))
        lpReturnedString.Length = 0
        lpReturnedString.Append(sValue)
        Return sValue.Length
    End Function

    Private Function IniFile(ByVal sPath As String) As String
        If String.IsNullOrEmpty(sPath) Then Return Nothing
        Dim sFile As String = sPath.Replace("\"c, IO.Path.DirectorySeparatorChar)
        If IO.File.Exists(sFile) Then Return sFile
        Dim sDir As String = IO.Path.GetDirectoryName(sFile)
        If sDir = "" OrElse Not IO.Directory.Exists(sDir) Then Return Nothing
        For Each sCandidate As String In IO.Directory.GetFiles(sDir)
            If String.Equals(IO.Path.GetFileName(sCandidate), IO.Path.GetFileName(sFile), StringComparison.OrdinalIgnoreCase) Then Return sCandidate
        Next
        Return Nothing
    End Function

End Module
