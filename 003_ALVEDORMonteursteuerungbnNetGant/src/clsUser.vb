' Holds the data of one person for COM clients, where ID, fkTerminID, PersNr, PersArt and SyncDate
' simply store and return their backing fields. PersName works differently: its getter runs a
' database lookup on every read. A numeric PersNr is looked up in the Personal table of the order
' database. Any other PersNr is treated as a login code and looked up in logBenutzer in the second
' SQL database. All failures end in an empty string, after a log entry or message box depending on
' the stage that failed. The lookup relies on the shared AppPath, LoginInfo and
' BenutztEigeneGrdDaten values being set first.
Option Strict Off
Option Explicit On

<ComClass(clsUser.ClassId, clsUser.InterfaceId, clsUser.EventsId)> Public Class clsUser

#Region "COM GUIDs"
	' These  GUIDs provide the COM identity for this class
	' and its COM interfaces. If you change them, existing
	' clients will no longer be able to access the class.
	Public Const ClassId As String = "32C7C482-C560-4a4c-8AA1-CFED6AE40848"
	Public Const InterfaceId As String = "F1D7A7E1-D541-4311-A6C1-79ACD05C7FE7"
	Public Const EventsId As String = "FBD011DF-0DB7-4329-B5AF-C7E9B580E15F"
