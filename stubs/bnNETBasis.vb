' Stand-ins for the maker's base classes in ALVEDOR.Common.bnNETBasis and ALVEDOR.Basics.bnNETBasis:
' the shared session facts of the host program, its resources and its error log.
Imports System.IO

Namespace ALVEDOR.Common.bnNETBasis

    ''' <summary>The host's session: application path, login ("Firma" TAB "Benutzer") and base-data switch.</summary>
    Public Class clsBnNETInit
        Public Shared Property AppPath As String = ""
        Public Shared Property LoginInfo As String = ""
        Public Shared Property EigeneGrundDaten As Boolean

        ''' <summary>The user part of LoginInfo, after the TAB.</summary>
        Public Shared ReadOnly Property BenutzerID As String
            Get
                Dim s() As String = If(LoginInfo, "").Split(ChrW(9))
                Return s(s.Length - 1)
            End Get
        End Property
    End Class

End Namespace

Namespace ALVEDOR.Basics.bnNETBasis

    Public Class clsBnNETRessources
        ''' <summary>The local folder of the suite, ending with a separator.</summary>
        Public Shared ReadOnly Property BNWINLOCAL_PATH As String
            Get
                Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "bnWin") & Path.DirectorySeparatorChar
            End Get
        End Property

        Public Shared Function GetAppName(ByVal sDefault As String) As String
            Return sDefault
        End Function
    End Class

    ''' <summary>Logs an error to BNWINLOCAL_PATH "bnNETError.log" and shows it unless SilentMode is on.</summary>
    Public Class clsBnNETErrorLog
        Public Shared Property SilentMode As Boolean

        Public Shared Sub ErrorLog(ByVal ex As Exception, ByVal sCaption As String, ByVal sText As String, ByVal nIcon As MessageBoxIcon)
            Directory.CreateDirectory(clsBnNETRessources.BNWINLOCAL_PATH)
            File.AppendAllText(clsBnNETRessources.BNWINLOCAL_PATH & "bnNETError.log",
                Now & " " & sCaption & ": " & sText & Environment.NewLine & If(ex Is Nothing, "", ex.ToString() & Environment.NewLine))
            If Not SilentMode Then MessageBox.Show(sText & If(ex Is Nothing, "", Environment.NewLine & ex.Message), sCaption, MessageBoxButtons.OK, nIcon)
        End Sub
    End Class

End Namespace
