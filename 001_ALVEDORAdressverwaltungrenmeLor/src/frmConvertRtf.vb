''' <summary>
''' Turns a note stored as RTF into its plain text, through a RichTextBox.
''' </summary>
Friend Class frmConvertRtf
    Inherits Form

    Private ReadOnly rtfText As New RichTextBox

    Public Function ConvertRtf(ByVal sRtf As String) As String
        rtfText.Rtf = sRtf
        Return rtfText.Text
    End Function

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then rtfText.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
