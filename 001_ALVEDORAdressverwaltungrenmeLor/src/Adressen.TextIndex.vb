' Builds Adresse objects from the rows of a database recordset and rebuilds the text search index
' (Textrecherche) for addresses. AdressDataFromRecordset copies columns into an Adresse, and reads
' more columns the wider the requested enuAddressRange is. The parameterless TextRecherche walks
' every address from a full-range query. It loads each address through AdressDataFromRecordset and
' hands it to TextRecherche(oAdresse), which deletes that address's search entries and writes new
' ones field by field. Both TextRecherche methods share the address database connection held in
' _addressService.SQL: each opens it only when it is Nothing and closes it only if it opened it,
' so the per-address call leaves the bulk call's connection open.
Option Strict On
Option Explicit On

Imports ALVEDOR.Basics.bnNETDbConn
Imports System.Windows.Forms
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETGrdSrv

Partial Public Class Adressen


#Region " Adressen Listen Funktionen"
    'Description: Private Funktion zum Auslesen einer Adresse aus einem übergebenen Recordset.
    'In: rs - Recorset; welches die Daten beinhaltet.
    '    oAdresse - Die Adresse welche übergeben wird.
    '    nAddressRange - Adressenumfang.
    'Out: True - Adressen wurden übertragen.
    '     False - Fehler beim Übertragen der Adressen.

    Private Function AdressDataFromRecordset(ByVal RS As clsConnRS, _
                                             ByRef oAdresse As Adresse, _
                                             ByVal nAddressRange As enuAddressRange) As Boolean

        ' Fills oAdresse from the current row of RS and never calls MoveNext, so the caller
        ' advances the cursor. Returns False only when a read or conversion throws outside the
        ' contact block, and the address may then be partly filled.
        Try

            ' oAdresse is ByRef, so a Nothing argument gets a new Adresse that the caller
            ' receives. An existing object is overwritten field by field, and any field not read
            ' for the chosen range keeps its earlier value.
            If oAdresse Is Nothing Then oAdresse = New Adresse(_addressService)

            With oAdresse
                .AddressNumberAlpha = CStr(RS.Field("AdrNrA"))
                .AddressNumberNumeric = CInt(RS.Field("AdrNrN"))
                .AdressArt = CInt(RS.Field("AdressArt"))

                ' AdrNrGesOnly stops after the two number parts and the address kind, and this
                ' path returns before Changed is reset at the end.
                If nAddressRange = Adressen.enuAddressRange.AdrNrGesOnly Then
                    Return True
                End If

                ' Only slot 0 of the salutation, location, bank and selection properties is filled
                ' from the row.
                With .Anrede(0)
                    .AnredeID = CInt(RS.Field("AnredeId"))
                    .Anrede = CStr(RS.Field("Anrede"))
                    .Status = CType(RS.Field("AnredeStatus"), Salutation.enuStatus)
                    .BriefAnredeID = CInt(RS.Field("AnredeBriefAnredeID"))
                End With

                .Vorname = CStr(RS.Field("Vorname"))
                .Name = CStr(RS.Field("Name"))
                .Zusatz = CStr(RS.Field("Zusatz"))
                .Strasse = CStr(RS.Field("Strasse"))
                .StrassePstf = CStr(RS.Field("StrassePstf"))

                With .Ort(0)
                    .OrtId = CInt(RS.Field("OrtId"))
                    .Land = CStr(RS.Field("Land"))
                    .PLZ = CStr(RS.Field("PLZ"))
                    .Ort = CStr(RS.Field("Ort"))
                    .Typ = CType(RS.Field("OrtTyp"), Location.LocationType)
                End With

                ' The post-box location is filled from its own Pstf columns in the same way as the
                ' street location above.
                With .OrtPstf(0)
                    .OrtId = CInt(RS.Field("OrtIdPstf"))
                    .Land = CStr(RS.Field("LandPstf"))
                    .PLZ = CStr(RS.Field("PLZPstf"))
                    .Ort = CStr(RS.Field("OrtPstf"))
                    .Typ = CType(RS.Field("OrtTypPstf"), Location.LocationType)
                End With

                .Longitude = CDbl(RS.Field("Longitude"))
                .Latitude = CDbl(RS.Field("Latitude"))
                .SperrVermerk = CInt(RS.Field("SperrVermerk"))
                .SperrVermerkText = CStr(RS.Field("SperrVermerkText"))
                .DebitKreditNr = CInt(RS.Field("DebitKreditNr"))
                .BenutzerFeld1 = CStr(RS.Field("BenutzerFeld1"))
                .BenutzerFeld2 = CStr(RS.Field("BenutzerFeld2"))
                .BenutzerFeld3 = CStr(RS.Field("BenutzerFeld3"))
                .BenutzerFeld4 = CStr(RS.Field("BenutzerFeld4"))
                .BenutzerFeld5 = CStr(RS.Field("BenutzerFeld5"))

                ' The extended block runs for every range except the one with numeric value 0 and
                ' AddressContacts. AddressInfoContacts and AddressFull both enter it.
                If CInt(nAddressRange) <> 0 And nAddressRange <> Adressen.enuAddressRange.AddressContacts Then
                    .Waehrung = CStr(RS.Field("Waehrung"))
                    .AbteilungsNr = CInt(RS.Field("AbteilungsNr"))
                    .UmsatzSteuerID = CStr(RS.Field("UmsatzSteuerID"))
                    .MwStPflicht = CBool(RS.Field("MwStPflicht"))
                    .EigeneKundenNr = CStr(RS.Field("EigeneKundenNr"))

                    With .Briefanrede(0)
                        .BriefAnredeID = CInt(RS.Field("BriefAnredeID"))
                        .BriefAnredeRaw = CStr(RS.Field("BriefAnrede"))
                        .Status = CType(RS.Field("BriefAnredeStatus"), LetterSalutation.enuStatus)
                        ' The letter salutation is derived after BriefAnredeRaw is stored and
                        ' receives the address being filled. At that point the name and salutation
                        ' fields above already hold this row's values.
                        .BriefAnrede = ReplaceBriefAnredeShortCut(.BriefAnredeRaw, oAdresse)
                    End With

                    With .Selekt1(0)
                        .SelektId = CInt(RS.Field("Selekt1ID"))
                        .SelektIndex = CInt(RS.Field("Selekt1Index"))
                        .Selekt = CStr(RS.Field("Selekt1"))
                    End With

                    With .Selekt2(0)
                        .SelektId = CInt(RS.Field("Selekt2ID"))
                        .SelektIndex = CInt(RS.Field("Selekt2Index"))
                        .Selekt = CStr(RS.Field("Selekt2"))
                    End With

                    .KreditLimit = CDbl(RS.Field("KreditLimit"))
                    .MahnSperre = CBool(RS.Field("MahnSperre"))
                    .KST = CStr(RS.Field("KST"))
                    .HinweisRtf = CStr(RS.Field("Hinweis"))
                    .KtoNr = CStr(RS.Field("KtoNr"))

                    ' An empty KtoNrN column is derived from the KtoNr text through GetNum
                    ' instead. Converting the empty string directly with CLng would throw and end
                    ' the whole read in the outer catch.
                    If CStr(RS.Field("KtoNrN")) = "" Then
                        .KtoNrN = CLng(_addressService.SQL.GetNum(.KtoNr))
                    Else
                        .KtoNrN = CLng(RS.Field("KtoNrN"))
                    End If
                    .IBAN = CStr(RS.Field("IBAN"))

                    With .Bank(0)
                        .BankID = CInt(RS.Field("BankID"))
                        .Bank = CStr(RS.Field("Bank"))
                        .BLZ = CStr(RS.Field("BLZ"))
                        .BLZN = CInt(RS.Field("BLZN"))
                        .BIC = CStr(RS.Field("BIC"))
                    End With

                    .RechnungsMail = CStr(RS.Field("RechnungsMail"))

                    ' Info text, discount, cost-type exclusions and payment condition are read
                    ' only for AddressFull.
                    If nAddressRange = enuAddressRange.AddressFull Then
                        .InfoText = CStr(RS.Field("InfoText"))
                        .SonderFaktor = CInt(RS.Field("SonderFaktor"))
                        .GenerellerNachlass = CDbl(RS.Field("GenerellerNachlass"))
                        .AusgenommeneKostenarten = CStr(RS.Field("AusgenommeneKostenarten"))
                        .ZahlungsKondition = CInt(RS.Field("ZahlungsKondition"))

                        ' FibuStatus codes 0, 1 and 2 map to unchanged, new and changed. Any other
                        ' code leaves the property as it was before the call.
                        Select Case CInt(RS.Field("FibuStatus"))
                            Case 0
                                .FibuStatus = Adresse.enuFibuStatus.fibuUnchanged
                            Case 1
                                .FibuStatus = Adresse.enuFibuStatus.fibuNew
                            Case 2
                                .FibuStatus = Adresse.enuFibuStatus.fibuChanged
                        End Select
                    End If
                End If

                ' Contact resolution has its own handler. A failure here is logged with a warning
                ' icon asking the user to re-save the address, the read then continues, and the
                ' method can still return True.
                Try
                    If nAddressRange = enuAddressRange.AddressContacts Or _
                       nAddressRange = enuAddressRange.AddressInfoContacts Or _
                       nAddressRange = enuAddressRange.AddressFull Then

                        ' Kontakte is looked up for this address before the three main contact
                        ' slots are resolved against it by id.
                        .Kontakte.Find(.AddressNumberCombined)

                        ' Each slot is reset with NewKontakt first, so a stored id below 0 leaves
                        ' the slot as that reset left it.
                        .Kontakt1.NewKontakt(0)

                        Dim nId As Integer = CInt(RS.Field("Kontakt1"))

                        ' IndexFromId turns the stored contact id into a position in Kontakte. Any
                        ' exception from this lookup lands in the handler below rather than
                        ' failing the read.
                        If nId > -1 Then .Kontakt1(0) = .Kontakte(.Kontakte.IndexFromId(nId))

                        .Kontakt2.NewKontakt(0)

                        nId = CInt(RS.Field("Kontakt2"))

                        If nId > -1 Then .Kontakt2(0) = .Kontakte(.Kontakte.IndexFromId(nId))

                        .Kontakt3.NewKontakt(0)

                        nId = CInt(RS.Field("Kontakt3"))

                        If nId > -1 Then .Kontakt3(0) = .Kontakte(.Kontakte.IndexFromId(nId))


                    End If
                Catch ex As Exception
                    ErrorLog(ex, "Bitte Prüfen Sie die Hauptkontakte der Adresse '" & oAdresse.AddressNumberCombined & "' und speichern Sie diese Adresse erneut ab!", _
                             modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)
                End Try

                ' Audit and sync columns are read for every range that gets past the AdrNrGesOnly
                ' exit.
                .DatumErfasst = CStr(RS.Field("DatumErfasst"))
                .DatumÄnderung = CStr(RS.Field("DatumAenderung"))
                .DatumLetzterZugriff = CStr(RS.Field("DatumLetzterZugriff"))
                .UserErfasst = CStr(RS.Field("UserErfasst"))
                .UserÄnderung = CStr(RS.Field("UserAenderung"))
                .UserLetzterZugriff = CStr(RS.Field("UserLetzterZugriff"))
                .SyncDate = CStr(RS.Field("SyncDate"))

                ' Cleared last, so the loaded address starts out unmodified whatever the
                ' assignments above did to the flag.
                .Changed = False

            End With

            Return True

        Catch ex As Exception
            ' Logs with an error icon and returns False. The bulk rebuild then reports the row by
            ' its raw number columns.
            ErrorLog(ex, "Fehler beim Auslesen der Adressdaten der Adresse '" & oAdresse.AddressNumberCombined & "' aus dem RecordSet!", _
                     modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        End Try

    End Function

#End Region


#Region " Zusätzliche Funktionen zur archivierung neuer Felder"

    ''' <summary>
    ''' Reads only the payment condition of the current row into the already loaded entry
    ''' m_Adressen(nIndex). Any exception from the indexer or the conversion is logged and gives
    ''' False.
    ''' </summary>
    Private Function ZahlungsKonditionDataFromRecordset(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean
        Try
            m_Adressen(nIndex).ZahlungsKondition = CInt(RS.Field("ZahlungsKondition"))
            Return True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Auslesen der Zahlungskondition aus dem RecordSet!", _
                     modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        End Try
    End Function

#End Region

#Region " Textrecherche"

    'Description: Textrecherche für alle Adressen neu erstellen.

    Public Function TextRecherche() As Boolean

        ' Rebuilds the search entries of every address. bOffen is True when the address database
        ' was already open on entry; in that case this method leaves connection and recordset to
        ' the caller, and otherwise it disposes them on each exit path.
        Dim bOffen As Boolean
        ' Collects the quoted, comma-separated numbers of failed addresses for a single message at
        ' the end. For example, it reads "'A1', 'B2'" after two failures.
        Dim sResult As String = ""
        Dim oGrdSrv As clsBnNETGrdSrv = Nothing

        Try

            'Datenbank Adresse offen stellen
            If _addressService.SQL.dbAdressen Is Nothing Then
                ' If opening the database fails, the method returns False before querying
                ' anything.
                If Not (_addressService.SQL.dbOpenAdress()) Then Return False
            Else
                bOffen = True
            End If

            'alle Bezeichnungen einlesen
            _addressService.SQL.QueryAdressen(enuAddressRange.AddressFull)

            ' RecordCount bounds the loop. The recordset advances exactly once per iteration, so
            ' loop index i corresponds to the i-th record.
            Dim nCount As Integer = _addressService.SQL.rsAdressen.RecordCount

            ' With no addresses the method succeeds without writing the TextRechOk flag below.
            If nCount = 0 Then

                If Not bOffen Then
                    _addressService.SQL.rsAdressen.Dispose()
                    _addressService.SQL.dbAdressen.Dispose()
                    _addressService.SQL.rsAdressen = Nothing
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return True
            End If

            Dim oAdresse As Adresse

            For i As Integer = 0 To nCount - 1
                ' A fresh Adresse per row keeps one address's values out of the next, because
                ' AdressDataFromRecordset only overwrites the columns it reads.
                oAdresse = New Adresse(_addressService)

                ' A row that cannot be read is reported by its raw AdrNrA and AdrNrN columns,
                ' concatenated, so "K" and 12 give 'K12'. No progress events are raised for such a
                ' row.
                If Not (AdressDataFromRecordset(_addressService.SQL.rsAdressen, oAdresse, enuAddressRange.AddressFull)) Then
                    If sResult = "" Then
                        sResult = sResult & "'" & CStr(_addressService.SQL.rsAdressen.Field("AdrNrA")) & CStr(_addressService.SQL.rsAdressen.Field("AdrNrN")) & "'"
                    Else
                        sResult = sResult & ", " & "'" & CStr(_addressService.SQL.rsAdressen.Field("AdrNrA")) & CStr(_addressService.SQL.rsAdressen.Field("AdrNrN")) & "'"
                    End If
                Else
                    ' The progress events carry the 1-based position and the total, for example 3
                    ' and 120 for the third of 120 rows.
                    RaiseEvent TextRechCreating(oAdresse.AddressNumberCombined, i + 1, nCount)

                    ' The per-address rebuild finds dbAdressen already open here, so it neither
                    ' opens nor closes the connection during this loop.
                    If Not (TextRecherche(oAdresse)) Then
                        If sResult = "" Then
                            sResult = sResult & "'" & oAdresse.AddressNumberCombined & "'"
                        Else
                            sResult = sResult & ", " & "'" & oAdresse.AddressNumberCombined & "'"
                        End If
                    End If

                    RaiseEvent TextRechCreated(oAdresse.AddressNumberCombined, i + 1, nCount)
                End If

                ' MoveNext also runs for rows that failed, so one bad row does not stop the loop
                ' from reaching the rest.
                _addressService.SQL.rsAdressen.MoveNext(1)
            Next i

            ' The summary message appears only when nErrorMessageType is nonzero. Otherwise only
            ' the individual log entries record the failures.
            If sResult <> "" Then If AddressServer.nErrorMessageType <> 0 Then MessageBox.Show("Bei den Adressen " & sResult & " sind Fehler beim Erstellen der Textrecherche aufgetreten." & vbCrLf &
                                "Sie können die Textrecherche für diese Adressen in der Adressverwaltung über den Eintrag Textrecherche im Menü Bearbeiten neu erstellen.",
                                APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            ' Disposes and clears recordset and connection only when this method opened them.
            If Not bOffen Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            ' TextRechOk is written as a toggle set to "1" once the loop has finished, including
            ' when sResult lists failed addresses.
            oGrdSrv = New clsBnNETGrdSrv
            oGrdSrv.init(clsBnNETInit.AppPath, clsBnNETInit.LoginInfo, clsBnNETInit.EigeneGrundDaten, "")
            oGrdSrv.Schreiben("TextRechOk", enumFeldtyp.kToggle, "1")
            oGrdSrv.Dispose()
            oGrdSrv = Nothing

            Return True

        Catch ex As Exception
            ' Releases the settings object, then disposes whichever of recordset and connection
            ' exist, provided this method opened the connection. The null checks matter because
            ' the exception may occur before either was created.
            If oGrdSrv IsNot Nothing Then oGrdSrv.Dispose()
            ErrorLog(ex, "Fehler beim Erstellen der Textrecherche!", _
                     modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)

            If Not bOffen Then
                If Not (_addressService.SQL.rsAdressen Is Nothing) Then _addressService.SQL.rsAdressen.Dispose()
                If Not (_addressService.SQL.dbAdressen Is Nothing) Then _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds one address's entries: it deletes the old ones, prepares the insert recordset, then
    ''' indexes the numbers, names, places, selections, note, tax and bank data, block text, user
    ''' fields and contacts. It stops at the first failing step with False, so the old entries are
    ''' already gone and only those written so far remain.
    ''' </summary>
    Public Function TextRecherche(ByVal oAdresse As Adresse) As Boolean

        ' Same ownership flag as in the bulk method: True means the connection came open from the
        ' caller and must stay open.
        Dim bOffen As Boolean
        ' Names the current step for the error log. For example, it holds "Ort in Textrecherche
        ' übernehmen" if indexing the town throws.
        Dim sWhere As String = ""

        Try

            'Datenbank Adresse offen stellen
            If _addressService.SQL.dbAdressen Is Nothing Then
                If Not (_addressService.SQL.dbOpenAdress()) Then Return False
            Else
                bOffen = True
            End If

            'Alle Einträge zur Adresse löschen
            sWhere = "Alle Einträge zur Adresse aus der Textrecherche löschen"

            ' Deletion comes before any insert, so values that changed or became empty leave no
            ' old words behind. If the delete fails, the connection is closed here when this call
            ' opened it.
            If Not (_addressService.SQL.DeleteTextRech(oAdresse.AddressNumberCombined)) Then
                If Not bOffen Then
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            End If

            ' Its result, rsTextRechForInsert, is cleared again in Finally when this call owns the
            ' connection.
            If Not (_addressService.SQL.QueryTextRechForInsert("", "")) Then Return False

            sWhere = "Textrecherche neu Erstellen"

            With oAdresse

                'AdressNr in Text übernehmen
                sWhere = "AdrNrGes in Textrecherche übernehmen"
                ' The combined number goes through TextRech like the other fields. It is then also
                ' inserted as one whole word if TextRechWordExists does not already find it for
                ' this address.
                If Not TextRech(.AddressNumberCombined, .AddressNumberCombined, True) Then Return False

                If Not TextRechWordExists(.AddressNumberCombined, .AddressNumberCombined) Then
                    If Not (_addressService.SQL.InsertTextRech(.AddressNumberCombined, .AddressNumberCombined)) Then
                        Return False
                    End If
                End If

                sWhere = "adrnra in Textrecherche übernehmen"
                ' The alphabetic number part is inserted as a whole word, again only when it is
                ' not already present for this address.
                If Not TextRechWordExists(.AddressNumberAlpha, .AddressNumberCombined) Then
                    If Not (_addressService.SQL.InsertTextRech(.AddressNumberAlpha, .AddressNumberCombined)) Then
                        Return False
                    End If
                End If

                'Name in Text übernehmen
                sWhere = "Name in Textrecherche übernehmen"
                ' The third TextRech argument is True for free-text fields such as name, street,
                ' town, selections, note and user fields. It is False for codes and numbers such
                ' as first name, PLZ, tax id, account, bank and block text.
                If Not TextRech(.AddressNumberCombined, .Name, True) Then Return False

                'Vorname in Text übernehmen
                sWhere = "Vorname in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Vorname, False) Then Return False

                'Zusatz in Text übernehmen
                sWhere = "Zusatz in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Zusatz, True) Then Return False

                'Strasse in Text übernehmen
                sWhere = "Strasse in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Strasse, True) Then Return False

                'Postfach in Text übernehmen
                sWhere = "Postfach in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .StrassePstf, True) Then Return False

                'PLZ in Text übernehmen
                sWhere = "PLZ in Textrecherche übernehmen"
                ' The postal codes of both the street location and the post-box location are
                ' indexed, each read from slot 0.
                If Not TextRech(.AddressNumberCombined, .Ort(0).PLZ, False) Then Return False

                'PLZ zum Postfach in Text übernehmen
                sWhere = "PLZ zum Postfach in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .OrtPstf(0).PLZ, False) Then Return False

                'Ort in Text übernehmen
                sWhere = "Ort in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Ort(0).Ort, True) Then Return False

                'Ort zum Postfach in Text übernehmen
                sWhere = "Ort zum Postfach in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .OrtPstf(0).Ort, True) Then Return False

                'Selekt1 in Text übernehmen
                sWhere = "Selekt1 in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Selekt1(0).Selekt, True) Then Return False

                'Selekt2 in Text übernehmen
                sWhere = "Selekt2 in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .Selekt2(0).Selekt, True) Then Return False

                'Hinweis in Text übernehmen
                sWhere = "Hinweis in Textrecherche übernehmen"

                Dim sHinweis As String

                ' Hinweis is read in its own handler. If reading it throws, the raw HinweisRtf
                ' text is indexed instead, so a failing Hinweis read does not abort the rebuild.
                Try

                    sHinweis = .Hinweis

                Catch ex As Exception

                    sHinweis = .HinweisRtf

                End Try

                If Not TextRech(.AddressNumberCombined, sHinweis, True) Then Return False

                'UmsSteuerId in Text übernehmen
                sWhere = "UmsatzSteuerId in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .UmsatzSteuerID, False) Then Return False

                'Debitoren/Kreditoren in Text übernehmen
                If .DebitKreditNr > 0 Then
                    ' Only positive debtor/creditor numbers are indexed, so 0 adds no entry while
                    ' 1500 is indexed as the text "1500".
                    sWhere = "Debitoren-/KreditorenNr in Textrecherche übernehmen"
                    If Not TextRech(.AddressNumberCombined, .DebitKreditNr.ToString, False) Then Return False

                End If

                'EigeneKundenNr in Text übernehmen
                sWhere = "EigeneKundenNr in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .EigeneKundenNr, False) Then Return False

                'KST in Text übernehmen
                sWhere = "KST in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .KST, False) Then Return False

                'KtoNr in Text übernehmen
                sWhere = "KtoNr in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .KtoNr, False) Then Return False

                'BLZ in Text übernehmen
                sWhere = "BLZ in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .Bank(0).BLZ, False) Then Return False

                'Bank in Text übernehmen
                sWhere = "Bank in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .Bank(0).Bank, False) Then Return False

                'Sperrvermerk in Text übernehmen
                sWhere = "Sperrvermerk in Textrecherche übernehmen"
                If Not TextRech(.AddressNumberCombined, .SperrVermerkText, False) Then Return False

                'Benutzerfeld1 in Text übernehmen
                sWhere = "Benutzerfeld1 in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .BenutzerFeld1, True) Then Return False

                'Benutzerfeld2 in Text übernehmen
                sWhere = "Benutzerfeld2 in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .BenutzerFeld2, True) Then Return False

                'Benutzerfeld3 in Text übernehmen
                sWhere = "Benutzerfeld3 in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .BenutzerFeld3, True) Then Return False

                'Benutzerfeld4 in Text übernehmen
                sWhere = "Benutzerfeld4 in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .BenutzerFeld4, True) Then Return False

                'Benutzerfeld5 in Text übernehmen
                sWhere = "Benutzerfeld5 in Textrecherche übernehmen"

                If Not TextRech(.AddressNumberCombined, .BenutzerFeld5, True) Then Return False

                'Kontakte abspeichern
                sWhere = "Kontakte in Textrecherche speichern"

                ' Each contact of the address adds its name and its contact value, both as free
                ' text.
                For i As Integer = 0 To .Kontakte.Count - 1
                    With .Kontakte(i)
                        If Not TextRech(oAdresse.AddressNumberCombined, .Name, True) Then Return False

                        If Not TextRech(oAdresse.AddressNumberCombined, .Kontakt, True) Then Return False

                        'Zusätzliche Tel-Nr. (Tel-Nr-N, Fax-Nr-N, Mobil-Nr-N) abspeichern
                        If .KontaktArt = Contact.enuKontaktArt.Telefon Or _
                           .KontaktArt = Contact.enuKontaktArt.Fax Or _
                           .KontaktArt = Contact.enuKontaktArt.Mobil Then

                            ' Phone, fax and mobile contacts also add their GetNum form, which is
                            ' skipped when it comes back empty.
                            Dim sKontaktN As String = _addressService.SQL.GetNum(.Kontakt)

                            If sKontaktN <> "" Then
                                If Not TextRech(oAdresse.AddressNumberCombined, sKontaktN, False) Then Return False
                            End If
                        End If
                    End With
                Next i

            End With

            Return True

        Catch ex As Exception
            ' The log names the address and the step from sWhere, for example "KST in
            ' Textrecherche übernehmen" if that call throws.
            ErrorLog(ex, "Fehler beim Erstellen der Textrecherche zur Adresse '" & oAdresse.AddressNumberCombined & "'!" & vbCrLf & "Bei: '" & sWhere & "'", _
                     modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        Finally
            ' Runs on every exit, including the early Return False paths. When this call opened
            ' the connection, it clears rsTextRechForInsert and closes the database; after a
            ' failed delete the connection is already Nothing, so the null check skips a second
            ' close. When the bulk method owns the connection, rsTextRechForInsert stays set until
            ' the next address queries it again.
            If Not bOffen Then
                _addressService.SQL.rsTextRechForInsert = Nothing

                If Not (bOffen) Then
                    If Not (_addressService.SQL.dbAdressen Is Nothing) Then _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
            End If
        End Try
    End Function

#End Region


End Class
