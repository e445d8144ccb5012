Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Module modGetUserRights


    ''' <summary>
    ''' Until OpenUserTab succeeds this is 1000 spaces, so every lookup for a non-admin user returns
    ''' 0.
    ''' </summary>
    Private strUserRights As String = Space(1000)
    ''' <summary>
    ''' Set only after the user query succeeds, and the result is then cached, so later DbPfad
    ''' values are ignored.
    ''' </summary>
    Private UserTableOpen As Boolean



    Public Function GetUserRights(ByVal ProgrammTeil As Integer, ByVal DbPfad As String) As Integer
        ' ADMIN, or no logged-in user, gets level 3 without reading the database.
        If BenutzerID = "ADMIN" Or BenutzerID = "" Then
            GetUserRights = 3
        Else
            If UserTableOpen = False Then OpenUserTab(DbPfad)


            ' The level for a program part sits at character ProgrammTeil+2. For example, part 5
            ' reads character 7; a blank there, or a position past the string's end, yields 0.
            If VB.Trim(Mid(strUserRights, ProgrammTeil + 2, 1)) = "" Then
                GetUserRights = 0
                Exit Function
            Else
                GetUserRights = Val(Mid(strUserRights, ProgrammTeil + 2, 1))
            End If
        End If
    End Function

    Private Sub OpenUserTab(ByVal DbPfad As String)
        Dim RSCon As New ALVEDOR.Basics.bnNETDbConn.clsConnRS()
        Dim DBKernel As New ALVEDOR.Basics.bnNETDbConn.clsConnDB()
        Dim ErrorCode As Short

        If modConnDBConnect.ConnectToDBKernel(DbPfad, DBKernel, ErrorCode) = False Then
            Exit Sub
        End If


        modConnDBConnect.ConnectToRecordset(DBKernel, RSCon)

        ' Doubles single quotes so the user ID stays inside the SQL string literal.
        RSCon.SQL("SELECT * FROM [User] WHERE UserID = '" & Replace(BenutzerID, "'", "''") & "'", "User", ErrorCode)

        If ErrorCode <> 0 Then
            Exit Sub
        End If

        UserTableOpen = True

        strUserRights = Space(320)
        strUserRights = RSCon.Field("UserRights")

        RSCon = Nothing
        DBKernel = Nothing
    End Sub
End Module
