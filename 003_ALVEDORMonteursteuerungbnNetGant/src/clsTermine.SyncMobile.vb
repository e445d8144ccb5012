Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETDbConn
Imports bnNETBasics.modErrorLog
Imports bnNETBasics.modFuncAll
Imports bnNETBasics.modDateFunc
Imports bnNETBasics.modStringFunc

Partial Public Class clsTermine
#Region "Saves - Anderung wird auf die DB geschribeen"
    Public Function SaveSyncDate(ByRef objTermin As clsTermin) As Boolean
        Dim retval As Boolean
        ' #################################################################################################################################
        'Termine - Klasse Termine Save der Termine
        ' #################################################################################################################################

        If bNOMSGFORMobMonteur = True Then
            ' bNoMessages stays set after this call, so the ErrorLog calls later in the save also
            ' follow this choice.
            bNoMessages = True 'Meldungen unterdrücken 
        Else
            bNoMessages = False 'Meldungen nicht unterdrücken 
        End If
        ' Bei mobilen Monteuren eine Intercept Meldung ausgeben
        If Not objTermin.TerminID <= 0 Then
            If MobMonteur(objTermin.TerminID) = True Then
                ' When messages are suppressed, an appointment already handed to a mobile
                ' technician is saved without asking.
                If bNOMSGFORMobMonteur = False Then
                    If MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden! Möchten Sie den Termin verschieben?", vbYesNo, "Monteursteuerung") = vbYes Then
                        ' Neuer Termin anlegen

                        ' der Alten Termin loeschen 

                        If TerminVerschiebenMobMonteur(objTermin) = False Then
                            ' If the user declines the dialog, the method returns False before the
                            ' database is opened, so nothing is written.
                            Return False
                        End If
                    Else
                        ' eintrag nicht in die DB speichern 
                        Return False
                    End If
                End If
            End If
        End If


        'Definition der DB objekte
        retval = False
        Dim objUsers As clsUsers
        Dim objUser As clsUser
        Dim rs As clsConnRS
        Dim sSQL As String
        Dim db As clsConnDB
        Dim DBConn As DBConnect
        Dim strDBPath As String
        Dim lRet As Short

        'Instaciirung der DB Objekte
        objUsers = New clsUsers
        objUser = New clsUser
        rs = New clsConnRS
        sSQL = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        db = New clsConnDB

        'DB Pfad ermitteln
        DBConn = New DBConnect
        'Bei Init wird Ini aufgerufen und die Ini Datei in abhängigkeit des Parameters BenutztEigeneGrdDaten eingelesen 
        'Nähere Infos hierzu bei Administrator Infos- Programmierung 
        DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        ' The path is the only thing needed from DBConnect, so it is disposed before the database
        ' is opened.
        strDBPath = DBConn.GetDBPfad(DBArten.enuMontStrgTermin)
        DBConn.Dispose()
        DBConn = Nothing

        Try
            db.OpenDatabase(strDBPath, lRet, False, "", "")
        Catch objEx As Exception
            ErrorLog(objEx, "Fehler beim öffnen der Datenbank (Save) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            db.Dispose()
            Return False
        End Try
        rs.Database = db 'DB setzen
        rs.SQL(sSQL, "save", lRet, 0)
        If lRet <> 0 OrElse rs.RecordCount = 0 Then
            db.Dispose()
            Return False
        End If
        Select Case "6"
            Case "6"
                rs.Edit()
                Try
                    ' EditDate and SyncDate get the same value, so the record counts as edited at
                    ' the moment of the sync.
                    rs.Field("EditDate") = objTermin.SyncDate
                    rs.Field("SyncDate") = objTermin.SyncDate
                Catch
                    db.Dispose()
                    Return False
                End Try
                rs.Update() 'Satz in der DB Speichern
                retval = True
            Case Else
                retval = False
                rs = Nothing
                db.Dispose()
                Return retval
        End Select
        rs = Nothing
        db.Dispose()
        Return retval
    End Function

    ''' <summary>
    ''' Looks up the PersonalNr for a BenutzerID and passes it back through sPersNr. An empty code
    ''' returns before any database access. If no row is found, sPersNr keeps the value the caller
    ''' passed in, and the result is False.
    ''' </summary>
    Public Function GetKorrBenutzer(ByRef benutzerkuerzel As String, ByRef sPersNr As String) As Boolean
        Dim errorStr As String = ""
        If benutzerkuerzel = "" Then
            Return False
        End If

        Dim db As clsConnDB = New clsConnDB
        Dim rs As clsConnRS = New clsConnRS
        Dim strSQL As String
        Dim lRet As Short
        Dim DBconn As DBConnect = New DBConnect

        ' DB öffnen
        DBconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        Try
            db.OpenDatabase(DBconn.GetDBPfad(DBArten.enuStdErfassung), lRet, True, "", "")
            DBconn.Dispose()
            DBconn = Nothing

        Catch objEx As Exception
            DBconn.Dispose()
            DBconn = Nothing
            ' Message suppression is switched on only around the ErrorLog call, so the error goes
            ' to the log without a dialog. It is then set back to False.
            bNoMessages = True
            ErrorLog(objEx, "Fehler beim öffnen der Datenbank (addnew) [clsUsers]", enuLogType.Full, enuMessageType.ErrorOnly, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            bNoMessages = False
            Exit Function
        End Try

        If lRet <> 0 Then
            MsgBox("Datenbank öffnen - - Fehler")
            Exit Function
        End If

        ' Recordset öffnen
        rs = New clsConnRS
        rs.Database = db

        ' Single quotes are doubled so that a code containing an apostrophe stays a valid SQL
        ' string literal.
        strSQL = "SELECT Personal.BenutzerID,Personal.PersonalNr FROM Personal where Personal.BenutzerID = '" & Replace(benutzerkuerzel, "'", "''") & "'"


        Try
            rs.SQL(strSQL, "Getper", lRet, 0)
        Catch objEx As Exception
            bNoMessages = True
            ErrorLog(objEx, "Fehler beim erstellen des Pernalscts (addnew) [clsusers]", enuLogType.Full, enuMessageType.ErrorOnly, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            bNoMessages = False
            Exit Function
        End Try

        If lRet <> 0 Then
            Exit Function
        End If

        If rs.RecordCount > 0 Then
            ' Only the first matching row is used. If several staff records share the code, only
            ' the first row's number is returned.
            sPersNr = rs.Field("PersonalNr")
            GetKorrBenutzer = True
            rs.MoveNext(1)
        End If
        rs = Nothing

        db.Dispose()
        rs = Nothing
    End Function

    ''' <summary>
    ''' Works the same way as SaveSyncDate, but stores SyncItemID instead of SyncDate. EditDate
    ''' still receives the SyncDate.
    ''' </summary>
    Public Function SaveSyncDateTobit(ByRef objTermin As clsTermin) As Boolean

        ' #################################################################################################################################
        'Termine - Klasse Termine Save der Termine
        ' #################################################################################################################################

        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True 'Meldungen unterdrücken 
        Else
            bNoMessages = False 'Meldungen nicht unterdrücken 
        End If
        ' Bei mobilen Monteuren eine Intercept Meldung ausgeben
        If Not objTermin.TerminID <= 0 Then
            If MobMonteur(objTermin.TerminID) = True Then
                If bNOMSGFORMobMonteur = False Then
                    If MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden! Möchten Sie den Termin verschieben?", vbYesNo, "Monteursteuerung") = vbYes Then
                        ' Neuer Termin anlegen

                        ' der Alten Termin loeschen 

                        If TerminVerschiebenMobMonteur(objTermin) = False Then
                            Return False
                        End If
                    Else
                        ' eintrag nicht in die DB speichern 
                        Return False
                    End If
                End If
            End If
        End If


        'Definition der DB objekte
        SaveSyncDateTobit = False
        Dim objUsers As clsUsers
        Dim objUser As clsUser
        Dim rs As clsConnRS
        Dim sSQL As String
        Dim db As clsConnDB
        Dim DBConn As DBConnect
        Dim strDBPath As String
        Dim lRet As Short

        'Instaciirung der DB Objekte
        objUsers = New clsUsers
        objUser = New clsUser
        rs = New clsConnRS
        sSQL = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        db = New clsConnDB

        'DB Pfad ermitteln
        DBConn = New DBConnect
        'Bei Init wird Ini aufgerufen und die Ini Datei in abhängigkeit des Parameters BenutztEigeneGrdDaten eingelesen 
        'Nähere Infos hierzu bei Administrator Infos- Programmierung 
        DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        strDBPath = DBConn.GetDBPfad(DBArten.enuMontStrgTermin)
        DBConn.Dispose()
        DBConn = Nothing

        Try
            db.OpenDatabase(strDBPath, lRet, False, "", "")
        Catch objEx As Exception
            ErrorLog(objEx, "Fehler beim öffnen der Datenbank (Save) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            db.Dispose()
            Return False
        End Try
        rs.Database = db 'DB setzen
        rs.SQL(sSQL, "save", lRet, 0)
        If lRet <> 0 OrElse rs.RecordCount = 0 Then
            db.Dispose()
            Return False
        End If
        Select Case "6"
            Case "6"
                rs.Edit()
                Try
                    rs.Field("EditDate") = objTermin.SyncDate
                    rs.Field("SyncItemID") = objTermin.SyncItemID
                Catch
                    db.Dispose()
                    Return False
                End Try
                rs.Update() 'Satz in der DB Speichern
                SaveSyncDateTobit = True
            Case Else
                SaveSyncDateTobit = False
                rs = Nothing
                db.Dispose()
                Return SaveSyncDateTobit
        End Select
        rs = Nothing
        db.Dispose()
    End Function

#End Region
#Region "FindSyncItemID"
    ''' <summary>
    ''' Loads every appointment that shares the SyncItemID of the given appointment, ordered by
    ''' TerminID. An empty SyncItemID returns False without querying.
    ''' </summary>
    Public Function FindSyncItemID(ByRef objterminID As clsTermin) As Boolean
        ' **************************************************************************************************************************************
        ' Termine - Klasse clsTermine Funktion, die alle Termine mit der SyncItemID des übergebenen Termins einliest.
        '
        ' Parameter: objterminID mit der SyncItemID
        ' Return => Als Boolean mit Erfolgsmeldung
        Dim rs As New clsConnRS
        Dim strSql As String
        Dim DBConn As DBConnect
        Dim db As clsConnDB
        Dim sDB As String
        Dim lRet As Short
        Dim objTermin As clsTermin
        Dim i As Integer

        If objterminID.SyncItemID = "" Then
            rs = Nothing 'Objekt killen
            Return False 'Falls keine SyncItemID übergeben wurde, gleich wieder abbrechen
        End If

        'Erstellen des SelectStrings mit Übergabe der SyncItemID
        strSql = "select * from MontStrgTermine" _
        & " where SyncItemID = '" & Replace(objterminID.SyncItemID, "'", "''") & "'" _
        & " ORDER BY TerminID;"

        db = New clsConnDB 'Neue Database-Klasse erzeugen

        'DB Pfad ermitteln
        DBConn = New DBConnect
        'Bei Init wird Ini aufgerufen und die Ini Datei in abhängigkeit des Parameters BenutztEigeneGrdDaten eingelesen 
        'Nähere Infos hierzu bei Administrator Infos- Programmierung 
        DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sDB = DBConn.GetDBPfad(DBArten.enuMontStrgTermin)
        DBConn.Dispose()
        DBConn = Nothing

        db.OpenDatabase(sDB, lRet, False, "", "")
        rs.Database = db
        rs.SQL(strSql, "findTermine", lRet, 0)
        If rs.RecordCount = 0 Then
            ' With no match only the counter is reset. Entries from an earlier load stay in
            ' m_ArrTermine.
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ' Resizes the array to exactly the record count, which replaces the previous contents.
            ' For example, 3 rows give indexes 0 to 2.
            ReDim m_ArrTermine(rs.RecordCount - 1)

            i = 0
            Do While Not rs.EOF
                objTermin = New clsTermin

                FillTermin(objTermin, rs)

                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        rs = Nothing
        db.Dispose()
        Return True
    End Function
#End Region
#Region "löshen eines oaputten Termins aus der DB"
    ' löscht eien Defekten Termin (keine PhaseVonPhaseBis)
    Public Function DeleteDamagedTermin(iTerminID As Integer) As Boolean
        Dim rs As New clsConnRS
        Dim strSQL As String
        Dim DBConn As DBConnect
        Dim DB As clsConnDB
        Dim strDBPath As String

        Dim TerminID As String
        Dim Kurzbezeichnung As String
        Dim TerminVon As String
        Dim TerminBis As String
        Dim TerminBemerkung As String

        Dim objusers As clsUsers

        Dim lRet As Short
        Dim strSqlDelete As String

        ' IDs of zero or below return False. Any other ID returns True, whether or not a row was
        ' found or the user confirmed the delete.
        If iTerminID <= 0 Then
            rs = Nothing
            Return False
        End If

        strSQL = "select * from MontStrgTermine" _
        & " where TerminID = " & iTerminID & ""

        DB = New clsConnDB 'Neue Database-Klasse erzeugen

        'DB Pfad ermitteln
        DBConn = New DBConnect
        'Bei Init wird Ini aufgerufen und die Ini Datei in abhängigkeit des Parameters BenutztEigeneGrdDaten eingelesen 
        'Nähere Infos hierzu bei Administrator Infos- Programmierung 
        DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        strDBPath = DBConn.GetDBPfad(DBArten.enuMontStrgTermin)
        DBConn.Dispose()
        DBConn = Nothing

        DB.OpenDatabase(strDBPath, lRet, False, "", "")
        rs.Database = DB
        rs.SQL(strSQL, "findTermine", lRet, 0)

        If rs.RecordCount > 0 Then
            TerminID = ""
            Try
                ' Each field is read in its own Try, so a damaged row can still be shown.
                ' Unreadable fields simply stay blank in the dialog.
                TerminID = rs.Field("TerminID")
            Catch
            End Try

            Kurzbezeichnung = ""
            Try
                Kurzbezeichnung = rs.Field("Kurzbezeichnung")
            Catch
            End Try

            TerminVon = ""
            Try
                TerminVon = rs.Field("TerminVon")
            Catch
            End Try
            TerminBis = ""
            Try
                TerminBis = rs.Field("TerminBis")
            Catch
            End Try
            TerminBemerkung = ""

            objusers = New clsUsers
            Try
                objusers.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
                ' The PersName values of the entries found for this TerminID are joined with ";"
                ' for the dialog. Two entries A and B give "A;B".
                objusers.Find(iTerminID)
                If objusers.Count > 0 Then
                    For i As Integer = 0 To objusers.Count - 1
                        If TerminBemerkung = "" Then
                            TerminBemerkung = objusers(i).PersName
                        Else
                            TerminBemerkung = TerminBemerkung & ";" & objusers(i).PersName
                        End If
                    Next
                End If
            Catch
            End Try


            If MsgBox("Der Termin mit der TerminID: " & iTerminID & " ist fehlerhaft!" & vbCrLf & vbCrLf & "Details:" & vbCrLf & TerminVon & "-" & TerminBis & vbCrLf & Kurzbezeichnung & vbCrLf & TerminBemerkung & vbCrLf & vbCrLf & "Wollen Sie diesen Termin aus der DB entfernen?", MsgBoxStyle.YesNo, "Defekter Termin") = vbYes Then
                ' The entries found by objusers.Find are deleted first. The appointment row itself
                ' is deleted after them.
                If objusers.Count > 0 Then
                    For i As Integer = 0 To objusers.Count - 1
                        objusers.Delete(objusers(i))
                    Next
                End If
                objusers.Dispose()
                objusers = Nothing
                strSqlDelete = "delete FROM MontStrgTermine" _
                 & " WHERE TerminID = " & iTerminID & ""

                ' The delete statement runs through the same recordset call that is used for
                ' selects.
                rs.SQL(strSqlDelete, "findTermine", lRet, 0)
            End If
        End If
        rs.Dispose()
        rs = Nothing
        DB.CloseDatabase()
        DB.Dispose()
        Return True
    End Function
#End Region

#Region "Termin Verschieben "
    ' Zeigt den Dialog zum Verschieben eines an den mob. Monteur ausgegebenen Termins
    Public Function TerminVerschiebenMobMonteur(ByRef objterminID As clsTermin) As Boolean
        Dim frmNeuterminverschieben As frmTerminverschieben
        frmNeuterminverschieben = New frmTerminverschieben
        ' neuer termin 
        frmNeuterminverschieben.TerminALT = objterminID
        ' Both properties receive the same clsTermin instance. Changes the dialog makes through
        ' either property end up in that one object.
        frmNeuterminverschieben.TerminNEU = objterminID
        ' True only when the dialog saved the move; closing it without saving gives False.
        TerminVerschiebenMobMonteur = (frmNeuterminverschieben.ShowDialog() = DialogResult.OK)
        ' The possibly changed appointment is handed back through the ByRef parameter.
        objterminID = frmNeuterminverschieben.TerminALT
        frmNeuterminverschieben.Dispose()
        frmNeuterminverschieben = Nothing
    End Function
#End Region

#Region "Anzeigen von Termin Serien"


    ' ################

    Private Shared Function IniRead( _
    ByVal sSection As String, _
    ByVal sKey As String, _
    ByVal sDefault As String, _
    ByVal sFileName As String) As String
        ' The buffer holds 255 characters, so longer INI values come back cut off.
        Dim s As New System.Text.StringBuilder(255)
        GetPrivateProfileString(sSection, sKey, sDefault, s, s.Capacity, sFileName)
        Return s.ToString
    End Function

#Region "FindTerminSerieUpdatekopierteTermine"
    ''' <summary>
    ''' Adds one entry per series to m_ArrTermine. The series columns are stored in
    ''' TerminDauertermin (SerienMuster), BenutzerIDCre (Beginn) and BenutzerIDEdit (Ende).
    ''' </summary>
    Public Function FindTerminSerieUpdatekopierteTermineEinzeln(ByRef TerminSerienID As Integer) As Boolean
        ' **************************************************************************************************************************************
        ' Termine - Klasse clsTermine Funktion, die zu einer Terminserie den ersten Termin mit den Serienkopfdaten einliest.
        '
        ' Parameter: TerminSerienID als Key der Serie
        ' Return => Als Boolean mit Erfolgsmeldung
        Dim rs As New clsConnRS

        'DB Objekte
        Dim DB As clsConnDB
        Dim DBConn As DBConnect

        Dim lret As Short
        Dim strDBPath As String
        Dim strSQL As String
        Dim objTermin As clsTermin
        Dim i As Integer

        'Select-Strings bilden
        strSQL = "SELECT MontstrgTermine.*, " _
                & "MontStrgTerminSerie.Beginn, " _
                & "MontStrgTerminSerie.Ende, " _
                & "MontStrgTerminSerie.SerienMuster " _
                & "FROM MontstrgTermine " _
                & "LEFT JOIN MontStrgTerminSerie ON " _
                & "MontstrgTermine.IDSerie = MontStrgTerminSerie.SerienID " _
                & "WHERE MontStrgTermine.IDSerie = " & TerminSerienID & ""

        DB = New clsConnDB

        DBConn = New DBConnect

        'Bei Init wird Ini aufgerufen und die Ini Datei in abhängigkeit des Parameters BenutztEigeneGrdDaten eingelesen 
        'Nähere Infos hierzu bei Administrator Infos- Programmierung 
        DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        strDBPath = DBConn.GetDBPfad(DBArten.enuMontStrgTermin)
        DBConn.Dispose()
        DBConn = Nothing

        DB.OpenDatabase(strDBPath, lret, False, "", "")
        rs.Database = DB

        rs.SQL(strSQL, "findTermine", lret, 0)
        ' -1 serves as the "no series yet" marker, so the first row always starts an entry.
        Dim TerminSerienIDalt As Integer = -1
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else


            i = 0
            m_ArrTermine = Nothing
            Do While Not rs.EOF
                ' A row with the same IDSerie as the row before is skipped. Because the WHERE
                ' clause limits the query to one series, at most one entry is added.
                If TerminSerienIDalt = CInt(rs.Field("IDSERIE")) Then
                Else
                    TerminSerienIDalt = CInt(rs.Field("IDSERIE"))
                    'neu
                    If m_ArrTermine Is Nothing Then
                        ReDim m_ArrTermine(0)
                    Else
                        ' The array grows by one element and keeps its existing entries. For
                        ' example, a length of 2 grows to indexes 0 to 2.
                        ReDim Preserve m_ArrTermine(m_ArrTermine.Length)
                    End If
                    objTermin = New clsTermin

                    FillTermin(objTermin, rs)

                    objTermin.TerminDauertermin = CStr(rs.Field("SerienMuster"))
                    objTermin.BenutzerIDCre = CStr(rs.Field("Beginn"))
                    objTermin.BenutzerIDEdit = CStr(rs.Field("Ende"))
                    m_ArrTermine(i) = objTermin
                    i = i + 1
                End If
                rs.MoveNext(1)
            Loop
            ' The counter reflects only the entries added by this call, counted from index 0.
            m_Zaehler = i
        End If
        rs = Nothing
        DB.Dispose()
        Return True
    End Function
#End Region


#End Region

End Class
