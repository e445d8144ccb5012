Imports ALVEDOR.Adressverwaltung.renmeLor
Imports C1.Win.C1Input
Imports bnNETBasics.Errors
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETDbConn

''' <summary>
''' Dialog that moves one appointment. The caller must set TerminNEU (proposed times) and TerminALT
''' (at least TerminID) before showing it. Saving appends one history row to
''' MontStrgTerminVerschiebungMM and can send an SMS first.
''' </summary>
<System.CLSCompliant(False)> _
Public Class frmTerminverschieben
    Inherits ALVEDOR.Basics.Controls.bnNETForm.clsBnNETForm


    ''' <summary>
    ''' TerminNEU supplies the times shown in the editors and the text of the message. TerminALT is
    ''' replaced in Load by the record read from the database, and Save overwrites its
    ''' TerminVon/TerminBis in memory.
    ''' </summary>
    Public TerminNEU As clsTermin
    Public TerminALT As clsTermin

    ''' <summary>
    ''' Firstdate is four months before today and LastDate is one month before today. Load widens
    ''' this range by 150 years on each side, so the search is not limited by date in practice.
    ''' </summary>
    Public Firstdate As Date
    Public LastDate As Date


    'Hier wird die Deaktivierung des neuen Termins bzw. der Aktivierung des Datums gescteuert:
    Dim bactiv As Boolean = False
    ''' <summary>
    ''' Every ValueChanged handler exits while the form is invisible. Load therefore fills the
    ''' editors while hidden, so the date and time editors are not recombined with each other
    ''' half-filled.
    ''' </summary>
    Private Sub frmTerminverschieben_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Visible = False

        Dim dat As Date = TerminNEU.TerminVon
        Dim det As Date = TerminNEU.TerminBis

        Dim tNewTermin As clsTermin = New clsTermin
        Dim tTermine As clsTermine = New clsTermine

        Firstdate = Date.Today.AddMonths(-4)
        LastDate = Firstdate.AddMonths(3)

        tTermine.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
        tNewTermin.TerminID = TerminALT.TerminID
        Try
            ' If the date-bounded search throws, the search is repeated by TerminID alone.
            tTermine.Find(tNewTermin, "", "", "", "", Firstdate.AddYears(-150), LastDate.AddYears(150))
        Catch
            tTermine.Find(tNewTermin)
        End Try
        ' An appointment without a date yet lies outside every date range, so it is found by TerminID.
        If tTermine.Count = 0 Then tTermine.Find(tNewTermin)


        ' When nothing is found, the form closes while still invisible, and none of the message
        ' text below is built.
        If tTermine.Count > 0 Then
            TerminALT = tTermine.Item(0)

            ' The date and time editors both receive the full DateTime. The date editor shows
            ' dd/MM/yyyy and the time editor shows the time part of the same value.
            jsccStartDate.Value = TerminNEU.TerminVon
            jsccEndDate.Value = TerminNEU.TerminBis

            jsccStartTime.Value = TerminNEU.TerminVon
            jsccEndTime.Value = TerminNEU.TerminBis
            jsccEndDate.Visible = True
            jsccEndTime.Visible = True
            jsccStartDate.Visible = True
            jsccStartTime.Visible = True

        Else
            MsgBox("Der Termin wurde nicht gefunden")
            tTermine.Dispose()
            tTermine = Nothing
            tNewTermin = Nothing
            Me.Close()
            Exit Sub
        End If

        ' From here on, user edits trigger the ValueChanged handlers.
        Me.Visible = True

        '---------------------------------------------------------------------------------
        'Nachdem die Termine abgeändert worden sind, muss natürlich noch der SMS-Versand
        'angestossen werden, um die betroffenen Monteure zu benachrichtigen, natürlich
        'nur, wenn der Monteurstammsatz über eine Mobilfunknummer verfügt!
        'Dies bedeutet dann natürlich auch, dass die Monteure die Daten im neuen
        'Anmeldeverfahren bereits erfasst haben bzgl. der Mobilfunknummer, sprich, wir
        'müssen hier mit zwei Datenbestände arbeiten (ACCESS für Monteurstamm und evt. SQL für Adressdaten)
        '---------------------------------------------------------------------------------
        Dim tAdrSrv As AddressServer = New AddressServer
        Dim tAdress As Adressen = New Adressen(tAdrSrv)

        tAdrSrv.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
        Dim lstrMaiMessage As String = ""
        'Hier wird in den Datenbestand der Adressen gewechselt, um die Termine zu bennenen!
        Dim Subunternehmer As New Adressen
        Subunternehmer.AdressServer = tAdrSrv
        ' The message header uses the first matching subcontractor. It holds name;street;town;main
        ' phone;main mobile, followed by a line with "-".
        Subunternehmer.Find(TerminNEU.Adresse, Adressen.enuAddressRange.AddressFull)

        If Subunternehmer.Count > 0 Then
            lstrMaiMessage = Subunternehmer.Item(0).Name & ";" & Subunternehmer.Item(0).Strasse & ";" & Subunternehmer.Item(0).Ort(0).Ort & ";" & Subunternehmer.Item(0).HauptTelefon(0).Kontakt & ";" & Subunternehmer.Item(0).HauptMobil(0).Kontakt & vbCrLf + "-" + vbCrLf
        End If

        ' CStr of a Date with no date part and midnight time yields only "00:00:00". That case is
        ' treated as "no appointment agreed yet".
        If CStr(TerminALT.TerminVon) <> "00:00:00" Then
            lstrMaiMessage = "Achtung Terminverschiebung Mobiler Auftrag:(" & BenutzerID & ")" & vbCrLf &
                "Bisher: " & TerminALT.TerminVon & " Bis " & TerminALT.TerminBis & vbCrLf &
                "Neu: " & TerminNEU.TerminVon & " Bis " & TerminNEU.TerminBis & vbCrLf &
                Trim(TerminNEU.TypNr) & vbCrLf & "-" & vbCrLf & lstrMaiMessage & TerminNEU.Beschreibung
        Else
            lstrMaiMessage = "Achtung Terminverschiebung Mobiler Auftrag:(" & BenutzerID & ")" & vbCrLf &
                "Bisher: kein Termin vereinbart" & vbCrLf &
                "Neu: " & TerminNEU.TerminVon & " Bis " & TerminNEU.TerminBis & vbCrLf &
                Trim(TerminNEU.TypNr) & vbCrLf & "-" & vbCrLf & lstrMaiMessage & TerminNEU.Beschreibung
        End If

        ' The user can edit this text. It becomes the SMS subject and is also stored as
        ' Beschreibung of the history row.
        Me.txtInterneBemerkung.Text = lstrMaiMessage

        tTermine.Dispose()
        tTermine = Nothing
        tNewTermin = Nothing

    End Sub

    Private Sub jsccStartDate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccStartDate.GotFocus

        If Me.Visible = False Then
            Exit Sub
        End If

        If bactiv Then Exit Sub

    End Sub

    ''' <summary>
    ''' Picking a new day keeps the start time's time of day. For example, a new day combined with
    ''' start time 08:30 gives that day at 08:30.
    ''' </summary>
    Private Sub jsccStartDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccStartDate.ValueChanged

        If Me.Visible = False Then
            Exit Sub
        End If

        Dim StartDate As Date
        Dim StartTime As Date
        Dim newDate As Date

        Try
            'Zuerst muss überprüft werden, ob das Termin-Datum gesetzt ist, ist dies nicht gesetzt, so wird auf jeden Fall das 
            'Anfangsdatum gesetzt, da es keinen Sinn macht, eine Uhrzeit zu haben und kein Datum!
            StartDate = CDate(jsccStartDate.Value).Date
            StartTime = CDate(jsccStartTime.Value)
            newDate = StartDate.Add(StartTime.TimeOfDay)
            Me.jsccStartDate.Value = newDate
        Catch ex As Exception
        End Try

        ' A start after the end pulls the end date editor up to the start day and time. Its own
        ' ValueChanged handler then applies the end time's time of day.
        If CDate(Me.jsccStartDate.Value) > CDate(Me.jsccEndDate.Value) Then
            'Schon hier wird synchronisiert. Grund: Abfrage des Ereignisses bei optionaler Zeiteingabe, z.B. von - bis, Eingabe Bereich nach der Reihe ohne Datum
            Me.jsccEndDate.Value = CDate(jsccStartDate.Value).Date.Add(CDate(jsccStartTime.Value).TimeOfDay)
        End If

    End Sub

    Private Sub jsccEndDate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccEndDate.GotFocus
        If Me.Visible = False Then
            Exit Sub
        End If

        If bactiv Then Exit Sub
    End Sub

    Private Sub jsccEndDate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccEndDate.ValueChanged
        If Me.Visible = False Then
            Exit Sub
        End If

        ' The end date editor always carries the end time editor's time of day, so changing only
        ' the day keeps the end time.
        Me.jsccEndDate.Value = CDate(Me.jsccEndDate.Value).Date.Add(CDate(Me.jsccEndTime.Value).TimeOfDay)

        If CDate(Me.jsccEndDate.Value).ToShortDateString <> CDate(Me.jsccStartDate.Value).ToShortDateString Then
        Else
        End If


    End Sub

#Region "Zeit-Felder Funktionen"

    Private Sub jsccStartTime_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccStartTime.GotFocus
        If Me.Visible = False Then
            Exit Sub
        End If

        If bactiv Then Exit Sub
    End Sub


    ''' <summary>
    ''' A time without a date is refused. The time is cleared and focus moves to the start date.
    ''' </summary>
    Private Sub jsccStartTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccStartTime.ValueChanged
        If Me.Visible = False Then
            Exit Sub
        End If

        If jsccStartDate.Value Is Nothing Or jsccStartDate.ValueIsDbNull = True Then
            Me.jsccStartTime.Value = Nothing
            MsgBox("Bitte wählen Sie zuerst ein Datum für den Termin aus.", MsgBoxStyle.Information, "Monteursteuerung")
            Me.jsccStartDate.Focus()
            Exit Sub
        End If

        ' The combined value lives in the date editor. The time editor keeps the value the user
        ' typed.
        Me.jsccStartDate.Value = CDate(jsccStartDate.Value).Date.Add(CDate(jsccStartTime.Value).TimeOfDay)
        ' jsccEndTime.Tag holds the current start time. It is refreshed on every start change and
        ' again when the end drop-down opens.
        Me.jsccEndTime.Tag = Me.jsccStartTime.Value
    End Sub

    Private Sub jsccEndTime_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccEndTime.DropDownOpened
        Me.jsccEndTime.Tag = Me.jsccStartTime.Value
    End Sub

    Private Sub jsccEndTime_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccEndTime.GotFocus
        If Me.Visible = False Then
            Exit Sub
        End If

        If bactiv Then Exit Sub
    End Sub

    Private Sub jsccEndTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles jsccEndTime.ValueChanged
        If Me.Visible = False Then
            Exit Sub
        End If

        If jsccEndDate.Value Is Nothing Or jsccEndDate.ValueIsDbNull = True Then
            Me.jsccEndTime.Value = Nothing
            MsgBox("Bitte wählen Sie zuerst ein Datum für den Termin aus.", MsgBoxStyle.Information, "Monteursteuerung")
            Me.jsccEndDate.Focus()
            Exit Sub
        End If
        Me.jsccEndDate.Value = CDate(jsccEndDate.Value).Date.Add(CDate(jsccEndTime.Value).TimeOfDay)

    End Sub

