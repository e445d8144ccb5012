Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' The GUID literals here must stay identical to the constants below.
''' </summary>
<ComClass("649A1584-22EC-4f4b-8128-482A8F241BDB", "E546FD17-BF4C-430c-AEBE-A2554BE04EEB", "E590E8E2-6600-434c-BEFF-7AF463EA1047")> Public Class clsUsers

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "649A1584-22EC-4f4b-8128-482A8F241BDB"
    Public Const InterfaceId As String = "E546FD17-BF4C-430c-AEBE-A2554BE04EEB"
    Public Const EventsId As String = "E590E8E2-6600-434c-BEFF-7AF463EA1047"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters, otherwise, the class will not be 
    ' registered in the COM registry and cannot be created 
    ' via CreateObject.
  
    Private m_ArrUsers() As clsUser
    Private dbcs As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    ''' <summary>
    ''' Backing field of ohneMSGBoxen. It is False on a new instance. A write method sets it to True
    ''' when the ohneTerminUeberschneidung key reads 1. The end of the overlap check sets it back to
    ''' False.
    ''' </summary>
    Private mvar_blnohneMSGBoxen As Boolean             'lokale Kopie
    ''' <summary>
    ''' True skips the overlap check in addNew, Save and Update, and is copied to bNoMessages at the
    ''' start of each write and delete method.
    ''' </summary>
    Public bohneMSGBoxenService As Boolean
    ''' <summary>
    ''' Number of valid entries in m_ArrUsers, which Count returns. Each Find method sets it to the
    ''' row count of its query.
    ''' </summary>
    Private m_Zaehler As Integer 'lokale Instanz
    ''' <summary>
    ''' One login ID with its PersonalNr from the Personal table, filled by addNew with "A".
    ''' </summary>
    Public Structure structAusnahmen
        ''' <summary>
        ''' Filled from Personal.PersonalNr. When the login ID matches, addNew writes this number
        ''' into the new row's PersNr.
        ''' </summary>
        Dim iMonteurNr As Integer
        ''' <summary>
        ''' Compared with the PersNr passed to addNew. A caller therefore passes a login ID in
        ''' PersNr to have it mapped to a personnel number.
        ''' </summary>
        Dim sBenutzerID As String
    End Structure
    ''' <summary>
    ''' Holds the login pairs read by the last "A" call of addNew. It stays readable after that call
    ''' returns.
    ''' </summary>
    Public arrAusnahmen() As structAusnahmen
#Region " Eigenschaften "
    ''' <summary>
    ''' Default property, so the collection can be indexed as users(i), as SaveAnzeige does with
    ''' oPersRow(0). Set replaces the stored reference without changing Count.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As clsUser
        Get
            ' No check against Count; an index past the array throws.
            Item = m_ArrUsers(Index)
        End Get
        Set(ByVal Value As clsUser)
            m_ArrUsers(Index) = Value
        End Set
    End Property
    ''' <summary>
    ''' Callers test Count to see whether a Find hit any row, as SaveAnzeige does with
    ''' oPersRow.Count.
    ''' </summary>
    Public Property Count() As Integer
        Get
            Count = m_Zaehler
        End Get
        Set(ByVal Wert As Integer)
            Dim i As Integer
            Dim objUser As clsUser
            ' The counter is set before the array is rebuilt, so Count and the array length agree
            ' once the setter returns.
            m_Zaehler = Wert
            ' Setting Count replaces every entry with a new, empty clsUser. Count 0 gives an empty
            ' array and no loop pass.
            ReDim m_ArrUsers(Wert - 1)
            ' GetUpperBound(0) is Wert - 1, so the loop creates exactly Wert users; with Wert 3 it
            ' fills indexes 0, 1 and 2.
            For i = 0 To m_ArrUsers.GetUpperBound(0) Step 1
                objUser = New clsUser
                m_ArrUsers(i) = objUser
            Next i
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Copies the current MontStrgPers row into objUser. Every Find method calls it inside its read
    ''' loop, so the recordset must stand on a row, not at EOF. Only fkTerminID, ID, PersNr, PersArt
    ''' and SyncDate are copied; extra joined columns are ignored.
    ''' </summary>
    Private Sub FillUser(ByRef objUser As clsUser, ByRef tRec As ALVEDOR.Basics.bnNETDbConn.clsConnRS)
        With objUser
            ' Each field is copied from the current row; the caller moves to the next row.
            .fkTerminID = tRec.Field("fkTerminID")

            ' ID is the row key that Update, DeleteSelUserGantt, SaveAnzeige and SaveSyncDate
            ' later use to address this one row.
            .ID = tRec.Field("ID")
            .PersNr = tRec.Field("PersNr")
            .PersArt = tRec.Field("PersArt")

            Try
                ' CStr throws on a NULL SyncDate; the empty Catch then leaves the user's SyncDate
                ' at its default.
                If CStr(tRec.Field("SyncDate")) <> "" Then
                    .SyncDate = tRec.Field("SyncDate")
                End If

            Catch ex As Exception

            End Try

        End With
    End Sub
    ''' <summary>
    ''' Checks the appointment for overlaps, may add RAZ time, then appends one MontStrgPers row.
    ''' Returns True only when the insert's Update succeeded. A No in any overlap dialog returns
    ''' False before anything, RAZ included, is written.
    ''' </summary>
    Public Function addNew(ByVal activeUser As clsUser) As Boolean
        Dim db As ALVEDOR.Basics.bnNETDbConn.clsConnDB
        ' The service flag is copied to bNoMessages before any dialog can appear.
        bNoMessages = bohneMSGBoxenService
        ' False is the result on every early exit; only a successful rs.Update below sets it True.
        addNew = False

        '*** Prüfen auf Terminüberschreitungen ***
        If Not bohneMSGBoxenService Then
            ' Once the ini key sets ohneMSGBoxen, it stays True on this instance, because the
            ' reset to False below is only reached inside the check.
            If IniRead("Monteursteuerung", "ohneTerminUeberschneidung", "", AppPath & "bnContrl.ini") = "1" Then
                ohneMSGBoxen = True
            End If
            ' With the ini key at 1 the whole overlap search is skipped, not only its dialogs, so
            ' no appointment is loaded at all.
            If Not ohneMSGBoxen Then
                Dim Termine As New clsTermine
                Dim Termin As New clsTermin
                ' Only TerminID is set on the search object. Termine(0) below is the first
                ' appointment the search returns for that ID.
                Termin.TerminID = activeUser.fkTerminID
                ' AppPath, BenutztEigeneGrdDaten and DemoVersion here are the shared values that
                ' Init assigns, so Init must have run before any write method.
                Termine.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                Termine.Find(Termin)
                If Termine.Count > 0 Then ' Termin gefunden
                    ' Today is midnight, so any appointment ending after the start of today is
                    ' checked; appointments already over are saved without a warning.
                    If Termine(0).TerminBis > Today Then       '?????Change 2005-02-07
                        Dim TermineUeb As New clsTermine
                        TermineUeb.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                        ' The search window is the appointment narrowed by one minute at each end,
                        ' e.g. 08:00–12:00 is passed as 08:01–11:59, so an appointment ending at
                        ' 08:00 or starting at 12:00 lies outside it.
                        TermineUeb.FindUeberschneidungen(Termine(0).TerminVon.AddMinutes(1), Termine(0).TerminBis.AddMinutes(-1), Termin.TerminID)
                        ' 25.04.2007  -1 min  
                        If TermineUeb.Count > 0 Then  ' Termin mit Ueberschneidung gefunden
                            Dim lngX As Integer
                            Dim lngY As Integer
                            ' The outer loop walks the overlapping appointments and the inner loop
                            ' the people assigned to each one.
                            For lngX = 0 To TermineUeb.Count - 1 Step 1 ' lngX = Steuerungsaufträge (Ueberschneidungen) 
                                For lngY = 0 To TermineUeb(lngX).oUsers.Count - 1 Step 1 ' lngY = MonteurAnzeigeNr

                                    ' Overlapping appointments with status "4" or "5" never raise
                                    ' a warning; the jump skips to the next person of the same
                                    ' appointment, who gets the same status test.
                                    If TermineUeb(lngX).Status = "4" Or TermineUeb(lngX).Status = "5" Then
                                        GoTo nextTransaction
                                    End If

                                    ' A hit needs the same PersNr on a different appointment, so
                                    ' the appointment being edited never warns about itself.
                                    If activeUser.PersNr = TermineUeb(lngX).oUsers(lngY).PersNr And activeUser.fkTerminID <> TermineUeb(lngX).TerminID Then
                                        Rechte()
                                        ' Benutzer is read right after Rechte(). At 1 or above a
                                        ' non-private overlap shows its title and times and a
                                        ' private one only the worker; below 1 only the worker is
                                        ' shown.
                                        If Benutzer >= 1 Then
                                            If Not TermineUeb(lngX).Privat Then
                                                ' No returns False before anything is written. Yes
                                                ' moves on, so the user is asked once for each
                                                ' matching overlap.
                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung mit dem Termin: " & TermineUeb(lngX).Kurzbezeichnung & " Von: " & TermineUeb(lngX).TerminVon & " Bis: " & TermineUeb(lngX).TerminBis & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then

                                                    '--> 20900 Wurde nicht gesaved, bedienter sich nicht, wie bei 20933 danach.
                                                    'gibt dann Fehler: 25.04.2007
                                                    addNew = False
                                                    ' Leaving here skips RAZ and the insert; the caller
                                                    ' gets False and no row is written.
                                                    Exit Function
                                                End If
                                            Else

                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    addNew = False
                                                    Exit Function
                                                End If
                                            End If
                                        Else
                                            If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                addNew = False
                                                Exit Function
                                            End If

                                        End If
                                    End If
