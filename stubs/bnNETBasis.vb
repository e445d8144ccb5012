' Stand-ins for the maker's base classes in ALVEDOR.Common.bnNETBasis and ALVEDOR.Basics.bnNETBasis:
' the shared session facts of the host program, its resources, its error log, the user rights and
' the garbage-collection helper.
Imports System.IO
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETDBConnect

Namespace ALVEDOR.Common.bnNETBasis

    ''' <summary>The host's session: application path, login ("Firma" TAB "Benutzer") and base-data switch.</summary>
    Public Class clsBnNETInit
        Public Shared Property AppPath As String = ""
        Public Shared Property LoginInfo As String = ""
        Public Shared Property EigeneGrundDaten As Boolean

        ''' <summary>The user part of LoginInfo, after the TAB.</summary>
        Public Shared ReadOnly Property BenutzerID As String
            Get
                Return BenutzerIDOf(LoginInfo)
            End Get
        End Property

        ''' <summary>The user part of a login ("Firma" TAB "Benutzer"), after the TAB.</summary>
        Friend Shared Function BenutzerIDOf(ByVal sLoginInfo As String) As String
            Dim s() As String = If(sLoginInfo, "").Split(ChrW(9))
            Return s(s.Length - 1)
        End Function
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

    ''' <summary>
    ''' The rights of the logged-in user: table [User] of the base-data database holds per user
    ''' (UserID) a string UserRights with one digit per program part, at character ProgrammTeil + 2.
    ''' The user "ADMIN", an empty user, a missing row and a blank character give 3 (full rights).
    ''' </summary>
    Public Class clsBnNETUserRights
        Private Shared s_sAppPath As String = ""
        Private Shared s_sLoginInfo As String = ""
        Private Shared s_bEigeneGrundDaten As Boolean

        Public Shared Sub Init(ByVal sAppPath As String, ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean)
            s_sAppPath = If(sAppPath, "")
            s_sLoginInfo = If(sLoginInfo, "")
            s_bEigeneGrundDaten = bEigeneGrundDaten
        End Sub

        Public Shared Function GetUserRights(ByVal nProgrammTeil As Integer) As Integer
            Dim sBenutzerID As String = ALVEDOR.Common.bnNETBasis.clsBnNETInit.BenutzerIDOf(s_sLoginInfo)
            If sBenutzerID = "ADMIN" OrElse sBenutzerID = "" Then Return 3
            Dim sRights As String = ""
            Dim oConnect As New DBConnect
            oConnect.Init(s_sAppPath, s_sLoginInfo, s_bEigeneGrundDaten)
            Using db As New clsConnDB, rs As New clsConnRS
                Dim nErr As Short
                db.OpenDatabase(oConnect.GetDBPfad(DBArten.Grunddaten), nErr)
                If nErr <> 0 Then Return 3
                rs.Database = db
                rs.SQL("SELECT UserRights FROM [User] WHERE UserID = '" & sBenutzerID.Replace("'", "''") & "'", "User", nErr)
                If nErr = 0 AndAlso Not rs.EOF Then sRights = If(rs.Field("UserRights"), "").ToString()
            End Using
            Dim sRight As String = Mid(sRights, nProgrammTeil + 2, 1).Trim()
            Return If(sRight = "", 3, CInt(Val(sRight)))
        End Function
    End Class

    ''' <summary>Helpers around the .NET garbage collector.</summary>
    Public Class clsGarbageCollection
        ''' <summary>Tells the collector that obj needs no finalizer run (it was disposed).</summary>
        Public Shared Sub GCSuppressFinalize(ByVal obj As Object)
            If obj IsNot Nothing Then GC.SuppressFinalize(obj)
        End Sub
    End Class

End Namespace
