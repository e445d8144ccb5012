Imports ALVEDOR.Basics
Imports ALVEDOR.Monteursteuerung.renmeLor.clsAdressen
Partial Public Class clsTermine
    Implements IDisposable

    ''' <summary>
    ''' Counts rather than loads. It runs the overlap query of the three-argument
    ''' FindunerledigteTermine and passes only the recordset's RecordCount back through count.
    ''' m_ArrTermine and m_Zaehler are left as they are. Because MontStrgTermine is joined to
    ''' MontStrgPers, a booking assigned to two staff members counts twice when no user filter
    ''' applies. True is set only after the booking query returned without error. Every failure path
    ''' leaves through Exit Function, so the default False comes back and count keeps the caller's
    ''' value.
    ''' </summary>
    Public Function FindunerledigteTermine(ByVal Benutzerkuerzel As String, ByVal Firstdate As Date, ByVal LastDate As Date, ByRef count As Integer) As Boolean

        Dim objconn As bnNETDBConnect.DBConnect
        Dim objconndb As bnNETDbConn.clsConnDB
        Dim objAuftr As bnNETDbConn.clsConnRS

        Dim objUserDb As bnNETDbConn.clsConnDB, objUserRs As bnNETDbConn.clsConnRS

        Dim curSQL As String
        Dim datvon As String
        Dim datbis As String
        Dim Name As String
        Dim PersNr As String

        Dim lngError As Short
        Dim lngErrorTermine As Short

        Dim sDBNAME As String

        objAuftr = New bnNETDbConn.clsConnRS
        lngErrorTermine = 0

        datvon = Firstdate.ToLongTimeString
        ' The date literal puts the month before the day whatever the Windows locale. For example,
        ' day 3 of month 2 at 14:30 gives #02/03/yyyy 14:30:00# when the long time format is
        ' HH:mm:ss. Only the time part follows the current culture.
        datvon = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & " " & Firstdate.ToLongTimeString & "#"

        datbis = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " " & LastDate.ToLongTimeString & "#"
        ' Both start empty. If Benutzerkuerzel is empty or has no Personal row, the later filter
        ' falls back to the short name alone or to no filter at all.
        PersNr = "" : Name = ""
        If Benutzerkuerzel <> "" Then

            ' The short name is resolved to a personnel number through the Personal table in the
            ' database that GetDBPfad returns for dbTools. That lookup uses its own connection,
            ' which is opened and disposed inside this block.
            objUserDb = New bnNETDbConn.clsConnDB
            objUserRs = New bnNETDbConn.clsConnRS
            objconn = New bnNETDBConnect.DBConnect
            objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            Try
                Call objUserDb.OpenDatabase(objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTools), lngError, True, "", "")
                objconn.Dispose()
                objconn = Nothing
            Catch e As Exception
                ErrorLog(e, "Fehler beim öffnen der Datenbank (LOAD) [frmgantt]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                objconn.Dispose()
                objconn = Nothing
                Exit Function
            End Try
            ' A non-zero lngError from OpenDatabase is reported in a message box and ends the
            ' method with False before any query is sent.
            If lngError <> 0 Then
                MsgBox("Datenbank öffnen - - Fehler")
                objUserDb.Dispose()
                Exit Function
            End If

            objUserRs = New bnNETDbConn.clsConnRS
            objUserRs.Database = objUserDb
            'Eigentlich nur in MontStrgBer (user nicht vorhanden erlaubt)
            Try
                ' Single quotes in the short name are doubled, so a name such as O'B stays one SQL
                ' string literal.
                objUserRs.SQL("SELECT Personal.BenutzerID,Personal.PersonalNr,Personal.Name FROM Personal where Personal.BenutzerID = '" & Replace(Benutzerkuerzel, "'", "''") & "'", "Getper", lngError, 0)
            Catch e As Exception
                ErrorLog(e, "Fehler beim laden des korresb. Benutzers (LOAD) [frmgantt]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                objUserDb.Dispose()
                Exit Function
            End Try
            If lngError <> 0 Then
                MsgBox("Daten abfragen - - Fehler")
                objUserDb.Dispose()
                Exit Function
            End If
            '***An dieser Stelle Abfrage auf leeren Recordset
            If objUserRs.RecordCount > 0 Then
                PersNr = objUserRs.Field("PersonalNr")
                Name = objUserRs.Field("Name")
                objUserRs.MoveNext(1)
            End If
            objUserRs = Nothing
            objUserDb.Dispose()
            objUserRs = Nothing

        End If

        If Not PersNr = "" Then
            ' The short name and the personnel number both go into the IN list, so a
            ' MontStrgPers.PersNr holding either value matches. For example, short name KM with
            ' PersonalNr 42 becomes 'KM','42'.
            Benutzerkuerzel = "'" & Replace(Benutzerkuerzel, "'", "''") & "','" & Replace(PersNr, "'", "''") & "'"
        End If

        ' An empty Benutzerkuerzel leaves out the PersNr condition, so bookings of all staff in
        ' the range are counted.
        If Benutzerkuerzel = "" Then

            curSQL = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where ((TerminVon >= " & datvon & " and TerminBis <= " & datbis & ") or (TerminVon <= " & datvon & " and TerminBis >= " & datbis & ") or (Terminvon <= " & datvon & " and TerminBis >= " & datvon & ") or (Terminvon <= " & datbis & " and TerminBis >= " & datbis & ")) and (Status <> '4' and Status <> '5') ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"

        Else

            ' A value containing a quote has already been turned into a quoted list above. A bare
            ' short name without a personnel number is wrapped here, so KM becomes 'KM'.
            If Not Benutzerkuerzel.Contains("'") Then
                Benutzerkuerzel = "'" & Benutzerkuerzel & "'"
            End If

            ' The four OR branches together accept any booking whose span meets the range,
            ' boundaries included. Rows with Status '4' or '5' are left out in both branches, and
            ' the ORDER BY does not change the count.
            curSQL = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr in (" &
                             Benutzerkuerzel & ") and ((TerminVon >= " & datvon & " and TerminBis <= " & datbis & ") or (TerminVon <= " & datvon & " and TerminBis >= " & datbis & ") or (Terminvon <= " & datvon & " and TerminBis >= " & datvon & ") or (Terminvon <= " & datbis & " and TerminBis >= " & datbis & ")) and (Status <> '4' and Status <> '5') ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"

        End If


        ' The booking database is opened on a fresh connection, separate from the personnel one,
        ' with its path taken from dbTermine.
        objconndb = New bnNETDbConn.clsConnDB
        objconn = New bnNETDBConnect.DBConnect
        objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)
        objconn.Dispose()
        objconn = Nothing
        Call objconndb.OpenDatabase(sDBNAME, lngErrorTermine, False, "", "")

        objAuftr.Database = objconndb
        Try
            objAuftr.SQL(curSQL, "findTermineNeu", lngErrorTermine, 0)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim laden der Termine (FindunerledigteTermine) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            objconndb.Dispose()
            Exit Function
        End Try
        If lngErrorTermine <> 0 Then
            objconndb.Dispose()
            Exit Function
        End If

        ' RecordCount is the number of joined MontStrgTermine/MontStrgPers rows, and that is the
        ' value handed back to the caller.
        count = objAuftr.RecordCount
        lngErrorTermine = 0

        objAuftr = Nothing
        curSQL = Nothing
        objconndb.Dispose()

        FindunerledigteTermine = True

    End Function

    ''' <summary>
    ''' Fills m_ArrTermine with one booking per series. For every TerminSerieID other than 0, the
    ''' row with the highest TerminID is taken. For example, series 5 with bookings 10, 11 and 12
    ''' yields only booking 12. m_Zaehler holds how many were loaded. False means the query failed,
    ''' and the previous list is kept.
    ''' </summary>
    Public Function FindSerie() As Boolean
        'Temrine anhand der vorhandenen Serien finden
        'Es wird immer nur der letzte eintrag rausgesucht
        Dim objAuftr As New bnNETDbConn.clsConnRS
        Dim lngErrorTermine As Short

        Dim sSQL As String
        Dim sDBNAME As String
        Dim objconn As bnNETDBConnect.DBConnect
        Dim objconndb As bnNETDbConn.clsConnDB
        Dim objTerminTemp As clsTermin

        ' HAVING TerminSerieID <> 0 drops bookings that belong to no series, so a database without
        ' series gives an empty result and m_Zaehler 0.
        sSQL = "SELECT * FROM MontStrgTermine WHERE TerminId IN (SELECT Max(TerminID) AS [MaxvonTerminID] FROM MontStrgTermine GROUP BY TerminSerieID HAVING TerminSerieID <> 0)"

        objconndb = New bnNETDbConn.clsConnDB
        objconn = New bnNETDBConnect.DBConnect
        objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)
        objconn.Dispose()
        objconn = Nothing
        Dim i As Integer
        Call objconndb.OpenDatabase(sDBNAME, lngErrorTermine, False, "", "")
        objAuftr.Database = objconndb
        objAuftr.SQL(sSQL, "findTermine", lngErrorTermine, 0)
        If lngErrorTermine <> 0 Then
            objconndb.Dispose()
            Return False
        End If

        ' With no rows only m_Zaehler is reset and m_ArrTermine keeps its old entries. Readers
        ' must therefore bound their loop by m_Zaehler, not by the array length.
        If objAuftr.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = objAuftr.RecordCount
            ' The array is resized to exactly RecordCount slots, discarding earlier bookings, and
            ' i walks it in recordset order.
            ReDim m_ArrTermine(objAuftr.RecordCount - 1)
            i = 0
            Do While Not objAuftr.EOF()
                objTerminTemp = New clsTermin
                FillTermin(objTerminTemp, objAuftr)
                m_ArrTermine(i) = objTerminTemp
                i = i + 1
                objAuftr.MoveNext(1)
            Loop

        End If

        objAuftr = Nothing
        objconndb.Dispose()

        Return True

    End Function

    '26.11.15
    Public Function FindDate(ByVal Von As String, ByVal Bis As String) As Boolean

        Dim objAuftr As New bnNETDbConn.clsConnRS
        Dim lngErrorTermine As Short

        Dim sSQL As String
        Dim sDBNAME As String
        Dim objconn As bnNETDBConnect.DBConnect
        Dim objconndb As bnNETDbConn.clsConnDB
        Dim objTerminTemp As clsTermin
        Dim i As Integer


        sSQL = "select * from MontStrgTermine where MontStrgTermine.TerminVon >= " & Von & " and MontStrgTermine.TerminBis <= " & Bis & " ORDER BY MontStrgTermine.TerminID;"
        objconndb = New bnNETDbConn.clsConnDB
        objconn = New bnNETDBConnect.DBConnect
        objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)
        objconn.Dispose()
        objconn = Nothing
        Call objconndb.OpenDatabase(sDBNAME, lngErrorTermine, False, "", "")

        objAuftr.Database = objconndb
        objAuftr.SQL(sSQL, "findTermine", lngErrorTermine, 0)
        If lngErrorTermine <> 0 Then
            objconndb.Dispose()
            Exit Function
        End If

        If objAuftr.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = objAuftr.RecordCount
            ReDim m_ArrTermine(objAuftr.RecordCount - 1)
            i = 0
            Do While Not objAuftr.EOF()
                objTerminTemp = New clsTermin
                FillTermin(objTerminTemp, objAuftr)
                m_ArrTermine(i) = objTerminTemp
                i = i + 1
                objAuftr.MoveNext(1)
            Loop

        End If

        objAuftr = Nothing
        objconndb.Dispose()

        FindDate = True

    End Function

    '18.12.15
    Public Function Delete(ByRef objTerminID As clsTermin) As Boolean

        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If

        ' A booking handed to the mobile fitter (MobMonteur True) blocks the delete with a message
        ' and False, but only when bNOMSGFORMobMonteur is False. With the flag set, the check is
        ' passed and the row is deleted. A TerminID of 0 or less skips the check entirely.
        If objTerminID.TerminID > 0 Then
            If MobMonteur(objTerminID.TerminID) = True Then
                If bNOMSGFORMobMonteur = False Then
                    MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden!", MsgBoxStyle.Information, "Monteursteuerung")
                    Delete = False
                    Exit Function
                End If
            End If
        End If

        Dim objTermin As ALVEDOR.Monteursteuerung.bnNetGanttSrv.clsTermine

        Delete = False

        ' A second list object loads the booking before the row is removed, because its Typ and
        ' WartTerminNr are still needed after the DELETE has run. A failure while loading ends the
        ' method with False, and nothing is deleted.
        objTermin = New ALVEDOR.Monteursteuerung.bnNetGanttSrv.clsTermine
        Try
            objTermin.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, DemoVersion)
            objTermin.Find(objTerminID)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim laden des Termines (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            Exit Function
        End Try

        'Neuer Code 06.12.16
        Dim objconn As bnNETDBConnect.DBConnect = Nothing
        Dim objconndb As bnNETDbConn.clsConnDB = Nothing
        Try
            Dim objAuftr As bnNETDbConn.clsConnRS
            Dim lngError As Short
            Dim sSQL As String
            Dim sDBNAME As String

            objAuftr = New bnNETDbConn.clsConnRS
            ' TerminID is numeric and goes into the statement unquoted.
            sSQL = "delete FROM MontStrgTermine WHERE TerminID = " & objTerminID.TerminID & ""

            objconndb = New bnNETDbConn.clsConnDB
            objconn = New bnNETDBConnect.DBConnect
            objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)

            'Termine-Datenbank öffnen
            Try
                ' An exception while opening is only logged. The DELETE is still attempted, and
                ' its lngError then decides whether the method goes on.
                Call objconndb.OpenDatabase(sDBNAME, lngError, False, "", "")
            Catch e As Exception
                ErrorLog(e, "Fehler beim löschen des Termines (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            End Try

            objAuftr.Database = objconndb
            objAuftr.SQL(sSQL, "Delete", lngError, 0)
            ' If the DELETE reports an error, the connection and the DBConnect are both disposed
            ' and False is returned. The maintenance order is then left unchanged.
            If lngError <> 0 Then
                objconndb.Dispose()
                objconn.Dispose()
                Exit Function
            End If

            ' The WartAuftraege step runs only when the preloaded list found the booking, and its
            ' first entry decides. By this point the booking row itself is already deleted.
            If objTermin.Count > 0 Then

                'aus MontStrgTermine soll es trotzdem gelöscht werden
                'Eintrag in WartAuftrag wieder als "nicht terminiert" setzen
                If objTermin(0).Typ = "W" Then
                    ' The same clsConnDB is closed and reopened on the service database path. This
                    ' is why objconn was kept alive instead of being disposed right after the
                    ' first path lookup.
                    objconndb.CloseDatabase()
                    sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbService)
                    Try
                        Call objconndb.OpenDatabase(sDBNAME, lngError, False, "", "")
                    Catch e As Exception
                        ErrorLog(e, "Fehler beim löschen des Termines zur Wartung (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                    End Try

                    objAuftr.Database = objconndb
                    ' The maintenance order is found by the booking's WartTerminNr with its quotes
                    ' doubled, and only the first returned row is edited.
                    sSQL = "select fkMontStrgTermine,TerminDatum from WartAuftraege where AuftragsNr = '" & Replace(objTermin(0).WartTerminNr, "'", "''") & "'"
                    objAuftr.SQL(sSQL, "Update", lngError, 0)
                    If objAuftr.RecordCount > 0 Then

                        ' Edit must come before the field changes, and Update writes them. The
                        ' values -1 in fkMontStrgTermine and a Null TerminDatum are what this
                        ' method writes to unlink the order.
                        objAuftr.Edit()
                        objAuftr.Field("fkMontStrgTermine") = -1
                        objAuftr.Field("TerminDatum") = System.DBNull.Value
                        objAuftr.Update()

                    End If

                End If

            End If
            objTermin.Dispose()
            objTermin = Nothing

            ' On success the connection is closed and dropped rather than disposed, while the
            ' DBConnect is disposed. True is returned even if no WartAuftraege row matched.
            objconndb.CloseDatabase()
            objconndb = Nothing
            objAuftr = Nothing
            objconn.Dispose()

            Return True

        Catch e As Exception
            ' Any exception after the booking was loaded is logged, and the method returns its
            ' initial False. The DELETE may already have been carried out at that point.
            ErrorLog(e, "Fehler beim löschen des Termines (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            If objconndb IsNot Nothing Then objconndb.Dispose()
            If objconn IsNot Nothing Then objconn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Removes the single MontStrgTermine row with objTerminID.TerminID through the recordset's
    ''' Delete and Update instead of a DELETE statement. Unlike Delete, it neither checks the mobile
    ''' fitter nor touches WartAuftraege. The result depends only on whether an exception is raised.
    ''' </summary>
    Public Function DeleteSerie(ByRef objTerminID As clsTermin) As Boolean
        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If

        DeleteSerie = False
        Dim objconndb As bnNETDbConn.clsConnDB = Nothing
        Try
            Dim objconn As bnNETDBConnect.DBConnect
            Dim objAuftr As bnNETDbConn.clsConnRS
            Dim lngError As Short
            Dim sSQL As String
            Dim sDBNAME As String

            objAuftr = New bnNETDbConn.clsConnRS
            sSQL = "Select * FROM MontStrgTermine WHERE TerminID = " & objTerminID.TerminID & ""

            objconndb = New bnNETDbConn.clsConnDB
            objconn = New bnNETDBConnect.DBConnect
            objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
            sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)
            objconn.Dispose()
            objconn = Nothing

            Try
                Call objconndb.OpenDatabase(sDBNAME, lngError, False, "", "")
            Catch e As Exception
                ErrorLog(e, "Fehler beim löschen des Termines (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            End Try

            objAuftr.Database = objconndb
            objAuftr.SQL(sSQL, "Delete", lngError, 0)
            ' Delete acts on the current record, which is the first row the SELECT returned.
            ' Update then writes the removal.
            objAuftr.Delete()
            objAuftr.Update()

            objAuftr = Nothing
            objconndb.Dispose()

            DeleteSerie = True

        Catch e As Exception
            ErrorLog(e, "Fehler beim löschen des Termines (delete) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            DeleteSerie = False
            If objconndb IsNot Nothing Then objconndb.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Inserts objTermin as a new row in MontStrgTermine and writes the generated TerminID back
    ''' into it. The parameter is ByVal, but clsTermin is a class, so the caller sees both the new
    ''' TerminID and a TerminArt defaulted to "F". The result is True only after Update succeeded.
    ''' </summary>
    Public Function addNew(ByVal objTermin As clsTermin) As Boolean

        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If

        addNew = False

        Dim objMailUs As clsUsers
        Dim objMailU As clsUser
        objMailUs = New clsUsers
        objMailU = New clsUser

        Dim objTermine As bnNETDbConn.clsConnRS
        objTermine = New bnNETDbConn.clsConnRS

        Dim objUserDb As bnNETDbConn.clsConnDB
        objUserDb = New bnNETDbConn.clsConnDB

        Dim objconn As bnNETDBConnect.DBConnect
        Dim lngError As Short
        Dim sSQL As String
        Dim sDBNAME As String

        objconn = New bnNETDBConnect.DBConnect
        objconn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sDBNAME = objconn.GetDBPfad(bnNETDBConnect.DBArten.dbTermine)
        objconn.Dispose()
        objconn = Nothing
        Try
            Call objUserDb.OpenDatabase(sDBNAME, lngError, False, "", "")
        Catch e As Exception
            ErrorLog(e, "Fehler beim öffnen der Datenbank (AddNew) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
        End Try

        objTermine.Database = objUserDb

        ' The query only opens an updatable recordset on MontStrgTermine for AddNew. Filtering on
        ' a negative TerminId keeps existing rows out as long as IDs are positive.
        sSQL = "Select * FROM MontStrgTermine where TerminId < 0"
        objTermine.SQL(sSQL, "addNew", lngError, 0)

        objTermine.AddNew()

        ' A missing Art is stored as "M".
        If objTermin.Art = Nothing Then
            objTermine.Field("Art") = "M"
        Else
            objTermine.Field("Art") = objTermin.Art
        End If
        objTermine.Field("Typ") = objTermin.Typ
        objTermine.Field("Status") = objTermin.Status
        objTermine.Field("TypNr") = objTermin.TypNr
        '27.11.15
        If objTermin.TerminArt = Nothing Or objTermin.TerminArt = "" Then
            objTermin.TerminArt = "F"
        End If
        objTermine.Field("TerminArt") = objTermin.TerminArt
        '28.11.15
        objTermine.Field("WV") = objTermin.WV
        objTermine.Field("Kurzbezeichnung") = objTermin.Kurzbezeichnung
        objTermine.Field("Beschreibung") = objTermin.Beschreibung
        objTermine.Field("TerminDauertermin") = objTermin.TerminDauertermin
        objTermine.Field("Adresse") = objTermin.Adresse
        objTermine.Field("WartMK") = objTermin.WartMK
        objTermine.Field("WartTerminNr") = objTermin.WartTerminNr
        objTermine.Field("TerminVon") = objTermin.TerminVon
        objTermine.Field("TerminBis") = objTermin.TerminBis

        ' If assigning WVDatum throws, the error is swallowed and the row is inserted without it.
        Try
            objTermine.Field("WVDatum") = objTermin.WVDatum
        Catch
        End Try
        objTermine.Field("Private") = objTermin.Privat
        objTermine.Field("InternExtern") = objTermin.InternExtern
        objTermine.Field("BStatus") = objTermin.BStatus
        objTermine.Field("BTyp") = objTermin.BTyp
        objTermine.Field("TerminSerieID") = objTermin.TerminSerieID
        objTermine.Field("PictureIndex") = objTermin.PictureIndex
        objTermine.Field("IDSERIE") = objTermin.IDSerie
        objTermine.Field("ausSerieentfernt") = objTermin.ausSerieEntfernt
        ' RAZ is written as 0 for every new booking. The Try lets the insert go on when that
        ' assignment fails.
        Try
            'Check 8.7.13
            objTermine.Field("RAZ") = 0
        Catch
        End Try
        ' Createuser gets an empty string instead of Nothing when no BenutzerID is set. Createdate
        ' is the local time of the insert.
        If BenutzerID = Nothing Then
            objTermine.Field("Createuser") = ""
        Else
            objTermine.Field("Createuser") = BenutzerID
        End If
        objTermine.Field("Createdate") = Date.Now
        ' A failed Update is logged and ends the method with False. objTermin.TerminID then keeps
        ' its previous value.
        Try
            objTermine.Update()
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim rst Update (AddNew) [clsTermine]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            objUserDb.Dispose()
            Exit Function
        End Try
        ' After Update, the recordset exposes the key the database assigned. It is copied into
        ' objTermin so that later calls such as Delete can address the row.
        objTermin.TerminID = objTermine.Field("TerminID")

        addNew = True

        objTermine = Nothing
        objUserDb.Dispose()

    End Function


End Class
