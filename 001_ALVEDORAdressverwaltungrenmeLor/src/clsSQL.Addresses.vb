' Opens the address database and reads and writes rows of its adrAdressen table for the partial
' class clsSQL. dbOpenAdress creates and opens the shared connection dbAdressen, and every other
' method here uses that connection, so it has to succeed before any of them runs. The two number
' queries leave their result in recordsets held by the class for the caller to read, and return
' only whether the query ran. InsertAdresseNew, InsertAdresse and UpdateAdresse write through the
' recordset rsAdresse, which the caller must have opened beforehand; the last two share the column
' mapping in AdressDataToRecordset. The remaining Update methods each build one UPDATE statement
' keyed on AdrNrGes, run it in its own transaction, and, like every Function here, report failure
' only by logging through ErrorLog and returning False.
Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis
Imports System.Runtime.CompilerServices
Imports ALVEDOR.Adressverwaltung.renmeLor.AddressServer

Partial Friend Class clsSQL


#Region "Properties"


#End Region


#Region "dbOpen"
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : dbOpenAdress()
    ' Zweck            : Adressdatenbank wird geöffnet
    '
    ' Eingabeparameter : 
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 01.04.2008
    ' Bearbeitung      : 01.04.2008
    ' ---------------------------------------------------------
    Friend Function dbOpenAdress() As Boolean
        ' OpenDatabase fills intError through its ByRef parameter; any value other than zero
        ' counts as a failed open.
        Dim intError As Short

        Try
            ' The connection object is created only on the first call and kept in the shared
            ' field, so a later call passes the same clsConnDB instance to OpenDatabase again
            ' instead of replacing it.
            If dbAdressen Is Nothing Then
                dbAdressen = New clsConnDB
            End If

            ' Adresse
            dbAdressen.OpenDatabase(AddressService.oFilePath.GetDBPfad(), intError, False, "", "")

            ' A non-zero intError is logged and turned into False even when OpenDatabase returned
            ' without throwing; Err.GetException supplies whatever the VB error object holds at
            ' that moment.
            If intError <> 0 Then
                ErrorLog(Err.GetException, "Fehler beim Öffnen der Adressdatenbank!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch loException As Exception
            ' Any exception, for example from constructing the connection or resolving the path,
            ' ends in the same message and the same False, so callers cannot tell the two failure
            ' paths apart.
            ErrorLog(loException, "Fehler beim Öffnen der Adressdatenbank!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function
#End Region


#Region "Adressnummern"
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : QueryAdrNrNNext()
    ' Zweck            : Sucht die nächste freie Nummer
    '
    ' Eingabeparameter : sAdrNrA = die Hauptadressnummer
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 30.11.2010
    ' Bearbeitung      : 30.11.2010
    ' ---------------------------------------------------------
    Friend Function QueryAdrNrNNext(sAdrNrA As String) As Boolean

        ' nError is filled by the recordset's SQL call; a value other than zero means the query
        ' failed.
        Dim nError As Short

        Try
            ' The recordset is created on first use and then reused, so each call replaces the
            ' result left in rsNewAdrNrN by the previous one.
            If rsNewAdrNrN Is Nothing Then
                rsNewAdrNrN = New Basics.bnNETDbConn.clsConnRS
            End If

            ' Binding to dbAdressen on every call makes the query run on the connection opened by
            ' dbOpenAdress, even if the recordset was created earlier.
            rsNewAdrNrN.Database = dbAdressen
            ' The next sub-number is the highest AdrNrN under the given main number plus one. For
            ' example, with rows for AdrNrA 'K' holding AdrNrN 1, 2 and 5, NewAdrNrN becomes 6, so
            ' gaps are not reused. When no row has that AdrNrA, MAX yields NULL and so does
            ' NewAdrNrN, a case the caller has to handle when reading rsNewAdrNrN.
            rsNewAdrNrN.SQL("SELECT MAX(AdrNrN) + 1 AS NewAdrNrN " & _
                            "FROM adrAdressen " & _
                            "WHERE AdrNrA = '" & SQLReplace(sAdrNrA) & "'", _
                            "GetNewAdrNrN", nError)

            If nError <> 0 Then
                ErrorLog(Err.GetException, "ID für Adresse '" & sAdrNrA & "' konnte nicht ermittelt werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            ' True only says the query ran without error, not that a number was found.
            Return True
        Catch loException As Exception
            ErrorLog(loException, "ID für Adresse '" & sAdrNrA & "' konnte nicht ermittelt werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : QueryAdrNrAMax()
    ' Zweck            : Sucht die höchste AdrNr
    '
    ' Eingabeparameter : sAdrNrA = die Hauptadressnummer
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 26.06.2013
    ' Bearbeitung      : 26.06.2013
    ' ---------------------------------------------------------
    Friend Function QueryAdrNrAMax(sAdrNrA As String) As Boolean

        ' nError is filled the same way as in QueryAdrNrNNext; non-zero means the query failed.
        Dim nError As Short

        Try
            ' Created once and reused, so each call replaces the result held in
            ' AddressANumberRecordset.
            If AddressANumberRecordset Is Nothing Then
                AddressANumberRecordset = New clsConnRS
            End If

            AddressANumberRecordset.Database = dbAdressen
            ' sAdrNrA is used as a LIKE pattern, so any wildcard in it takes effect. The subquery
            ' finds the highest matching AdrNrGes, and the outer MIN over all values at or above
            ' it returns that same value in the database's string order. For example, for a
            ' pattern matching AB1 and AB2 but not AC1, the subquery gives AB2 and MIN over AB2
            ' and AC1 is AB2. With no match, the subquery is NULL, no row passes the WHERE, and
            ' AdrNrAMax is NULL.
            AddressANumberRecordset.SQL("SELECT MIN(AdrNrGes) AS AdrNrAMax " &
                            "FROM adrAdressen " &
                            "WHERE AdrNrGes >= (SELECT MAX(AdrNrGes) FROM adrAdressen WHERE AdrNrGes LIKE '" & SQLReplace(sAdrNrA) & "')",
                            "GetAdrNrA", nError)

            If nError <> 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen des maximalen Adresskürzels zu '" & sAdrNrA & "'!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            ' As with the next-number query, True means the query ran; the caller reads AdrNrAMax
            ' from the recordset.
            Return True
        Catch loException As Exception
            ErrorLog(loException, "Fehler beim Abfragen des maximalen Adresskürzels zu '" & sAdrNrA & "'!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function
#End Region


#Region "Add Adressen"
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : InsertAdresseNew()
    ' Zweck            : Insert für eine neue Adresse
    '
    ' Eingabeparameter : oNewAdresse
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 01.04.2008
    ' Bearbeitung      : 01.04.2008
    ' ---------------------------------------------------------
    Friend Function InsertAdresseNew(ByRef oNewAdresse As Adresse) As Boolean
        ' rsAdresse is the recordset shared with InsertAdresse and UpdateAdresse and must already
        ' be open on adrAdressen; the new row is written by the Update call at the end of the
        ' block.
        Try
            With rsAdresse
                .AddNew()

                ' Only the three number fields carry data from oNewAdresse; the later single-field
                ' updates find the row by AdrNrGes.
                .Field("AdrNrGes") = oNewAdresse.AddressNumberCombined
                .Field("AdrNrA") = oNewAdresse.AddressNumberAlpha
                .Field("AdrNrN") = oNewAdresse.AddressNumberNumeric
                ' Kalkulationsgrundlagen
                .Field("AnredeId") = -1
                ' The lookup IDs, Sonderfaktor, Zahlungskondition, the three contact references
                ' and BankId all start at -1. They keep that value until InsertAdresse,
                ' UpdateAdresse or one of the single-field updates writes real values.
                .Field("OrtId") = -1
                .Field("OrtIdPstf") = -1
                .Field("BriefanredeId") = -1
                .Field("Selekt1Id") = -1
                .Field("Selekt2Id") = -1
                .Field("Sonderfaktor") = -1
                .Field("Zahlungskondition") = -1
                .Field("Kontakt1") = -1
                .Field("Kontakt2") = -1
                .Field("Kontakt3") = -1
                .Field("BankId") = -1
                ' Debitoren - Kreditorenbereich (initial werden nur Debitoren angelegt)
                .Field("MahnSperre") = False
                ' 1 is the same encoding AdressDataToRecordset uses for a True MwStPflicht, so a
                ' new address starts out subject to VAT.
                .Field("MwStPflicht") = 1
                .Update()
            End With
            ' Unlike UpdateAdresse, no transaction wraps this insert, so the Catch has nothing to
            ' roll back.
            Return True
        Catch loException As Exception
            ErrorLog(loException, "Adresse '" & oNewAdresse.AddressNumberCombined & "' konnte nicht angelegt werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function
#End Region


#Region "Update Adressen, DebitNr"
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : InsertAdresse()
    ' Zweck            : Insert für eine neue Adresse
    '
    ' Eingabeparameter : oNewAdresse
    '
    ' Ausgabeparameter : 
    '
    ' Datum            : 22.12.2015
    ' Bearbeitung      : 25.06.2013
    '                  : 22.12.2015
    ' ---------------------------------------------------------
    Friend Function InsertAdresse(ByRef oNewAdresse As Adresse) As Boolean

        ' oNewAdresse is taken ByRef but only read here, apart from the KtoNrN value
        ' AdressDataToRecordset writes back into it.
        Try
            With rsAdresse
                ' The row count of the caller's recordset decides between insert and edit. When
                ' rsAdresse holds no row, a new one is added with the number fields from
                ' oNewAdresse. Otherwise the current row is edited and its number fields stay as
                ' stored, so rsAdresse must have been opened on exactly the address being saved.
                If rsAdresse.RecordCount = 0 Then
                    .AddNew()
                    .Field("AdrNrGes") = oNewAdresse.AddressNumberCombined
                    .Field("AdrNrA") = oNewAdresse.AddressNumberAlpha
                    .Field("AdrNrN") = oNewAdresse.AddressNumberNumeric
                Else
                    .Edit()
                End If

                ' The shared mapping fills the address, lookup, payment and contact columns.
                ' InfoText, Zahlungskondition and SonderFaktor are written here in addition, but
                ' not by UpdateAdresse.
                AdressDataToRecordset(oNewAdresse, rsAdresse)
                .Field("InfoText") = oNewAdresse.InfoText
                .Field("Zahlungskondition") = oNewAdresse.ZahlungsKondition
                .Field("SonderFaktor") = oNewAdresse.SonderFaktor

                ' Zugriff - Änderungsvermerk
                .Field("UserErfasst") = oNewAdresse.UserErfasst
                ' Each date is written only when its string is non-empty. On edit, an empty string
                ' keeps the stored value; on insert, the column stays as the new row starts it.
                If oNewAdresse.DatumErfasst <> "" Then .Field("DatumErfASst") = oNewAdresse.DatumErfasst
                ' Änderung
                .Field("UserAenderung") = oNewAdresse.UserÄnderung
                If oNewAdresse.DatumÄnderung <> "" Then .Field("DatumAenderung") = oNewAdresse.DatumÄnderung
                ' Letzte Verwendung
                .Field("UserLetzterZugriff") = oNewAdresse.UserLetzterZugriff
                If oNewAdresse.DatumLetzterZugriff <> "" Then .Field("DatumLetzterZugriff") = oNewAdresse.DatumLetzterZugriff
                ' SyncDate
                If oNewAdresse.SyncDate <> "" Then .Field("SyncDate") = oNewAdresse.SyncDate

                ' This save runs without a transaction, unlike UpdateAdresse, so a failure inside
                ' Update is only logged.
                .Update()
            End With
            Return True
        Catch loException As Exception
            ErrorLog(loException, "Adresse '" & oNewAdresse.AddressNumberCombined & "' konnte nicht gespeichert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdresse()
    ' Zweck            : Update einer Kunden-/ Lieferantenadresse
    '
    ' Eingabeparameter : oNewAdresse
    ' Ausgabeparameter : 
    '
    ' Datum            : 18.12.2015
    ' Bearbeitung      : 01.04.2008
    '                    18.02.2010
    '                    25.01.2012  Abteilung
    '                    20.02.2012  Anpassungen
    '                    05.07.2013  DatumLetzterZugriff und DatumZugriff anpassen
    '                    08.12.2015  Neue Feld für Longitude & Latitude
    '                    18.12.2015  Neues Feld RechnungsMail ergänzt
    ' ---------------------------------------------------------
    Friend Function UpdateAdresse(ByRef oNewAdresse As Adresse) As Boolean

        Try
            ' The transaction spans Edit through Update, so an exception anywhere in the mapping,
            ' such as an empty lookup list, is rolled back in the Catch.
            dbAdressen.Begintrans()

            With rsAdresse
                ' Edit acts on whatever row rsAdresse currently holds; AdrNrGes is not checked, so
                ' the caller must have positioned it on the address being changed.
                .Edit()

                ' InfoText, Zahlungskondition, SonderFaktor and the UserErfasst and DatumErfasst
                ' columns are left untouched here. The two numeric ones are changed through
                ' UpdateAdressSonderFaktor and UpdateAdressZahlungsKondition instead.
                AdressDataToRecordset(oNewAdresse, rsAdresse)

                ' Letzte Änderung
                .Field("UserAenderung") = oNewAdresse.UserÄnderung
                ' As in InsertAdresse, an empty date string keeps the value already stored.
                If oNewAdresse.DatumÄnderung <> "" Then .Field("DatumAenderung") = oNewAdresse.DatumÄnderung
                ' Letzte Verwendung
                .Field("UserLetzterZugriff") = oNewAdresse.UserLetzterZugriff
                If oNewAdresse.DatumLetzterZugriff <> "" Then .Field("DatumLetzterZugriff") = oNewAdresse.DatumLetzterZugriff
                ' SyncDate
                If oNewAdresse.SyncDate <> "" Then .Field("SyncDate") = oNewAdresse.SyncDate

                rsAdresse.Update()
            End With

            ' The commit comes only after Update returned, so an exception in Update still reaches
            ' RollBack.
            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            ' RollBack discards the pending edit before the failure is logged.
            dbAdressen.RollBack()
            ErrorLog(loException, "Adresse '" & oNewAdresse.AddressNumberCombined & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : AdressDataToRecordset()
    ' Zweck            : Schreiben der Daten aus Adresse in Datensatz
    '
    ' Eingabeparameter : oNewAdresse, RS = Zieldatensatz
    ' Ausgabeparameter : 
    '
    ' Datum            : 08.12.2015
    ' Bearbeitung      : 20.02.2012
    '                  : 08.12.2015
    ' ---------------------------------------------------------
    Private Sub AdressDataToRecordset(oNewAdresse As Adresse, ByRef RS As clsConnRS)

        ' There is no Try here, so any exception propagates into the caller's Catch, which rolls
        ' back in UpdateAdresse and only logs in InsertAdresse.
        With RS
            ' Adressdaten
            .Field("AnredeId") = oNewAdresse.Anrede(0).AnredeID
            .Field("Name") = oNewAdresse.Name
            .Field("Vorname") = oNewAdresse.Vorname
            .Field("Zusatz") = oNewAdresse.Zusatz
            .Field("AdressArt") = oNewAdresse.AdressArt
            .Field("Sperrvermerk") = oNewAdresse.SperrVermerk
            .Field("SperrvermerkText") = oNewAdresse.SperrVermerkText
            .Field("Hinweis") = oNewAdresse.HinweisRtf

            ' Anschrift
            .Field("Strasse") = oNewAdresse.Strasse
            .Field("StrassePstf") = oNewAdresse.StrassePstf
            .Field("OrtId") = oNewAdresse.Ort(0).OrtId
            .Field("OrtIdPstf") = oNewAdresse.OrtPstf(0).OrtId
            .Field("BriefanredeId") = oNewAdresse.Briefanrede(0).BriefAnredeID
            .Field("Selekt1Id") = oNewAdresse.Selekt1(0).SelektId
            .Field("Selekt2Id") = oNewAdresse.Selekt2(0).SelektId

            ' Zahlungsabwicklung  - Umsatzsteuer etc.
            .Field("DebitKreditNr") = oNewAdresse.DebitKreditNr
            .Field("EigeneKundenNr") = oNewAdresse.EigeneKundenNr
            .Field("MahnSperre") = oNewAdresse.MahnSperre
            ' The Boolean is stored as 1 or 0, the same encoding InsertAdresseNew uses for its
            ' default of 1.
            If oNewAdresse.MwStPflicht = True Then .Field("MwStPflicht") = 1 Else .Field("MwStPflicht") = 0
            .Field("KST") = oNewAdresse.KST
            .Field("UmsatzSteuerId") = oNewAdresse.UmsatzSteuerID
            .Field("KreditLimit") = oNewAdresse.KreditLimit
            .Field("Waehrung") = oNewAdresse.Waehrung
            .Field("AbteilungsNr") = oNewAdresse.AbteilungsNr
            .Field("BankId") = oNewAdresse.Bank(0).BankID
            .Field("KtoNr") = oNewAdresse.KtoNr
            ' KtoNrN is derived from KtoNr with GetNum and assigned back into oNewAdresse before
            ' it is stored as text. Saving therefore also changes the caller's object.
            oNewAdresse.KtoNrN = GetNum(oNewAdresse.KtoNr)
            .Field("KtoNrN") = CStr(oNewAdresse.KtoNrN)
            .Field("IBAN") = oNewAdresse.IBAN

            'Kontakte
            .Field("Kontakt1") = oNewAdresse.Kontakt1(0).KontaktID
            .Field("Kontakt2") = oNewAdresse.Kontakt2(0).KontaktID
            .Field("Kontakt3") = oNewAdresse.Kontakt3(0).KontaktID

            ' Optionale Werte
            .Field("BenutzerFeld1") = oNewAdresse.BenutzerFeld1
            .Field("BenutzerFeld2") = oNewAdresse.BenutzerFeld2
            .Field("BenutzerFeld3") = oNewAdresse.BenutzerFeld3
            .Field("BenutzerFeld4") = oNewAdresse.BenutzerFeld4
            .Field("BenutzerFeld5") = oNewAdresse.BenutzerFeld5
            .Field("FibuStatus") = oNewAdresse.FibuStatus
            .Field("Latitude") = oNewAdresse.Latitude
            .Field("Longitude") = oNewAdresse.Longitude
            .Field("RechnungsMail") = oNewAdresse.RechnungsMail
        End With

    End Sub
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateDebitNr()
    ' Zweck            : Update für eine einzelne Debitor- bzw. Kreditorennummer
    '
    ' Eingabeparameter : AdrNrGes = Adressnummer
    '                  : DebitNr = Debitor- bzw. Kreditorennummer
    ' Ausgabeparameter :
    '
    ' Datum            : 25.01.2012
    ' Bearbeitung      : 25.01.2012
    ' ---------------------------------------------------------
    Friend Function UpdateDebitNr(sAdrNrGes As String, sDebitNr As String) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' CLng turns sDebitNr into a whole number that is written unquoted. A value such as
            ' "1234" becomes 1234, while a non-numeric string throws before ExecuteSQL and ends in
            ' RollBack and False. AdressArt is set to 0 in the same statement, so both columns
            ' change together or not at all.
            sSQL = "UPDATE adrAdressen SET AdressArt = 0, DebitKreditNr = " & CLng(sDebitNr).ToString() & " WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Debitorennummer der Adresse '" & sAdrNrGes & "' konnte nicht gespeichert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressLetzterZugriff()
    ' Zweck            : Update für Datum und Benutzer des letzten Zugriffs auf eine einzelne Adresse
    '
    ' Eingabeparameter : AdrNrGes = Adressnummer
    '                  : User = Benutzer
    '                  : Date = Datum
    ' Ausgabeparameter :
    '
    ' Datum            : 20.05.2013
    ' Bearbeitung      : 20.05.2013
    '                    03.07.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressLetzterZugriff(sAdrNrGes As String, sUser As String, dtDate As Date) As Boolean
        Dim sSQL As String

        Try
            ' Even a single UPDATE runs inside a transaction here, so the Catch can roll it back
            ' the same way as the other update methods.
            dbAdressen.Begintrans()

            ' The date goes in as a #MM/dd/yyyy HH:mm:ss# literal with month first and a 24-hour
            ' time. Each part is formatted separately and joined with literal slashes because a
            ' "/" inside a .NET format string is replaced by the culture's date separator, which
            ' under a German culture would give dots.
            sSQL = "UPDATE adrAdressen SET DatumLetzterZugriff = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, UserLetzterZugriff = '" & SQLReplace(sUser) & "' WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Datum und Benutzer des letzten Zugriffs der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressAenderung()
    ' Zweck            : Update für Datum und Benutzer der letzten Änderung auf eine einzelne Adresse
    '
    ' Eingabeparameter : AdrNrGes = Adressnummer
    '                  : User = Benutzer
    '                  : Date = Datum
    ' Ausgabeparameter :
    '
    ' Datum            : 20.05.2013
    ' Bearbeitung      : 20.05.2013
    '                    03.07.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressAenderung(sAdrNrGes As String, sUser As String, dtDate As Date) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' Same literal layout and transaction handling as UpdateAdressLetzterZugriff, written
            ' to the change columns instead of the last-access ones.
            sSQL = "UPDATE adrAdressen SET DatumAenderung = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, UserAenderung = '" & SQLReplace(sUser) & "' WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Datum und Benutzer der letzten Änderung der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressSyncDate()
    ' Zweck            : Update Datum der Synchronisation auf eine einzelne Adresse
    '
    ' Eingabeparameter : AdrNrGes = Adressnummer
    '                  : Date = Datum
    ' Ausgabeparameter :
    '
    ' Datum            : 22.08.2013
    ' Bearbeitung      : 22.08.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressSyncDate(sAdrNrGes As String, sDate As String) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' Unlike the other date columns, SyncDate is written as a quoted string exactly as
            ' passed, with no conversion, so its format is whatever the caller supplies.
            sSQL = "UPDATE adrAdressen SET SyncDate = '" & SQLReplace(sDate) & "' WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Datum der Synchronisation der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressSonderFaktor()
    ' Zweck            : Update für einen einzelnen Sonderfaktor
    '
    ' Eingabeparameter : sAdrNrGes = Adressnummer, nSonderFaktor, sUser, dtDate
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 20.05.2013
    ' Bearbeitung      : 20.05.2013
    '                    03.07.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressSonderFaktor(sAdrNrGes As String, nSonderFaktor As Integer, sUser As String, dtDate As Date) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' One statement sets the factor and stamps both the change and the last-access columns
            ' with the same user and the same moment. After this call, DatumAenderung and
            ' DatumLetzterZugriff therefore hold equal values.
            sSQL = "UPDATE adrAdressen " & _
                   "SET SonderFaktor = " & nSonderFaktor.ToString() & ", " & _
                   "DatumAenderung = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, " & _
                   "UserAenderung = '" & SQLReplace(sUser) & "', " & _
                   "DatumLetzterZugriff = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, " & _
                   "UserLetzterZugriff = '" & SQLReplace(sUser) & "' " & _
                   "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Der Sonderfaktor der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressZahlungsKondition()
    ' Zweck            : Update für eine einzelne Zahlungskondition
    '
    ' Eingabeparameter : sAdrNrGes = Adressnummer, nZahlungsKondition, sUser, dtDate
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 20.05.2013
    ' Bearbeitung      : 20.05.2013
    '                    03.07.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressZahlungsKondition(sAdrNrGes As String, nZahlungsKondition As Integer, sUser As String, dtDate As Date) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' Same layout as UpdateAdressSonderFaktor: the condition is written unquoted as an
            ' integer, and both stamps get the same user and moment.
            sSQL = "UPDATE adrAdressen " & _
                   "SET ZahlungsKondition = " & nZahlungsKondition.ToString() & ", " & _
                   "DatumAenderung = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, " & _
                   "UserAenderung = '" & SQLReplace(sUser) & "', " & _
                   "DatumLetzterZugriff = #" & Format(dtDate, "MM") & "/" & Format(dtDate, "dd") & "/" & Format(dtDate, "yyyy") & " " & Format(dtDate, "HH:mm:ss") & "#, " & _
                   "UserLetzterZugriff = '" & SQLReplace(sUser) & "' " & _
                   "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Die Zahlungskondition der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
    '######################################################################################################
    ' ---------------------------------------------------------
    ' Name             : UpdateAdressGenerellerNachlass()
    ' Zweck            : Update für einen einzelnen generellen Nachlass
    '
    ' Eingabeparameter : sAdrNrGes = Adressnummer, dNachlass = Nachlass;
    '                    sAusgenommeneKostenarten,
    '                    sUserAenderung, sDatumAenderung,
    '                    sUserLetzterZugriff, sDatumLetzterZugriff
    '
    ' Ausgabeparameter :
    '
    ' Datum            : 18.02.2010
    ' Bearbeitung      : 18.02.2010
    '                    03.07.2013
    ' ---------------------------------------------------------
    Friend Function UpdateAdressGenerellerNachlass(sAdrNrGes As String, dNachlass As Double, sAusgenommeneKostenarten As String,
                                               sUserAenderung As String, sDatumAenderung As String,
                                               sUserLetzterZugriff As String, sDatumLetzterZugriff As String) As Boolean
        Dim sSQL As String

        Try
            dbAdressen.Begintrans()

            ' The discount goes through SQLReplace and is placed unquoted as a number, while the
            ' excluded cost types are placed inside quotes.
            sSQL = "UPDATE adrAdressen " & _
                   "SET GenerellerNachlASs = " & SQLReplace(dNachlass) & ", " & _
                   "AusgenommeneKostenarten = '" & SQLReplace(sAusgenommeneKostenarten) & "'"
            ' The change stamp is appended only when sDatumAenderung is non-empty. CDate parses it
            ' by the current culture, and an unparseable string throws, ending in RollBack and
            ' False. The clause starts with a comma so it can follow the SET list.
            If sDatumAenderung <> "" Then _
              sSQL = sSQL & ", DatumAenderung = #" & Format(CDate(sDatumAenderung), "MM") & "/" & Format(CDate(sDatumAenderung), "dd") & "/" & Format(CDate(sDatumAenderung), "yyyy") & " " & Format(CDate(sDatumAenderung), "HH:mm:ss") & "#, UserAenderung = '" & SQLReplace(sUserAenderung) & "' "
            ' The last-access stamp is handled the same way and independently of the change stamp,
            ' so either, both or neither may be written.
            If sDatumLetzterZugriff <> "" Then _
              sSQL = sSQL & ", DatumLetzterZugriff = #" & Format(CDate(sDatumLetzterZugriff), "MM") & "/" & Format(CDate(sDatumLetzterZugriff), "dd") & "/" & Format(CDate(sDatumLetzterZugriff), "yyyy") & " " & Format(CDate(sDatumLetzterZugriff), "HH:mm:ss") & "#, UserLetzterZugriff = '" & SQLReplace(sUserLetzterZugriff) & "' "
            ' The WHERE clause is appended last, after whichever optional clauses were added, so
            ' the whole statement still targets the one AdrNrGes.
            sSQL = sSQL & "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()
            Return True
        Catch loException As Exception

            dbAdressen.RollBack()
            ErrorLog(loException, "Der generelle NachlASs der Adresse '" & sAdrNrGes & "' konnte nicht geändert werden!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function
#End Region


End Class