nextTransaction:
                                Next lngY
                            Next lngX
                        End If
                    End If
                End If
                ohneMSGBoxen = False
            End If
        End If
        ' 2005-06-07
        '19725
        If activeUser.PersArt = 1 Then
            ' RAZ runs before the insert and even if the insert then fails. Each call for a
            ' PersArt 1 person therefore adds time to the appointment again.
            RAZ(activeUser.fkTerminID, activeUser.PersNr)
        End If


        '**************************************

        Dim R0 As Short
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        db = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
      
        ' DBConnect is used only to resolve the file path of the appointment database and is
        ' disposed right after.
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        Try
            ' A failed open is only logged; the code goes on with this connection.
            db.OpenDatabase(strDBPfad, R0)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (AddNew) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try

        ' The recordset works on the connection opened above. R0 is reused for the query status
        ' and is not read afterwards.
        rs.Database = db
        ' ID < 0 gives a recordset with MontStrgPers's columns and, for non-negative IDs, no rows;
        ' AddNew appends to it.
        Dim strSQL As String = "Select * FROM MontStrgPers where MontStrgPers.ID < 0"

        rs.SQL(strSQL, "addNewUser", R0)

        ' AddNew starts a new record on the empty result. ID is left unset here and is read back
        ' after Update.
        rs.AddNew()
        rs.Field("fkTerminID") = activeUser.fkTerminID

        rs.Field("PersNr") = activeUser.PersNr
        rs.Field("PersArt") = activeUser.PersArt
        Try
            rs.Update()
            addNew = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Updatebefehl (AddNew) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            addNew = False
            ' The error is logged and also shown in a dialog, even when bohneMSGBoxenService is
            ' True.
            MsgBox("Fehler beim Speichern des neuen TerminUsers.", MsgBoxStyle.Critical, "Fehler")
        End Try

        ' The generated ID is copied back to the caller's object. It is read even when Update
        ' failed.
        activeUser.ID = rs.Field("ID")
        ' The recordset reference is released before the connection is disposed.
        rs = Nothing
        db.Dispose()
    End Function
    ''' <summary>
    ''' Unlike the other overload, this one never calls RAZ.
    ''' </summary>
    Public Function addNew(ByVal activeUser As clsUser, ByVal sParam As String) As Boolean
        ' The overlap check below repeats the first overload's check, status filter included, so a
        ' change to one check belongs in both.
        bNoMessages = bohneMSGBoxenService
        If Not bohneMSGBoxenService Then
            addNew = False
            If IniRead("Monteursteuerung", "ohneTerminUeberschneidung", "", AppPath & "bnContrl.ini") = "1" Then
                ohneMSGBoxen = True
            End If
            If Not ohneMSGBoxen Then
                Dim Termine As New clsTermine
                Dim Termin As New clsTermin
                Termin.TerminID = activeUser.fkTerminID
                Termine.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                Termine.Find(Termin)
                If Termine.Count > 0 Then ' Termin gefunden
                    If Termine(0).TerminBis > Today Then '//Change 2005-02-07
                        Dim TermineUeb As New clsTermine
                        TermineUeb.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                        TermineUeb.FindUeberschneidungen(Termine(0).TerminVon.AddMinutes(1), Termine(0).TerminBis.AddMinutes(-1), Termin.TerminID)
                        ' 25.04.2007   -1 min 
                        If TermineUeb.Count > 0 Then  ' Termin mit Ueberschneidung gefunden
                            Dim lngX As Integer
                            Dim lngY As Integer
                            For lngX = 0 To TermineUeb.Count - 1 Step 1 ' lngX = Steuerungsaufträge (Ueberschneidungen)
                                For lngY = 0 To TermineUeb(lngX).oUsers.Count - 1 Step 1 ' lngY = MonteurAnzeigeNr

                                    If TermineUeb(lngX).Status = "4" Or TermineUeb(lngX).Status = "5" Then
                                        GoTo nextTransaction
                                    End If

                                    If activeUser.PersNr = TermineUeb(lngX).oUsers(lngY).PersNr And activeUser.fkTerminID <> TermineUeb(lngX).TerminID Then
                                        Rechte()
                                        If Benutzer >= 1 Then
                                            If Not TermineUeb(lngX).Privat Then
                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung mit dem Termin: " & TermineUeb(lngX).Kurzbezeichnung & " Von: " & TermineUeb(lngX).TerminVon & " Bis: " & TermineUeb(lngX).TerminBis & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    addNew = False
                                                    '---> 20896 Exit function genügt
                                                    Exit Function
                                                End If
                                            Else
                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    addNew = False
                                                    '---> 20896 Exit function genügt
                                                    Exit Function
                                                End If
                                            End If
                                        Else
                                            If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                addNew = False
                                                '---> 20896 Exit function genügt
                                                Exit Function
                                            End If
                                        End If
                                    End If
nextTransaction:
                                Next lngY
                            Next lngX
                        End If
                    End If
                End If
                ohneMSGBoxen = False
            End If
        End If
        Dim R0 As Short
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect


        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        Try
            db.OpenDatabase(strDBPfad, R0)

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (AddNew) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try

        rs.Database = db
        Dim strSQL As String = "Select * FROM MontStrgPers where MontStrgPers.ID < 0"

        rs.SQL(strSQL, "addNewUser", R0)
        ' Declared outside the "A" block so the write below can tell whether the lookup already
        ' filled PersNr and PersArt.
        Dim lb As Boolean
        ' The new record is opened before the "A" lookup, so the lookup fills fields on this
        ' pending record. An early jump to adNewUDR leaves it without Update.
        rs.AddNew()
        rs.Field("fkTerminID") = activeUser.fkTerminID
        ' "A" looks up activeUser.PersNr among the login IDs in the Personal table. On a match the
        ' row gets that person's PersonalNr and PersArt 1 instead of the given values.
        If sParam = "A" Then
            'Automatische Berechnung, ob der MA zugelassen ist

            Dim db4 As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
            Dim rs3 As New ALVEDOR.Basics.bnNETDbConn.clsConnRS

            ' A second DBConnect resolves the Wrkimport database, from which the query below reads
            ' the Personal table.
            Dim db3 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
            Dim iWrkImportResult As Short
            db3.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            ' Failure of this open is detected in two ways: an exception, or a non-zero
            ' iWrkImportResult checked right after.
            Try
                db4.OpenDatabase(db3.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.Wrkimport), iWrkImportResult, True, "")
                db3.Dispose()
                db3 = Nothing
            Catch ex As Exception
                'Keine Datenbank gefunden (clsUsers, AddNew)
                ErrorLog(ex, "Fehler beim öffnen der Datenbank (addnew) [clsUsers]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                db3.Dispose()
                db3 = Nothing
                ' Every failure in the lookup jumps to the end. No row is written, and the result
                ' stays False.
                GoTo adNewUDR
            End Try
            ' A non-zero status counts as failure. The message box appears even in service mode,
            ' and the function ends with False and no row.
            If iWrkImportResult <> 0 Then
                MsgBox("Datenbank öffnen - - Fehler")
                ' Keine Datenbank gefunden (clsUsers, AddNew)
                GoTo adNewUDR
            End If
            rs3 = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rs3.Database = db4
            Try
                ' Only rows with a login ID are read, so every entry stored in arrAusnahmen has a
                ' non-NULL BenutzerID.
                rs3.SQL("SELECT Personal.BenutzerID,Personal.PersonalNr " & "FROM Personal " & "where Personal.BenutzerID is not NULL", _
                "Getper", iWrkImportResult)
            Catch ex As Exception
                ErrorLog(ex, "Fehler beim erstellen des Pernalscts (addnew) [clsusers]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                GoTo adNewUDR
            End Try
            If iWrkImportResult <> 0 Then
                MsgBox("Daten abfragen - - Fehler")
                ' Oops...
                GoTo adNewUDR
            End If


            If rs3.RecordCount > 0 Then
                ' The array is sized from RecordCount, and the loop fills one entry for each row
                ' read.
                ReDim arrAusnahmen(rs3.RecordCount - 1)
                Dim iZaehler As Integer
                iZaehler = 0
                Do While Not rs3.EOF ' alle Monteure abprüfen

                    With arrAusnahmen(iZaehler)
                        .sBenutzerID = rs3.Field("BenutzerID")
                        .iMonteurNr = rs3.Field("PersonalNr")

                    End With

                    ' MoveNext(1) advances one row and iZaehler moves in step, so the n-th row
                    ' read lands at index n.
                    rs3.MoveNext(1)
                    iZaehler = iZaehler + 1
                Loop
            Else
                ' arrAusnahmen is a public field and is replaced on every "A" call; it is Nothing
                ' when Personal has no login entries.
                arrAusnahmen = Nothing
            End If
            ' The loop stops at the first entry whose login ID equals activeUser.PersNr. If
            ' Personal holds the same login twice, the first one read wins.
            If Not arrAusnahmen Is Nothing Then
                Dim X As Integer
                X = 0
                For X = 0 To arrAusnahmen.GetUpperBound(0)
                    If arrAusnahmen(X).sBenutzerID = activeUser.PersNr Then

                        ' The mapped PersonalNr and PersArt 1 go onto the pending record. Setting
                        ' lb keeps the caller's values from overwriting them below.
                        rs.Field("PersNr") = arrAusnahmen(X).iMonteurNr
                        rs.Field("PersArt") = 1
                        lb = True
                        Exit For
                    End If

                Next
            End If
            ' The Wrkimport connection is disposed here. arrAusnahmen stays filled after the call.
            rs3 = Nothing
            db4.Dispose()
            rs3 = Nothing

        End If
        ' lb is True only when the lookup above mapped the login to a PersonalNr.
        If lb = False Then
            rs.Field("PersNr") = activeUser.PersNr
            rs.Field("PersArt") = activeUser.PersArt
        End If
        lb = False
        Try
            rs.Update()
            addNew = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Updatebefehl (AddNew) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            addNew = False
            MsgBox("Fehler beim Speichern des neuen TerminUsers.", MsgBoxStyle.Critical, "Fehler")
        End Try

        activeUser.ID = rs.Field("ID")
        rs = Nothing
        db.Dispose()
' Reached directly only by the jumps from a failed lookup. Those jumps skip the Update, the ID
' read-back and db.Dispose, and the result stays False.
adNewUDR:
    End Function
    ''' <summary>
    ''' Replaces this person's assignment row. After the overlap check and RAZ it deletes the
    ''' matching row through DeleteSelUser and inserts a fresh one. The row therefore gets a new ID,
    ''' which is copied back to activeUser.
    ''' </summary>
    Public Function Save(ByRef activeUser As clsUser) As Boolean
        bNoMessages = bohneMSGBoxenService
        If Not bohneMSGBoxenService Then

            Save = False
            If IniRead("Monteursteuerung", "ohneTerminUeberschneidung", "", AppPath & "bnContrl.ini") = "1" Then
                ohneMSGBoxen = True
            End If
            If Not ohneMSGBoxen Then
                Dim Termine As New clsTermine
                Dim Termin As New clsTermin
                Termin.TerminID = activeUser.fkTerminID
                Termine.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                Termine.Find(Termin)
                If Termine.Count > 0 Then ' Termin gefunden
                    If Termine(0).TerminBis > Today Then '//Change 2005-02-07
                        Dim TermineUeb As New clsTermine
                        TermineUeb.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                        TermineUeb.FindUeberschneidungen(Termine(0).TerminVon.AddMinutes(1), Termine(0).TerminBis.AddMinutes(-1), Termin.TerminID)
                        ' 25.04.2007  -1 Minute
                        If TermineUeb.Count > 0 Then  ' Termin mit Ueberschneidung gefunden
                            Dim lngX As Integer
                            Dim lngY As Integer
                            For lngX = 0 To TermineUeb.Count - 1 Step 1 ' lngX = Steuerungsaufträge (Ueberschneidungen)
                                For lngY = 0 To TermineUeb(lngX).oUsers.Count - 1 Step 1 ' lngY = MonteurAnzeigeNr
                                    ' Unlike addNew, Save applies no status filter here, so
                                    ' overlaps of any status warn.
                                    If activeUser.PersNr = TermineUeb(lngX).oUsers(lngY).PersNr And activeUser.fkTerminID <> TermineUeb(lngX).TerminID Then
                                        Rechte()
                                        If Benutzer >= 1 Then
                                            If Not TermineUeb(lngX).Privat Then
                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung mit dem Termin: " & TermineUeb(lngX).Kurzbezeichnung & " Von: " & TermineUeb(lngX).TerminVon & " Bis: " & TermineUeb(lngX).TerminBis & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    Save = False
                                                    '---> 20896 Exit function genügt
                                                    Exit Function
                                                End If
                                            Else
                                                If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                    Save = False
                                                    '---> 20896 Exit function genügt
                                                    Exit Function
                                                End If
                                            End If
                                        Else
                                            If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                Save = False
                                                '---> 20896 Exit function genügt
                                                Exit Function
                                            End If
                                        End If
                                    End If
                                Next lngY
                            Next lngX
                        End If
                    End If
                End If
                ohneMSGBoxen = False
            End If
        End If

        ' 2005-06-07
        '19725

        If activeUser.PersArt = 1 Then
            ' As in addNew, RAZ runs before the write; here it also runs before the old row is
            ' deleted.
            RAZ(activeUser.fkTerminID, activeUser.PersNr)
        End If

        'Ende

        Dim R0 As Short
        ' The delete below matches on the PersNr now held in activeUser, so a row stored under
        ' another PersNr is not touched. Its result is not checked, and the insert follows either
        ' way.
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        ' Only activeUser's own row of this appointment is replaced; the other assigned people stay.
        DeleteSelUser(activeUser)
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        Try
            db.OpenDatabase(strDBPfad, R0)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Save) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try

        rs.Database = db
        ' ID = -1 gives the column template for the insert, the same way ID < 0 does in addNew, as
        ' long as no row has ID -1.
        Dim strSQL As String = "Select * FROM MontStrgPers WHERE ID = -1"

        rs.SQL(strSQL, "addNewUser", R0)

        rs.AddNew()
        rs.Field("fkTerminID") = activeUser.fkTerminID
   
        rs.Field("PersNr") = activeUser.PersNr
        rs.Field("PersArt") = activeUser.PersArt
        Try
            rs.Update()
            Save = True
        Catch ex As Exception
            ' Unlike addNew, a failed Update in Save is only logged; no dialog is shown.
            ErrorLog(ex, "Fehler beim Updatebefehl (Save) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            Save = False
        End Try

        ' The new row's ID replaces activeUser.ID, so anything still holding the old ID no longer
        ' finds the row.
        activeUser.ID = rs.Field("ID")
        rs = Nothing
        db.Dispose()
    End Function
    ''' <summary>
    ''' Only objUser.fkTerminID is read. The result is True once the statement has run, whether or
    ''' not any row matched.
    ''' </summary>
    Public Function Delete(ByRef objUser As clsUser) As Boolean
        bNoMessages = bohneMSGBoxenService
        Delete = False
        Dim R0 As Short
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        Dim strSQL As String

        ' All assignments of the appointment are removed, whoever they are.
        strSQL = "DELETE FROM MontStrgPers WHERE fkTerminID = " & objUser.fkTerminID & ""
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        ' Open errors are not caught here and reach the caller.
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            db.ExecuteSQL(strSQL)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim löschen eines Users (Delete) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            Exit Function
        End Try
        rs = Nothing
        Delete = True
    End Function
    ''' <summary>
    ''' Removes the assignment rows of one person on one appointment. Save calls it before inserting
    ''' the replacement row.
    ''' </summary>
    Public Function DeleteSelUser(ByRef objUser As clsUser) As Boolean
        bNoMessages = bohneMSGBoxenService
        DeleteSelUser = False
        Dim R0 As Short
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        ' Single quotes are doubled so a PersNr with an apostrophe stays inside the SQL string.
        Dim strSQL As String = "DELETE FROM MontStrgPers WHERE PersNr = '" & Replace(objUser.PersNr, "'", "''") & "' and fkTerminID = " & objUser.fkTerminID & ""
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        ' Open errors reach the caller. For Save this means Save throws before its insert.
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            db.ExecuteSQL(strSQL)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim löschen eines Users (delseluser) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            Exit Function
        End Try
        rs = Nothing
        DeleteSelUser = True
    End Function

    ''' <summary>
    ''' Uses only objUser.ID. An ID that matches no row deletes nothing, and the result is still
    ''' True.
    ''' </summary>
    Public Function DeleteSelUserGantt(ByRef objUser As clsUser) As Boolean
        bNoMessages = bohneMSGBoxenService
        DeleteSelUserGantt = False
        Dim R0 As Short
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        ' Removes exactly one assignment, chosen by its row ID.
        Dim strSQL As String = "DELETE FROM MontStrgPers WHERE ID = " & objUser.ID & ""
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            db.ExecuteSQL(strSQL)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim löschen eines Users (delSelUserGantt) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            Exit Function
        End Try
        rs = Nothing
        DeleteSelUserGantt = True
    End Function
    ''' <summary>
    ''' The AppPath parameter hides the module value, hence the explicit modDefaultDim.AppPath. All
    ''' values set here are module-level and shared by every instance.
    ''' </summary>
    Public Function Init(ByVal AppPath As String, ByVal sLoginInfo As String, ByVal bBenutztEigeneGrdDaten As Boolean, ByVal bDemoVersion As Boolean) As Boolean

        BenutzerID = sLoginInfo
        ' True means one base-data database for all logins.
        BenutztEigeneGrdDaten = bBenutztEigeneGrdDaten       '*** ... = True -> Nutzung derselben Grunddaten-DB für alle LoginInfos !!! 
        DemoVersion = bDemoVersion
        modDefaultDim.AppPath = AppPath

        ' The arguments are stored without any check, no database is opened, and the result is
        ' always True.
        Init = True
    End Function

    ''' <summary>
    ''' Loads every assignment of objUser.fkTerminID into this collection. Only that field of
    ''' objUser is read, and objUser itself is not changed.
    ''' </summary>
    Public Function Find(ByRef objUser As clsUser) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers WHERE MontStrgPers.fkTerminID = " & objUser.fkTerminID & ";"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        ' Open and query errors are not caught in this overload and reach the caller.
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        rs.SQL(strSQL, "findTermine", R0)

        Dim i As Integer
        Dim tmpUser As clsUser

        ' With no rows only the count is reset; m_ArrUsers keeps its earlier entries, and Item can
        ' still return them.
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            i = 0
            ' Loading pattern shared by every Find method: one new clsUser per row, filled by
            ' FillUser, then MoveNext. For example, 3 rows give indexes 0, 1 and 2 and a Count of
            ' 3.
            Do While Not rs.EOF
                tmpUser = New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        rs = Nothing
        db.Dispose()

        ' True is returned even when no row matched; callers test Count instead.
        Find = True
    End Function
    ''' <summary>
    ''' Loads the assignment rows of one person whose appointments touch the day range from
    ''' Firstdate to Lastdate. The joined TerminVon and TerminBis are selected, but FillUser does
    ''' not copy them.
    ''' </summary>
    Public Function FindPersNr(ByRef PersNr As String, ByVal Firstdate As Date, ByVal Lastdate As Date) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        Dim R0 As Short
        ' The slashes are joined in by hand, so the culture's date separator never enters the Jet
        ' literal; day 7 of month 11 gives #11/07/yyyy#. Time of day is dropped; the last
        ' day counts up to 23:59:59.
        Dim f1 As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        ' f1 is midnight of Firstdate. For 1 to 5 March, an appointment from 28 Feb to 2 Mar
        ' matches the third OR term and one from 4 to 9 Mar the fourth. With equal dates, exactly
        ' that one day is searched.
        Dim f2 As String = "#" & Format(Lastdate, "MM") & "/" & Format(Lastdate, "dd") & "/" & Format(Lastdate, "yyyy") & " 23:59:59#"
        ' The four OR terms select appointments that lie inside the range, span all of it, span
        ' its start, or span its end.
        Dim strSQL As String = "SELECT MontStrgPers.*, MontstrgTermine.TerminVon, MontstrgTermine.TerminBis FROM MontStrgTermine INNER JOIN MontStrgPers ON MontstrgTermine.TerminID = MontStrgPers.fkTerminID" & " WHERE MontStrgPers.PersNr = '" & Replace(PersNr, "'", "''") & "'and ((TerminVon >= " & f1 & " and TerminBis <= " & f2 & ") or (TerminVon <= " & f1 & " and TerminBis >= " & f2 & ") or (Terminvon <= " & f1 & " and TerminBis >= " & f1 & ") or (Terminvon <= " & f2 & _
                               " and TerminBis >= " & f2 & "));"
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        rs.SQL(strSQL, "findTermine", R0)

        Dim i As Integer
        Dim tmpUser As clsUser

        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            i = 0
            Do While Not rs.EOF
                tmpUser = New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        rs = Nothing
        db.Dispose()

        FindPersNr = True
    End Function

    ''' <summary>
    ''' SaveAnzeige uses this to turn a row key into the row's fkTerminID.
    ''' </summary>
    Public Function FindPersID(ByRef PersID As Integer) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        ' The filter is the MontStrgPers row ID, not a personnel number.
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers WHERE MontStrgPers.ID = " & PersID & ";"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        rs.SQL(strSQL, "findTermine", R0)

        Dim i As Integer
        Dim tmpUser As clsUser

        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            i = 0
            Do While Not rs.EOF
                tmpUser = New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        rs = Nothing
        db.Dispose()

        FindPersID = True
    End Function
    ''' <summary>
    ''' Loads every row of MontStrgPers with no filter, so the array grows with the table.
    ''' </summary>
    Public Function Find() As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        rs.SQL(strSQL, "findTermine", R0)

        Dim i As Integer
        Dim tmpUser As clsUser

        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            i = 0
            Do While Not rs.EOF
                tmpUser = New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        rs = Nothing
        db.Dispose()

        Find = True
    End Function

    ''' <summary>
    ''' Same filter as Find(objUser). A failed query here returns False after disposing the
    ''' connection, and the collection keeps its previous entries and Count.
    ''' </summary>
    Public Function Find(ByRef fkTerminID As Integer) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        R0 = 0
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers WHERE MontStrgPers.fkTerminID = " _
        & fkTerminID & ";"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            rs.SQL(strSQL, "findUserNeu", R0)
        Catch ex As Exception
            db.Dispose()
            Return False
        End Try
        
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            Dim i As Integer
            i = 0
            Do While Not rs.EOF
                Dim tmpUser As New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        R0 = 0
        rs = Nothing
        strSQL = Nothing
        db.Dispose()
        Find = True

    End Function

    ''' <summary>
    ''' Returns False only when the query throws. Open errors are not caught and reach the caller.
    ''' </summary>
    Public Function FindinclName(ByRef fkTerminID As Integer) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        R0 = 0
        ' Same query as Find(fkTerminID); no name column is loaded here.
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers WHERE MontStrgPers.fkTerminID = " _
        & fkTerminID & ";"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            rs.SQL(strSQL, "findUserNeu", R0)
        Catch ex As Exception
            db.Dispose()
            Return False
        End Try

        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            Dim i As Integer
            i = 0
            Do While Not rs.EOF
                Dim tmpUser As New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        R0 = 0
        rs = Nothing
        strSQL = Nothing
        db.Dispose()
        FindinclName = True

    End Function

    ''' <summary>
    ''' Restricts the load to PersArt 1 rows, the kind for which addNew, Save, Update and
    ''' SaveAnzeige call RAZ.
    ''' </summary>
    Public Function FindMonteure(ByRef fkTerminID As Integer) As Boolean
        Dim rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

        Dim R0 As Short
        R0 = 0
        Dim strSQL As String = "SELECT MontStrgPers.* FROM MontStrgPers WHERE MontStrgPers.fkTerminID = " _
        & fkTerminID & " and MontStrgPers.PersArt = 1;"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect
        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        db.OpenDatabase(strDBPfad, R0)

        rs.Database = db
        Try
            rs.SQL(strSQL, "findUserNeu", R0)
        Catch ex As Exception
            db.Dispose()
            Return False
        End Try

        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrUsers(rs.RecordCount - 1)
            Dim i As Integer
            i = 0
            Do While Not rs.EOF
                Dim tmpUser As New clsUser
                Call FillUser(tmpUser, rs)
                m_ArrUsers(i) = tmpUser
                i = i + 1
                rs.MoveNext(1)
            Loop
        End If
        R0 = 0
        rs = Nothing
        strSQL = Nothing
        db.Dispose()
        FindMonteure = True
    End Function

    ''' <summary>
    ''' Rewrites PersNr and PersArt on the existing row whose ID is TerminItemKey. Before that it
    ''' runs an overlap check against that row's appointment and, for Art 1, a RAZ call. Unlike the
    ''' other write methods it does not copy the service flag to bNoMessages.
    ''' </summary>
    Public Function SaveAnzeige(ByVal TerminItemKey As String, ByVal PersNr As String, ByVal Art As String) As Boolean
        SaveAnzeige = False

        '*** Prüfen auf Terminüberschreitungen ***

        If IniRead("Monteursteuerung", "ohneTerminUeberschneidung", "", AppPath & "bnContrl.ini") = "1" Then
            ohneMSGBoxen = True
        End If
        ' sKey is used both for FindPersID and in the SQL below, so both address the same row.
        Dim sKey As String = TerminItemKey
        ' A non-numeric key is replaced by -1 so the SQL stays a numeric comparison.
        If Not IsNumeric(sKey) Then sKey = "-1"
        ' The key is the MontStrgPers row ID; the appointment is that row's fkTerminID.
        Dim oPersRow As New clsUsers
        ' A separate collection is used so this instance's own list is not replaced by the lookup.
        oPersRow.FindPersID(CInt(sKey))
        ' If() evaluates lazily, so oPersRow(0) is read only when a row was found. Otherwise -1
        ' goes to the appointment search and to RAZ.
        Dim nTerminID As Integer = If(oPersRow.Count > 0, oPersRow(0).fkTerminID, -1)
        If Not ohneMSGBoxen Then
            Dim Termine As New clsTermine
            Dim Termin As New clsTermin
            Termin.TerminID = nTerminID
            Termine.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
            Termine.Find(Termin)
            If Termine.Count > 0 Then ' Termin gefunden
                If Termine(0).TerminBis > Today Then       '?????Change 2005-02-07
                    Dim TermineUeb As New clsTermine
                    TermineUeb.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                    TermineUeb.FindUeberschneidungen(Termine(0).TerminVon.AddMinutes(1), Termine(0).TerminBis.AddMinutes(-1), Termin.TerminID)
                    ' 25.04.2007

                    If TermineUeb.Count > 0 Then  ' Termin mit Ueberschneidung gefunden
                        Dim lngX As Integer
                        Dim lngY As Integer
                        For lngX = 0 To TermineUeb.Count - 1 Step 1 ' lngX = Steuerungsaufträge (Ueberschneidungen)
                            For lngY = 0 To TermineUeb(lngX).oUsers.Count - 1 Step 1 ' lngY = MonteurAnzeigeNr
                                ' SaveAnzeige ignores bohneMSGBoxenService and checks only PersNr
                                ' and Privat.
                                If PersNr = TermineUeb(lngX).oUsers(lngY).PersNr Then
                                    If Not TermineUeb(lngX).Privat Then
                                        If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung mit dem Termin: " & TermineUeb(lngX).Kurzbezeichnung & " Von: " & TermineUeb(lngX).TerminVon & " Bis: " & TermineUeb(lngX).TerminBis & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                            SaveAnzeige = False

                                            Exit Function
                                        End If
                                    Else
                                        If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                            SaveAnzeige = False

                                            Exit Function
                                        End If
                                    End If
                                End If
                            Next lngY
                        Next lngX
                    End If
                End If
            End If
            ohneMSGBoxen = False
        End If
        '**************************************

        If Art = 1 Then    'Monteur 2005-06-07 19725
            ' Reached when Art compares equal to 1. Art is a String, so "1" matches, and a
            ' non-numeric Art makes that comparison throw.
            RAZ(nTerminID, PersNr)
        End If


        Dim R0 As Short
        Dim clsUss As New clsUsers
        Dim clsU As New clsUser
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        ' sKey passed IsNumeric above, so it is inserted into the SQL unquoted.
        Dim strSQL As String = "Select * FROM MontStrgPers WHERE ID = " & sKey & ";"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        Try
            db.OpenDatabase(strDBPfad, R0)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Speichern der Anzeige (SaveAnzeige) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try
        rs.Database = db

        rs.SQL(strSQL, "save", R0)

        Dim strStatus As String = "6"
        If strStatus = "6" Then  ' Termin ist geöffnet
            ' Edit works on the row the query returned, the one whose ID is sKey. PersArt receives
            ' the Art string as given.
            rs.Edit()

            rs.Field("PersNr") = PersNr
            rs.Field("PersArt") = Art


            ' Update errors are not caught here and reach the caller.
            rs.Update()
            SaveAnzeige = True
        Else
            SaveAnzeige = False

            rs = Nothing
            db.Dispose()
            Exit Function
        End If
        rs = Nothing
        db.Dispose()
    End Function
    ''' <summary>
    ''' Rewrites PersNr and PersArt on the existing row with objUser.ID, after the overlap check
    ''' and, for PersArt 1, a RAZ call. Unlike Save, it keeps the row and its ID.
    ''' </summary>
    Public Function Update(ByRef objUser As clsUser) As Boolean
        bNoMessages = bohneMSGBoxenService
        If Not bohneMSGBoxenService Then
            Update = False
            If IniRead("Monteursteuerung", "ohneTerminUeberschneidung", "", AppPath & "bnContrl.ini") = "1" Then
                ohneMSGBoxen = True
            End If
            If Not ohneMSGBoxen Then
                Dim Termine As New clsTermine
                Dim Termin As New clsTermin
                Termin.TerminID = objUser.fkTerminID
                Termine.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                Termine.Find(Termin)
                If Termine.Count > 0 Then ' Termin gefunden
                    If Termine(0).TerminBis > Today Then '//Change 2005-02-07
                        Dim TermineUeb As New clsTermine
                        TermineUeb.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten, DemoVersion)
                        TermineUeb.FindUeberschneidungen(Termine(0).TerminVon.AddMinutes(1), Termine(0).TerminBis.AddMinutes(-1), Termin.TerminID)
                        ' 25.04.2007 
                        If TermineUeb.Count > 0 Then  ' Termin mit Ueberschneidung gefunden
                            Dim lngX As Integer
                            Dim lngY As Integer
                            For lngX = 0 To TermineUeb.Count - 1 Step 1 ' lngX = Steuerungsaufträge (Ueberschneidungen)
                                For lngY = 0 To TermineUeb(lngX).oUsers.Count - 1 Step 1 ' lngY = MonteurAnzeigeNr
                                    ' Update checks only the PersNr, with no status filter and no
                                    ' same-appointment filter, and no rights check decides what is
                                    ' shown.
                                    If objUser.PersNr = TermineUeb(lngX).oUsers(lngY).PersNr Then

                                        If Not TermineUeb(lngX).Privat Then
                                            If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung mit dem Termin: " & TermineUeb(lngX).Kurzbezeichnung & " Von: " & TermineUeb(lngX).TerminVon & " Bis: " & TermineUeb(lngX).TerminBis & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then

                                                Update = False

                                                Exit Function
                                            End If
                                        Else
                                            If MsgBox("Beim Monteur " & TermineUeb(lngX).oUsers(lngY).PersName & " mit der Personalnummer " & TermineUeb(lngX).oUsers(lngY).PersNr & " kommt es in diesem Zeitraum zu einer Terminüberschneidung" & vbNewLine & "Wollen Sie den Termin für diesen Teilnehmer trotzdem speichern?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                                Update = False

                                                Exit Function
                                            End If
                                        End If
                                    End If
                                Next lngY
                            Next lngX
                        End If
                    End If
                End If
                ohneMSGBoxen = False
            End If
        End If


        ' 2005-06-07
        '19725

        If objUser.PersArt = 1 Then
            ' The PersArt now in objUser decides whether RAZ runs, not the value stored in the
            ' row.
            RAZ(objUser.fkTerminID, objUser.PersNr)
        End If

        'Ende

        Dim R0 As Short
        Dim clsUss As New clsUsers
        Dim clsU As New clsUser
        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        ' LIKE without wildcards matches only the row whose ID text equals objUser.ID.
        Dim strSQL As String = "Select * FROM MontStrgPers WHERE [ID] like '" & objUser.ID & "';"

        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing
        Try
            db.OpenDatabase(strDBPfad, R0)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Update) [clsUser]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try
        rs.Database = db

        rs.SQL(strSQL, "save", R0)

        Dim strStatus As String = "6"
        If strStatus = "6" Then  ' Termin ist geöffnet
            rs.Edit()

            ' Only these two columns change; fkTerminID and SyncDate keep their stored values.
            rs.Field("PersNr") = objUser.PersNr
            rs.Field("PersArt") = objUser.PersArt


            rs.Update()
            Update = True
        Else
            Update = False

            rs = Nothing
            db.Dispose()
            Exit Function
        End If
        rs = Nothing
        db.Dispose()
    End Function
    ''' <summary>
    ''' The methods above open and dispose their own connections; this closes only dbcs.
    ''' </summary>
    Public Sub Dispose()
        If Not dbcs Is Nothing Then
            ' CloseDatabase runs before the reference is dropped. The Nothing test makes a second
            ' Dispose call do nothing.
            dbcs.CloseDatabase()
            dbcs = Nothing
        End If
    End Sub
    ''' <summary>
    ''' When True, the overlap dialogs are skipped and RAZ runs silently.
    ''' </summary>
    Property ohneMSGBoxen() As Boolean
        Get
            ohneMSGBoxen = mvar_blnohneMSGBoxen
        End Get
        Set(ByVal Value As Boolean)
            mvar_blnohneMSGBoxen = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads the appointment row, asks clsSollRAZermitteln for PersNR's time between TerminVon and
    ''' TerminBis, and adds that time to the row's RAZ column. Open and query errors are not caught
    ''' and reach the calling write method.
    ''' </summary>
    Private Function RAZ(ByVal TerminID As Integer, ByVal PersNR As String) As Boolean

        Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
        Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim strSQL As String = "select * from MontStrgTermine where TerminID = " & TerminID & " ORDER BY TerminID;"
        db = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
        Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect


        db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
        db2.Dispose()
        db2 = Nothing

        Dim X As Short
        db.OpenDatabase(strDBPfad, X)


        rs.Database = db

        ' The row is selected by TerminID from MontStrgTermine, not from MontStrgPers.
        rs.SQL(strSQL, "findTermine", X)

        ' A negative RAZ value turns the recalculation off for this appointment.
        If rs.RecordCount > 0 And CInt(rs.Field("RAZ")) >= 0 Then

            Dim iLoop As Integer = 0
            Dim StdSoll As New ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv.clsSollRAZermitteln
            Dim sErrorCode As String = ""
            Dim sngRAZ As Single
            ' The calculator gets the same path, login and base-data values as the database
            ' lookups.
            StdSoll.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)


            Dim sNoMSG As String = ""
            If ohneMSGBoxen Then
                sNoMSG = "SILENT"
            End If

            ' SILENT is passed only while ohneMSGBoxen is True, so the ini setting also quiets
            ' this calculation.
            StdSoll.ermittleRAZ(rs.Field("TerminVon"), rs.Field("TerminBis"), PersNR, sngRAZ, sErrorCode, sNoMSG)

            ' A negative value is an error code (no such technician or no working time), not hours.
            If sngRAZ < 0 Then sngRAZ = 0
            ' Worked example: a stored RAZ of 2.5 and a computed 1.5 give 4. A computed -1 is
            ' clamped to 0 and leaves 2.5.
            rs.Edit()
            ' The computed time is added to the stored value, so each call adds it again.
            rs.Field("RAZ") = (CSng(rs.Field("RAZ")) + sngRAZ)
            rs.Update()


        End If
        rs = Nothing
        db.Dispose()

    End Function

    ''' <summary>
    ''' Reads one value from an ini-style file. It scans for the section header, then for a line
    ''' starting with the key, and returns the trimmed text after the first "=".
    ''' </summary>
    Private Function IniRead(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String, ByVal sFileName As String) As String
        ' A missing file, section or key returns sDefault.
        If Not File.Exists(sFileName) Then
            Return sDefault
        End If

        Dim sLine As String
        Dim bSection, bKey As Boolean

        With New StreamReader(sFileName)


            'Bereich finden
            bSection = False
            bKey = False
            ' The first ReadLine sits before the While, so an empty file ends the scan at once and
            ' sDefault is returned.
            sLine = .ReadLine
            While Not sLine Is Nothing
                ' The section header is matched trimmed and case-insensitively.
                If sLine.Trim.ToUpper = "[" & sSection.ToUpper & "]" Then
                    bSection = True
                    Exit While
                End If
                sLine = .ReadLine
            End While

            If Not bSection Then
                .Close()
                Return sDefault
            End If

            'Schlüssel finden
            sLine = .ReadLine
            While Not sLine Is Nothing
                ' Only an untrimmed "[" at line start ends the section.
                If sLine.StartsWith("[") Then
                    Exit While
                End If
                ' The key is matched as a prefix, so a longer key beginning with the same text
                ' also matches.
                If sLine.Trim.ToUpper.StartsWith(sKey.ToUpper) Then
                    bKey = True
                    Exit While
                End If
                sLine = .ReadLine
            End While

            ' The reader is closed on every path before the value is returned.
            .Close()

            ' After a hit, sLine still holds the matched line. "ohneTerminUeberschneidung = 1"
            ' yields "1". A matched line with no "=" gives IndexOf -1, so the whole trimmed line
            ' is returned.
            If Not bKey Then
                Return sDefault
            End If

            'Wert auslesen
            Return sLine.Substring(sLine.IndexOf("=") + 1, sLine.Length - sLine.IndexOf("=") - 1).Trim
        End With
    End Function
    ''' <summary>
    ''' Writes Datum into the SyncDate column of the row with ID IDAusPers; FillUser reads that
    ''' column back on later loads. Returns True only after Update has run.
    ''' </summary>
    Public Function SaveSyncDate(ByVal IDAusPers As Integer, ByRef Datum As System.DateTime) As Boolean
        Try
            ' The result starts False, and every early exit and the outer Catch leave it there.
            SaveSyncDate = False

            Dim R0 As Short
            Dim clsUss As New clsUsers
            Dim clsU As New clsUser
            Dim rs As New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            Dim strSQL As String = "Select * FROM MontStrgPers WHERE [ID] = " & IDAusPers & ";"

            Dim db As New ALVEDOR.Basics.bnNETDbConn.clsConnDB
            Dim db2 As New ALVEDOR.Basics.bnNETDBConnect.DBConnect

            db2.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            Dim strDBPfad As String = db2.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.TerminDB)
            db2.Dispose()
            db2 = Nothing
            Try
                ' On an open failure the function returns False without a log entry.
                db.OpenDatabase(strDBPfad, R0)
            Catch ex As Exception
                ' This cleanup runs in its own Try, so a second failure does not reach the outer
                ' handler.
                Try
                    db.CloseDatabase()
                    rs = Nothing
                    db.Dispose()

                Catch
                End Try

                SaveSyncDate = False

                SaveSyncDate = False
                Exit Function
            End Try
            rs.Database = db

            rs.SQL(strSQL, "save", R0)

            Dim strStatus As String = "6"
            If strStatus = "6" Then  ' Termin ist geöffnet
                rs.Edit()

                ' If the field assignment throws, the connection is disposed and the result stays
                ' False, with no file entry.
                Try
                    rs.Field("SyncDate") = Datum
                Catch
                    db.Dispose()
                    Exit Function
                End Try
                ' Update failures reach the outer Catch and are written to the error file.
                rs.Update()
                SaveSyncDate = True
            Else
                SaveSyncDate = False

                rs = Nothing
                db.Dispose()
                Exit Function
            End If
            Try
                db.CloseDatabase()
                db = Nothing
            Catch ex As Exception

            End Try
            Try
                rs = Nothing
                db.Dispose()
            Catch ex As Exception

            End Try


        Catch ex As Exception
            ' Other errors are appended to this text file with the row ID and the date; nothing is
            ' rethrown.
            Dim swstreamr As New StreamWriter("c:\FehlerSaveSyncDate.txt", True)
            Dim footer As String = Now & _
            "  ID Pers: " & IDAusPers & " Datum: " & Datum.ToString & " " & ex.Message

            ' Two CrLf pairs plus the line break WriteLine adds leave two blank lines between
            ' entries.
            footer &= vbCrLf & vbCrLf
            ' Write a line of text to the file
            swstreamr.WriteLine(footer)

            ' Close the stream
            swstreamr.Close()
        End Try
    End Function

End Class