#End Region

    ''' <summary>
    ''' The SMS is sent before the database is written. If no technician has a mobile number or
    ''' SendSMS returns False, the method exits, nothing is saved, and the dialog stays open. The
    ''' dialog result is OK only once the history row is written.
    ''' </summary>
    Private Sub bnnetspeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnnetspeichern.Click

        If rdbSMS.Checked = True Then
            '----------------------------------------------------------------------------
            'Verlauf: Nach dem DB-Update werden, entsprechend der Option, die
            'Terminverschiebungen per SMS versendet (siehe Klasse: clsSMS)
            'Nachfolgend wird die Liste der per SMS benachrichtigte Monteur erneuert.
            'Die Funktion [getMonteurHandynrByPersonalNr] gibt eine ArrayList zurück,
            'den Aufbau bestimmt in diesem Fall die Deklaration der Funktion.
            'Anmerkung: Da es pro Termin per Default nur einen Monteur gibt, wird auch
            'nur dieses Datenfeld (PersNr) genutzt, daher auch beim zurückladen nicht
            'noch einmal die ArrayList aufgerufen, sondern der einzelne Eintrag (PersNr)
            '--------------------------------------------------------------------------------
            Dim sMonteurNr As String = ""                           'Nummer der Monteure
            Dim sMonteure As String = ""                            'Namen der Monteure'
            Dim MonteurHandy As Kontakt
            '------------------------------------------------------------------------------
            'Hier werden bereits alle Infos gesammelt, die später im SMS-Versand genutzt
            'werden sollen.
            '-----------------------------------------------------------------------------
            If Me.TerminALT.oUsers IsNot Nothing Then
                For i As Integer = 0 To Me.TerminALT.oUsers.Count - 1
                    'Hier wird noch einmal geprüft, ob die Variablen mit Inhalt belegt worden sind, da bei mehreren Monteuren es möglich wäre
                    'das alle keine Mobil-Nr. haben - in diesem Fall soll keine SMS versendet werden!
                    'Ausserdem kann es sein soll SMS nicht angekreuzt werden, hier muss dann über die Größe des Arrays entschieden werden!
                    If sMonteurNr = "" Or sMonteure = "" Then
                        sMonteurNr = Me.TerminALT.oUsers(i).PersNr
                        Dim lobjMonateurHandies As New ArrayList
                        lobjMonateurHandies = getMonteurHandynrByPersonalNr(Me.TerminALT.oUsers(i).PersNr)
                        If lobjMonateurHandies.Count > 0 Then
                            MonteurHandy = New Kontakt
                            MonteurHandy = lobjMonateurHandies(0)
                            sMonteure = Me.TerminALT.oUsers(i).PersName & " (" & Me.TerminALT.oUsers(i).PersNr & ") Mobil: " & MonteurHandy.TelNrN
                            MonteurHandy = Nothing
                            lobjMonateurHandies = Nothing
                        Else
                            sMonteure = Me.TerminALT.oUsers(i).PersName & " (" & Me.TerminALT.oUsers(i).PersNr & ")"
                        End If
                    Else
                        sMonteurNr += "; " & Me.TerminALT.oUsers(i).PersNr
                        'Hier wird geprüft, ob der Monteur eine Mobilfunknummer besitzt oder nicht, dies geschieht, indem
                        'die Liste der Monteurhandys zurückgegeben wird und im Erfolgsfalle überprüft immer nur den
                        'den zunächst ermittelten Index (0) zu nehmen, sodass pro Primärauftrag auch nur eine Mobilfunknummer dem Mailtext beigefügt wird!
                        Dim lobjMonateurHandies As New ArrayList
                        lobjMonateurHandies = getMonteurHandynrByPersonalNr(Me.TerminALT.oUsers(i).PersNr)
                        If lobjMonateurHandies.Count > 0 Then
                            MonteurHandy = New Kontakt
                            MonteurHandy = lobjMonateurHandies(0)
                            sMonteure += "; " & Me.TerminALT.oUsers(i).PersName & " (" & Me.TerminALT.oUsers(i).PersNr & ") Mobil: " & MonteurHandy.TelNrN
                            MonteurHandy = Nothing
                            lobjMonateurHandies = Nothing
                        Else
                            sMonteure = sMonteure & "; " & Me.TerminALT.oUsers(i).PersName & " (" & Me.TerminALT.oUsers(i).PersNr & ")"
                        End If
                    End If
                Next
            End If
            Dim ll_monteure As Int32 = 0
            ' This counts the entries that carry a mobile number. For example, "A (1) Mobil: 0171;
            ' B (2)" splits into two entries and gives 1.
            Dim arr_monteure() As String = sMonteure.Split(";")
            For m As Integer = 0 To arr_monteure.Length - 1
                If Not arr_monteure(m).Contains("Mobil") Then Continue For
                ll_monteure += 1
            Next
            ' Without any mobile number, neither the SMS nor the history row is written.
            If ll_monteure = 0 Then
                MsgBox("Der Auftrag kann nicht per SMS versendet werden, da keinem Monteure eine Mobilfunknummer zugeordnet ist! Bitte holen Sie dies im Personalstamm nach!", MsgBoxStyle.Information, "SMS-Versand")
                Exit Sub
            End If

            '-------------------------------------------------------------------------------
            'Anmerkung: Es gibt beim mobilen Auftrag nur einen Monteur pro Primärauftrag (Kopf), somit
            'kann davon ausgegangen werden, dass in jedem Terminstammsatz nur einen Monteur zugewiesen hat.
            '------------------------------------------------------------------------------
            Dim SMS As New clsSMS
            SMS.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            Dim sBetreff As String = ""
            Dim sNachricht As String
            sNachricht = sMonteure
            'Hier wird die Bemerkung aus dem Formular genutzt:
            sBetreff = txtInterneBemerkung.Text

            If Not chkZeitpunkt.Checked Then
                If Not SMS.SendSMS(True, sBetreff, sMonteurNr, "") Then Exit Sub
            Else
                ' The send time is passed as the editor's display text inside the
                ' "SENDEZEITPUNKT=" option.
                If Not SMS.SendSMS(True, sBetreff, sMonteurNr, "SENDEZEITPUNKT=" & Me.jsccVersendezeitpunkt.Text) Then Exit Sub
            End If
            SMS.Dispose()
            SMS = Nothing
        End If

        '-------------------------------------------------------
        'Hauptverlauf: Es wird sofort die Datenbank bearbeitet.
        'Anschliessend wird die 
        'Eigenschaften des clsTermin-Objekts genutzt, die die
        'Überarbeiteten Neuen Termine enthalten.
        '-------------------------------------------------------
        Dim tconnrs As New clsConnRS
        ' The rows for the old TerminID only serve as an updatable recordset. AddNew always
        ' appends, so every save adds one more history row.
        Dim strSQL As String = "Select * FROM MontStrgTerminVerschiebungMM WHERE fkTerminID = " & TerminALT.TerminID & ";"
        Dim tconndb As New clsConnDB
        Dim DBPath As String
        Dim iDat As Int16

        Dim tDbPathObj As New DBConnect
        tDbPathObj.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        DBPath = tDbPathObj.GetDBPfad(DBArten.Termin_DB)
        tDbPathObj.Dispose()
        tDbPathObj = Nothing

        Try
            tconndb.OpenDatabase(DBPath, iDat)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Save) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try

        tconnrs.Database = tconndb
        tconnrs.SQL(strSQL, "save", iDat)

        Try
            tconnrs.AddNew()
            tconnrs.Edit()
            tconnrs.Field("fkterminID") = TerminNEU.TerminID
            ' On a freshly added row these fields are blank, so the creator fields are filled on
            ' each save.
            If Convert.ToString(tconnrs.Field("Createuser")) = "" Then
                If Not BenutzerID Is Nothing Then tconnrs.Field("Createuser") = BenutzerID
            End If
            If Convert.ToString(tconnrs.Field("Createdate")) = "" Then tconnrs.Field("Createdate") = Now

            If BenutzerID = Nothing Then
                tconnrs.Field("Edituser") = ""
            Else
                tconnrs.Field("Edituser") = BenutzerID
            End If
            tconnrs.Field("Editdate") = Now
            ' The old times come from the record reread in Load, not from the values the caller
            ' passed in.
            tconnrs.Field("TerminVonAlt") = TerminALT.TerminVon
            tconnrs.Field("TerminBisAlt") = TerminALT.TerminBis

            tconnrs.Field("TerminVonNeu") = Me.jsccStartDate.Value
            tconnrs.Field("TerminBisNeu") = Me.jsccEndDate.Value
            ' The caller sees the moved times through TerminALT after the dialog closes.
            TerminALT.TerminVon = CDate(Me.jsccStartDate.Value)
            TerminALT.TerminBis = CDate(Me.jsccEndDate.Value)
            tconnrs.Field("Beschreibung") = Me.txtInterneBemerkung.Text
            tconnrs.Field("MMSync") = 0

            tconnrs.Update()
            Me.DialogResult = DialogResult.OK

            tconndb.CloseDatabase()
            tconndb.Dispose()
            tconnrs = Nothing

        Catch exc1 As Exception
            ErrorLog(exc1, "Fehler beim Speichern der Terminverschiebung (Save) [frmTerminverschieben]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            tconndb.Dispose()
        End Try

        Me.Close()

    End Sub

    ''' <summary>
    ''' Accepts one personnel number or several separated by ";". Returns every mobile contact of
    ''' each number in order, and callers use only entry 0. An empty list means no mobile number.
    ''' </summary>
    Private Function getMonteurHandynrByPersonalNr(ByVal PersonalNr As String) As ArrayList
        Dim myArraylist As New ArrayList
        Dim aPersonalNr() As String = PersonalNr.Split(";")
        Dim sMonteurKrzl As String

        For Each strMonteurNr As String In aPersonalNr
            sMonteurKrzl = getAdrKrzlByPersonalNr(strMonteurNr)
            If sMonteurKrzl <> "" Then
                Dim newArrayList As New ArrayList
                newArrayList = getHandyKontakteByAdrKrzl(sMonteurKrzl)
                For Each addItem As Kontakt In newArrayList
                    myArraylist.Add(addItem)
                Next
            End If
        Next
        Return myArraylist
    End Function

    Private Function getAdrKrzlByPersonalNr(ByVal PersonalNr As String) As String
        'Gibt das Adress-Kürzel für den Monteur zurück
        Dim strMonteurKrzl As String = ""
        Dim retVal As Int16 = 0
        Dim bools As Boolean = True
        Dim MT_conDB As New clsConnDB
        Dim MT_conRS As New clsConnRS
        Dim MT_strSQL As String = ""
        Dim strPW As String = ""
        Dim strUser As String = ""

        ' The personnel number is placed unquoted into the SQL, so only numeric values are
        ' queried. Any other value returns "".
        If Not IsNumeric(PersonalNr) Then Return strMonteurKrzl

        Try
            Dim Monteur As New bnAXNETDbPath.clsBnAxNETDbPath
            Monteur.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
            MT_conDB.OpenDatabase(Monteur.FilePath(bnAXNETDbPath.enuFileName.Personal_DB), retVal, bools, strUser, strPW)

            'Name und Adr-Kurzel auslesen:
            '-----------------------------
            MT_conRS.Database = MT_conDB
            MT_strSQL = "SELECT Personal.Name, Personal.AdrKuerzel FROM Personal WHERE (Personal.PersonalNr = " & PersonalNr.ToString() & ");"
            MT_conRS.SQL(MT_strSQL, "KuerzelZuMonteur", retVal)
            If MT_conRS.RecordCount > 0 Then
                MT_conRS.MoveFirst()
                ' A NULL abbreviation also returns "". getMonteurHandynrByPersonalNr then skips
                ' the contact lookup for this number.
                If Not MT_conRS.Field("AdrKuerzel") Is System.DBNull.Value Then
                    strMonteurKrzl = MT_conRS.Field("AdrKuerzel").ToString()
                Else

                End If
            Else

            End If
            Monteur = Nothing
        Catch oExc As Exception
        Finally
            ' The personnel database is closed even when the query throws. Any error yields an
            ' empty abbreviation.
            MT_conDB.CloseDatabase()
        End Try
        Return strMonteurKrzl
    End Function

    Private Function getHandyKontakteByAdrKrzl(ByVal AdrKrzl As String) As ArrayList
        'Hier liegen alle Informationen über den Monteur bzw. den Adressaten vor
        'Es gibt aber ein Problem. Natürlich könnten auch andere Adressen ein
        'Handy besitzen. Korrekterweise müsste bei Subunternehmern zwischen
        'Handy und Telefon unterschieden werden. Da in diesem Fall aber von Monteuren
        'ausgegangen wird, die immer ein Handy besitzen, wird hier von Kontakten in der
        'Rubrik Telefon, wo wiederum eine Mobilfunknummer hinterlegt ist, gesucht und dann jeweils
        'der erste zurückgegeben. Sollen alle zurückgegeben werden, muss die Datentype zu Monteur-Telefonnummern
        'gewechselt werden.
        Dim MT_Telefonnummern As New ArrayList
        Dim retVal As Int16 = 0
        Dim bools As Boolean = False
        Dim MT_conDB As New clsConnDB
        Dim MT_conRS As New clsConnRS
        Dim MT_strSQL As String = ""
        Dim strPW As String = ""
        Dim strUser As String = ""

        Try
            Dim Monteur As New bnAXNETDbPath.clsBnAxNETDbPath
            Monteur.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
            ' Contacts are read from the address database, not from the personnel database used
            ' for the abbreviation.
            MT_conDB.OpenDatabase(Monteur.FilePath(bnAXNETDbPath.enuFileName.Adressen_DB), retVal, bools, strUser, strPW)

            MT_conRS.Database = MT_conDB
            MT_strSQL = "SELECT adrKontakte.KontaktID, adrKontakte.AdrNrGes, adrKontakte.KontaktArt, adrKontakte.Kontakt, adrKontakte.KontaktName, adrKontakte.Bemerkung, adrKontakte.TelNrN " _
                & "FROM adrKontakte " _
                & "WHERE adrKontakte.AdrNrGes = '" & Replace(AdrKrzl, "'", "''") & "' AND adrKontakte.KontaktArt = 4;"

            MT_conRS.SQL(MT_strSQL, "KontakteFromDB", retVal)
            MT_conRS.MoveFirst()
            While MT_conRS.EOF() = False
                Dim MT_TK1 As New Kontakt

                If Not MT_conRS.Field("KontaktID") Is System.DBNull.Value Then
                    MT_TK1.KontaktID = Int32.Parse(MT_conRS.Field("KontaktID").ToString())
                End If
                If Not MT_conRS.Field("AdrNrGes") Is System.DBNull.Value Then
                    MT_TK1.AdrNrGes = MT_conRS.Field("AdrNrGes").ToString()
                End If
                ' Every returned contact is marked as Telefon, whatever the stored KontaktArt.
                MT_TK1.KontaktArt = Kontakt.enuKontaktArt.Telefon
                If Not MT_conRS.Field("Kontakt") Is System.DBNull.Value Then
                    MT_TK1.Kontakt = MT_conRS.Field("Kontakt").ToString()
                End If

                If Not MT_conRS.Field("KontaktName") Is System.DBNull.Value Then
                    MT_TK1.Name = MT_conRS.Field("KontaktName").ToString()
                End If
                'Beschreibung:
                If Not MT_conRS.Field("Bemerkung") Is System.DBNull.Value Then
                    MT_TK1.Bemerkung = MT_conRS.Field("Bemerkung").ToString()
                End If
                If Not MT_conRS.Field("TelNrN") Is System.DBNull.Value Then
                    MT_TK1.TelNrN = MT_conRS.Field("TelNrN").ToString()
                End If
                MT_Telefonnummern.Add(MT_TK1)
                MT_conRS.MoveNext(1)
            End While
            Monteur = Nothing
            MT_conDB.CloseDatabase()
        Catch oExc As Exception

        End Try
        ' If reading fails partway, the contacts collected up to that point are returned, so the
        ' result may be incomplete.
        Return MT_Telefonnummern
    End Function

    Private Sub bnnetschliessen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bnnetschliessen.Click
        Me.Close()
    End Sub

End Class
