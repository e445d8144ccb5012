' Stand-in for the SMS gateway clsSMS, an outside server. It sends nothing: each SendSMS appends one
' line (time, recipients, text, options such as "SENDEZEITPUNKT=...") to AppPath & "sms.log", so a
' person can read what would have gone out.
Imports System.IO

Public Class clsSMS
    Implements IDisposable

    Private m_sAppPath As String = ""
    Private m_sLoginInfo As String = ""

    Public Sub Init(ByVal sAppPath As String, ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean)
        m_sAppPath = If(sAppPath, "")
        m_sLoginInfo = If(sLoginInfo, "")
    End Sub

    ''' <summary>
    ''' Records one message for the recipients sEmpfaenger (numbers separated by ";"). Returns True
    ''' once the line is written, False if the trace file cannot be written.
    ''' </summary>
    Public Function SendSMS(ByVal bFlag As Boolean, ByVal sText As String, ByVal sEmpfaenger As String, ByVal sOptionen As String) As Boolean
        Dim sLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & "SMS (" & bFlag.ToString() & ")" &
            vbTab & "von " & ALVEDOR.Common.bnNETBasis.clsBnNETInit.BenutzerIDOf(m_sLoginInfo) & vbTab & "an " & If(sEmpfaenger, "") &
            vbTab & "Text: " & OneLine(sText) & vbTab & "Optionen: " & OneLine(sOptionen)
        Try
            File.AppendAllText((m_sAppPath & "sms.log").Replace("\"c, Path.DirectorySeparatorChar), sLine & Environment.NewLine)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Function OneLine(ByVal s As String) As String
        Return If(s, "").Replace(vbCrLf, " | ").Replace(vbCr, " | ").Replace(vbLf, " | ")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