#End Region

	'local variable to hold property value
    Private mvar_blnID As Integer 'local copy
    Private mvar_blnfkTerminID As Integer 'local copy
    Private mvar_blnPersNr As String 'local copy
    Private mvar_blnPersArt As Integer 'local copy
    Private mvar_blnPersName As String
    Private mvar_blnSyncDate As Date


    Public Property fkTerminID() As Integer
        Get
            fkTerminID = mvar_blnfkTerminID
        End Get
        Set(ByVal value As Integer)
            mvar_blnfkTerminID = value
        End Set
    End Property
    Public Property ID() As Integer
        Get
            ID = mvar_blnID
        End Get
        Set(ByVal value As Integer)
            mvar_blnID = value
        End Set
    End Property
    Public Property PersNr() As String
        Get
            PersNr = mvar_blnPersNr
        End Get
        Set(ByVal value As String)
            mvar_blnPersNr = value
        End Set
    End Property
    ''' <summary>
    ''' Builds the name from the database on each read instead of returning a stored value. PersNr
    ''' must be set before reading.
    ''' </summary>
    Public Property PersName() As String
        Get
            Dim Connection As ALVEDOR.Basics.bnNETDBConnect.DBConnect
            Dim db As ALVEDOR.Basics.bnNETDbConn.clsConnDB
            Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS
            Dim strname As String = ""

            Try
                ' The branch is chosen by PersNr: "4711" queries Personal by PersonalNr, while
                ' "abc", an empty string or Nothing fails IsNumeric and searches logBenutzer by
                ' Anmeldekuerzel.
                If IsNumeric(PersNr) Then
                    db = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
                    rs = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
                    Connection = New ALVEDOR.Basics.bnNETDBConnect.DBConnect

                    ' Init must run before GetDBPfad so the connection helper can resolve the
                    ' database path from the application path and login.
                    Connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

                    Dim lngError As Short
                    Try
                        ' The DBConnect helper is needed only to get the path, so it is disposed
                        ' right after OpenDatabase on both the success and exception paths, while
                        ' db stays open for the query.
                        db.OpenDatabase(Connection.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.dbtAuftrag), lngError, False, "", "")
                        Connection.Dispose()
                        Connection = Nothing
                    Catch exp As Exception
                        Connection.Dispose()
                        Connection = Nothing
                        ErrorLog(exp, "Fehler beim öffnen der Datenbank (PersName) [frmGantt]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        Return ""
                    End Try

                    ' OpenDatabase reports failure through lngError. Any nonzero value shows a
                    ' message and returns an empty name.
                    If lngError <> 0 Then
                        MsgBox("Datenbank öffnen - - Fehler")
                        db.Dispose()
                        Return ""
                    End If

                    rs = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
                    rs.Database = db

                    Try
                        ' PersNr is inserted without quotes because this branch is only reached
                        ' when IsNumeric accepted it.
                        rs.SQL("SELECT Personal.name FROM Personal where PersonalNr = " & PersNr & "", "Getper", lngError, 0)
                    Catch exp As Exception

                        ErrorLog(exp, "Fehler beim abstellen des SQL Befehls (PersName) [frmGanttTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        db.Dispose()
                        Return ""
                    End Try

                    If lngError <> 0 Then
                        MsgBox("Daten abfragen - - Fehler")
                        db.Dispose()
                        Return ""
                    End If

                    ' Every row overwrites strname, so with several matches the last row's Name is
                    ' returned; with no rows the result stays "".
                    If rs.RecordCount > 0 Then
                        Dim i As Integer = 0
                        Do While Not rs.EOF()
                            strname = rs.Field("Name")
                            i += 1
                            rs.MoveNext(1)
                        Loop
                    End If
                    rs = Nothing
                    ' Each exit path from here on disposes db; this is the normal path after the
                    ' rows are read.
                    db.Dispose()
                    rs = Nothing
                Else
                    'User muss aus Logbenutzer gesucht werden...
                    Dim dbSQL As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
                    Dim rsSQL As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
                    Dim ConnectionSQL As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
                    Dim strDBSQL As String
                    Dim lngErrorSQL As Short

                    ' The same connection setup as the numeric branch, but the path requested is
                    ' dbtSQL2 rather than the order database.
                    ConnectionSQL.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                    Try
                        strDBSQL = ""
                        '04.02.2021 Zweite DB SQL. Für user Abfragen
                        strDBSQL = ConnectionSQL.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.dbtSQL2)

                        dbSQL.OpenDatabase(ConnectionSQL.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.dbtSQL2), lngErrorSQL, False, "", "")
                        ConnectionSQL.Dispose()
                        ConnectionSQL = Nothing
                    Catch exp As Exception
                        ErrorLog(exp, "Fehler beim öffnen der Datenbank (PersName) [frmGantt]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        ConnectionSQL.Dispose()
                        ConnectionSQL = Nothing
                        Return ""
                    End Try

                    ' lngErrorSQL plays the same role as lngError above: nonzero means the open
                    ' failed without throwing.
                    If lngErrorSQL <> 0 Then
                        MsgBox("Datenbank öffnen - - Fehler")
                        dbSQL.Dispose()
                        Return ""
                    End If

                    rsSQL = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
                    rsSQL.Database = dbSQL

                    Try
                        ' Single quotes in the login code are doubled so it stays inside the
                        ' string literal, e.g. O'K becomes 'O''K'.
                        rsSQL.SQL("SELECT Nachname,Vorname FROM [logBenutzer] where Anmeldekuerzel = '" & Replace(PersNr, "'", "''") & "'", "Getper", lngErrorSQL, 0)
                    Catch exp As Exception

                        ErrorLog(exp, "Fehler beim abstellen des SQL Befehls (UserName) [frmGanttTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        dbSQL.Dispose()
                        Return ""
                    End Try

                    If lngErrorSQL <> 0 Then
                        MsgBox("Daten abfragen - - Fehler")
                        dbSQL.Dispose()
                        Return ""
                    End If

                    If rsSQL.RecordCount > 0 Then
                        Dim i As Integer = 0
                        ' The loop runs RecordCount times, and as above the last row wins. A row
                        ' with Vorname "X" and Nachname "Y" gives "X Y", while an empty Vorname
                        ' gives just "Y".
                        For i = 0 To rsSQL.RecordCount - 1
                            If CStr(rsSQL.Field("Vorname")) = "" Then

                                strname = rsSQL.Field("Nachname")
                            Else
                                strname = CStr(rsSQL.Field("Vorname")) & " " & CStr(rsSQL.Field("Nachname"))
                            End If

                            rsSQL.MoveNext(1)
                        Next
                    End If
                    rsSQL = Nothing
                    dbSQL.Dispose()
                    rsSQL = Nothing

                End If
            Catch
                strname = ""
            End Try

            Return strname
        End Get
        Set(ByVal value As String)
            mvar_blnPersName = value
        End Set
    End Property
    ''' <summary>
    ''' Plain stored value; nothing in this class interprets it.
    ''' </summary>
    Public Property PersArt() As Integer
        Get
            PersArt = mvar_blnPersArt
        End Get
        Set(ByVal value As Integer)
            mvar_blnPersArt = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; no conversion or validation is applied.
    ''' </summary>
    Public Property SyncDate() As Date
        Get
            SyncDate = mvar_blnSyncDate
        End Get
        Set(ByVal value As Date)
            mvar_blnSyncDate = value
        End Set
    End Property
End Class
