' Rebuilds an Adresse from a serialized string, narrows the loaded address list by wildcard
' patterns, saves an address's info text to the database, and fills the address array from a
' recordset. DeSerialize reads a version token and three field sections, then copies each field by
' position into a new Adresse. AdresseEinschraenken and SaveInfoText both work on the shared
' m_Adressen array and m_nCount, which AdressDataFromRecordset fills. SaveInfoText and
' AdressDataFromRecordset use the SQL connection and recordset held by _addressService.
Imports System.Text.RegularExpressions
Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit

Partial Public Class Adressen

    '++ Lokale Felder (Adresse)    
    '-- Lokale Felder

    '++ Serialize/De-Serialize
    Public Function DeSerialize(ByVal sSerialized As String) As Adresse
        ' Default version values; both are overwritten as soon as the first token of the input is
        ' read.
        Const c_sDEFAULT_VERSION As String = "V1.0"
        Const c_dDEFAULT_VERSION As Double = 1

        Dim sAllDaten As String() = Nothing
        ' The new address uses the same _addressService as this collection, and every field below
        ' is copied into it.
        Dim oAdresse As New Adresse(_addressService)

        Dim sAdresse As String()
        Dim sAdrSub As String()
        Dim sAdrSubText As String()
        Dim nSub As Integer

        ' "||" separates fields within a section, and "|~|" separates the version token and the
        ' three sections.
        Dim sArray As String = "||"
        Dim sVariant As String = "|~|"
        Dim nIndex As Integer

        Dim sVersion As String = c_sDEFAULT_VERSION
        Dim dVersion As Double = c_dDEFAULT_VERSION

        'Version auslesen
        sAllDaten = Split(sSerialized, sVariant)
        ' If the input has fewer than four "|~|"-separated parts, the reads of indexes 1 to 3
        ' below throw IndexOutOfRangeException.
        sVersion = sAllDaten(0)
        ' Drops the first character and parses the rest. For example, "V1.0" becomes "1.0", and
        ' Val turns that into 1.
        dVersion = CDbl(Val(Right(sVersion, sVersion.Length - 1)))

        'Daten auseinanderbrechen
        sAdresse = Split(sAllDaten(1), sArray)
        sAdrSub = Split(sAllDaten(2), sArray)
        sAdrSubText = Split(sAllDaten(3), sArray)

        '++ Adresse zusammensetzen
        With oAdresse
            ' Fields are purely positional: nIndex moves forward by one per field, so this read
            ' order must match the order the fields were written in.
            nIndex = 0

            .AdressArt = sAdresse(nIndex)
            nIndex += 1
            ' The second increment skips one field of the address section without assigning it.
            nIndex += 1

            .AddressNumberAlpha = sAdresse(nIndex)
            nIndex += 1
            .AddressNumberNumeric = sAdresse(nIndex)
            nIndex += 1

            ' NewAnrede creates entry 0, which the next four fields fill. Ort, OrtPstf,
            ' Briefanrede, the Selekts, Bank and the Kontakt objects below follow the same
            ' create-then-fill pattern.
            .Anrede.NewAnrede()
            .Anrede(0).AnredeID = sAdresse(nIndex)
            nIndex += 1
            .Anrede(0).Anrede = sAdresse(nIndex)
            nIndex += 1
            ' The text is converted to the enum's underlying number, so a non-numeric value here
            ' throws InvalidCastException.
            .Anrede(0).Status = CType(sAdresse(nIndex), Salutation.enuStatus)
            nIndex += 1
            .Anrede(0).BriefAnredeID = sAdresse(nIndex)
            nIndex += 1

            .Vorname = sAdresse(nIndex)
            nIndex += 1
            .Name = sAdresse(nIndex)
            nIndex += 1
            .Zusatz = sAdresse(nIndex)
            nIndex += 1
            .Strasse = sAdresse(nIndex)
            nIndex += 1
            .StrassePstf = sAdresse(nIndex)
            nIndex += 1

            .Ort.NewOrt()
            .Ort(0).OrtId = sAdresse(nIndex)
            nIndex += 1
            .Ort(0).Land = sAdresse(nIndex)
            nIndex += 1
            .Ort(0).PLZ = sAdresse(nIndex)
            nIndex += 1
            .Ort(0).Ort = sAdresse(nIndex)
            nIndex += 1
            .Ort(0).Typ = CType(sAdresse(nIndex), Location.LocationType)
            nIndex += 1

            .OrtPstf.NewOrt()
            .OrtPstf(0).OrtId = sAdresse(nIndex)
            nIndex += 1
            .OrtPstf(0).Land = sAdresse(nIndex)
            nIndex += 1
            .OrtPstf(0).PLZ = sAdresse(nIndex)
            nIndex += 1
            .OrtPstf(0).Ort = sAdresse(nIndex)
            nIndex += 1
            .OrtPstf(0).Typ = CType(sAdresse(nIndex), Location.LocationType)
            nIndex += 1

            .DatumErfasst = sAdresse(nIndex)
            nIndex += 1
            .UserErfasst = sAdresse(nIndex)
            nIndex += 1
            .DatumÄnderung = sAdresse(nIndex)
            nIndex += 1
            .UserÄnderung = sAdresse(nIndex)
            nIndex += 1
            .DatumLetzterZugriff = sAdresse(nIndex)
            nIndex += 1
            .UserLetzterZugriff = sAdresse(nIndex)
            nIndex += 1
        End With
        '-- ++ Adresse zusammensetzen

        '++ AdressSubXX zusammensetzen
        nIndex = 0
        With oAdresse

            .SperrVermerk = sAdrSub(nIndex)
            nIndex += 1
            .SperrVermerkText = sAdrSub(nIndex)
            nIndex += 1
            .UmsatzSteuerID = sAdrSub(nIndex)
            nIndex += 1
            .MwStPflicht = sAdrSub(nIndex)
            nIndex += 1
            .DebitKreditNr = sAdrSub(nIndex)
            nIndex += 1
            .EigeneKundenNr = sAdrSub(nIndex)
            nIndex += 1

            .Briefanrede.NewBriefAnrede()
            .Briefanrede(0).BriefAnredeID = sAdrSub(nIndex)
            nIndex += 1
            .Briefanrede(0).BriefAnrede = sAdrSub(nIndex)
            nIndex += 1
            .Briefanrede(0).Status = CType(sAdrSub(nIndex), LetterSalutation.enuStatus)
            nIndex += 1

            ' Each Selekt entry is created with its own enum index, and then SelektIndex is
            ' overwritten from the serialized field.
            .Selekt1.NewSelekt(Selekts.enuSelektIndex.Selekt1)
            .Selekt1(0).SelektId = sAdrSub(nIndex)
            nIndex += 1
            .Selekt1(0).Selekt = sAdrSub(nIndex)
            nIndex += 1
            .Selekt1(0).SelektIndex = sAdrSub(nIndex)
            nIndex += 1

            .Selekt2.NewSelekt(Selekts.enuSelektIndex.Selekt2)
            .Selekt2(0).SelektId = sAdrSub(nIndex)
            nIndex += 1
            .Selekt2(0).Selekt = sAdrSub(nIndex)
            nIndex += 1
            .Selekt2(0).SelektIndex = sAdrSub(nIndex)
            nIndex += 1

            .KreditLimit = sAdrSub(nIndex)
            nIndex += 1
            .MahnSperre = sAdrSub(nIndex)
            nIndex += 1
            .KST = sAdrSub(nIndex)
            nIndex += 1
            .Hinweis = sAdrSub(nIndex)
            nIndex += 1
            .KtoNr = sAdrSub(nIndex)
            nIndex += 1

            .Bank.NewBank()
            .Bank(0).BankID = sAdrSub(nIndex)
            nIndex += 1
            .Bank(0).BLZ = sAdrSub(nIndex)
            nIndex += 1
            .Bank(0).Bank = sAdrSub(nIndex)
            nIndex += 1

            .Waehrung = sAdrSub(nIndex)
            nIndex += 1
        End With
        '-- ++ AdressSubXX zusammensetzen

        '++ AdressSubXXX zusammensetzen
        nIndex = 0
        With oAdresse

            .BenutzerFeld1 = sAdrSubText(nIndex)
            nIndex += 1
            .BenutzerFeld2 = sAdrSubText(nIndex)
            nIndex += 1
            .BenutzerFeld3 = sAdrSubText(nIndex)
            nIndex += 1
            .BenutzerFeld4 = sAdrSubText(nIndex)
            nIndex += 1
            .BenutzerFeld5 = sAdrSubText(nIndex)
            nIndex += 1
            .InfoText = sAdrSubText(nIndex)
            nIndex += 1
            .SonderFaktor = sAdrSubText(nIndex)
            nIndex += 1
            .GenerellerNachlass = sAdrSubText(nIndex)
            nIndex += 1
            .ZahlungsKondition = sAdrSubText(nIndex)
            nIndex += 1
            .FibuStatus = CType(sAdrSubText(nIndex), Adresse.enuFibuStatus)
            nIndex += 1

            '++ Wichtige Links
            'KontaktID=0
            .Kontakt1.NewKontakt(0)
            .Kontakt1(0).KontaktID = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).AdrNrGes = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).Name = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).Kontakt = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).TelNrN = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).Bemerkung = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt1(0).KontaktArt = CType(sAdrSubText(nIndex), 
                                            ALVEDOR.Adressverwaltung.renmeLor.Contact.enuKontaktArt)
            nIndex += 1

            'KontaktID=1
            .Kontakt2.NewKontakt(0)
            .Kontakt2(0).KontaktID = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).AdrNrGes = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).Name = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).Kontakt = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).TelNrN = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).Bemerkung = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt2(0).KontaktArt = CType(sAdrSubText(nIndex), 
                                            ALVEDOR.Adressverwaltung.renmeLor.Contact.enuKontaktArt)
            nIndex += 1

            'KontaktID=2
            .Kontakt3.NewKontakt(0)
            .Kontakt3(0).KontaktID = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).AdrNrGes = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).Name = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).Kontakt = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).TelNrN = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).Bemerkung = sAdrSubText(nIndex)
            nIndex += 1
            .Kontakt3(0).KontaktArt = CType(sAdrSubText(nIndex),
                                             ALVEDOR.Adressverwaltung.renmeLor.Contact.enuKontaktArt)
            nIndex += 1
            '-- ++ Wichtige Links

            '++ Weitere Links
            nIndex += 42
            ' Implicit string-to-Integer conversion. A count of 0 or less means the loop below
            ' does not run.
            Dim nUBound As Integer = sAdrSubText(nIndex)
            nIndex += 1
            ' Each further contact takes seven fields, so a count of 2 reads 14 fields after the
            ' count field.
            For nSub = 0 To nUBound - 1
                .Kontakte.NewKontakt(nSub)
                .Kontakte(nSub).KontaktID = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).AdrNrGes = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).Name = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).Kontakt = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).TelNrN = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).Bemerkung = sAdrSubText(nIndex)
                nIndex += 1
                .Kontakte(nSub).KontaktArt = CType(sAdrSubText(nIndex), 
                                            ALVEDOR.Adressverwaltung.renmeLor.Contact.enuKontaktArt)
                nIndex += 1
            Next
            '-- ++ Weitere Links
        End With
        '-- ++ AdressSubXXX zusammensetzen

        Return oAdresse
    End Function
    '-- Serialize/De-Serialize

    Public Function AdresseEinschraenken(ByVal sAdressEinschraenkung As String) As Boolean
        ' Collects the matching addresses. It stays Nothing if nothing matches.
        Dim oNew As Adresse()
        Dim nNew As Integer = 0

        Dim sTempAdrEinschr As String
        Dim sAdrText As String
        ' A comma-separated list of patterns. An address is kept if any one of them matches.
        Dim sAdrEinschr() As String = sAdressEinschraenkung.Split(",")
        Dim nEinschraenkung As Integer
        Dim nAdresse As Integer

        'Einschränkungsstring vorbereiten
        For nEinschraenkung = 0 To sAdrEinschr.GetUpperBound(0)
            'Wildcardeinschränkung vorbereiten
            If Not (sAdrEinschr(nEinschraenkung).StartsWith("*") Or sAdrEinschr(nEinschraenkung).StartsWith("?")) Then
                sAdrEinschr(nEinschraenkung) = "^" & sAdrEinschr(nEinschraenkung)
            End If
            sAdrEinschr(nEinschraenkung) = Replace(Replace(sAdrEinschr(nEinschraenkung), "?", "."), "*", ".+")

            'SQL Wildcards*/% // _/?
            If Not (sAdrEinschr(nEinschraenkung).StartsWith("%") Or sAdrEinschr(nEinschraenkung).StartsWith("_")) Then
                sAdrEinschr(nEinschraenkung) = "^" & sAdrEinschr(nEinschraenkung)
            End If
            sAdrEinschr(nEinschraenkung) = Replace(Replace(sAdrEinschr(nEinschraenkung), "_", "."), "%", ".+")
        Next

        'Addressen bei PreBtn bereits auf Sekretärin eingeschränkt
        For nAdresse = 0 To m_nCount - 1
            ' bSolteriaUser decides whether Selekt2 or Selekt1 is matched.
            If _addressService.bSolteriaUser Then
                sAdrText = m_Adressen(nAdresse).Selekt2(0).Selekt.ToUpper
            Else
                sAdrText = m_Adressen(nAdresse).Selekt1(0).Selekt.ToUpper
            End If

            For nEinschraenkung = 0 To sAdrEinschr.GetUpperBound(0)
                sTempAdrEinschr = sAdrEinschr(nEinschraenkung).ToUpper
                If Regex.IsMatch(sAdrText, sTempAdrEinschr) Then
                    ' The array grows by one slot per kept address, and the original order is
                    ' preserved.
                    ReDim Preserve oNew(nNew)
                    oNew(nNew) = m_Adressen(nAdresse)
                    nNew += 1
                    ' Stops after the first matching pattern, so each address is added at most
                    ' once.
                    Exit For
                End If
            Next
        Next

        ' Replaces the list in place. With no match, m_Adressen becomes Nothing and m_nCount
        ' becomes 0.
        m_Adressen = oNew
        m_nCount = nNew
        Return True
    End Function

    ''' <summary>
    ''' nAdressIndex must be a valid index into m_Adressen. The in-memory InfoText changes only
    ''' after the database update reports success.
    ''' </summary>
    Public Function SaveInfoText(ByVal nAdressIndex As Integer, ByVal sInfoText As String, ByVal sUser As String, ByVal dtDate As Date) As Boolean
        ' Records whether the connection was already open, so that only a connection opened here
        ' is closed again.
        Dim bWasOpen As Boolean
        Dim bEnd As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            ' Opens the connection when there is none. If opening fails, the reference is cleared
            ' and the method returns False.
            If _addressService.SQL.dbOpenAdress = False Then
                _addressService.SQL.dbAdressen = Nothing
                Return False
            End If
        Else
            bWasOpen = True
        End If

        ' Loads the full record for the address. On failure, the recordset is released, a
        ' connection opened here is closed, and False is returned.
        If _addressService.SQL.QueryAdresse(m_Adressen(nAdressIndex).AddressNumberCombined, Adressen.enuAddressRange.AddressFull) = False Then
            _addressService.SQL.rsAdresse = Nothing

            If Not bWasOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False
        End If

        'Infotext speichern
        bEnd = _addressService.SQL.UpdateInfoText(m_Adressen(nAdressIndex).AddressNumberCombined, sInfoText, sUser, dtDate)

        'Instanziierung Infotext
        If bEnd Then
            m_Adressen(nAdressIndex).InfoText = sInfoText

            ' Whether the update succeeds or fails, the recordset is released, and the connection
            ' is closed only if this method opened it.
            _addressService.SQL.rsAdresse = Nothing
            If Not bWasOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return True
        Else
            _addressService.SQL.rsAdresse = Nothing
            If Not bWasOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False
        End If

    End Function

    '++ Array befüllen (privat/intern)
    Private Function AdressDataFromRecordset(ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS, ByVal nIndex As Integer, ByVal nAddressRange As enuAddressRange) As Boolean
        ' Delegates to the full overload with duplicate checking turned off.
        Return AdressDataFromRecordset(RS, nIndex, False, nAddressRange)
    End Function

    ''' <summary>
    ''' There are four modes. RS Nothing resets the list. nIndex -1 without the check resizes to the
    ''' record count and fills slot i from record i. nIndex -1 with the check appends only records
    ''' whose AdrNrGes is not yet in the array. Any other nIndex fills just that slot from the
    ''' current record.
    ''' </summary>
    Private Function AdressDataFromRecordset(ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS, ByVal nIndex As Integer, _
                                             ByVal bDuplexCheck As Boolean, ByVal nAddressRange As enuAddressRange) As Boolean
        Dim nVon As Integer
        Dim nBis As Integer
        Dim i As Integer
        Dim j As Integer
        Dim bFound As Boolean
        Dim n As Integer

        Try
            'Reset (Ggf. zurücknehmen...)
            If RS Is Nothing Then
                ' A reset clears the count and lets NewAdresse rebuild the array, then returns
                ' True without reading anything.
                m_nCount = 0
                NewAdresse()

                Return True
            End If

            If nIndex = -1 Then
                If bDuplexCheck = False Then
                    'Fahne auslesen, Index auf! 
                    m_nCount = RS.RecordCount

                    ' Sizes the array to the record count while keeping existing entries. With
                    ' zero records this gives an empty array and the loop does not run.
                    ReDim Preserve m_Adressen(m_nCount - 1)
                    nVon = 0
                    nBis = m_nCount - 1
                Else
                    nVon = 0
                    ' In duplicate mode the array is not resized up front. Slots are appended one
                    ' by one below, so m_nCount can end up lower than the record count.
                    nBis = RS.RecordCount - 1
                End If
            Else
                nVon = nIndex
                nBis = nIndex
            End If

            For i = nVon To nBis
                bFound = False

                '++ Doppelte Adressen im RS ignorieren (via m_Adressen)
                If bDuplexCheck = True And nIndex = -1 Then

                    'Sind denn überhaupt schon Adressen eingelesen worden?
                    If m_nCount > 0 Then
                        'M_Adressen m gerade gefüllt
                        If Not m_Adressen Is Nothing Then
                            'Checke Duplexe...
                            For j = 0 To m_Adressen.GetUpperBound(0)
                                ' Compares the current record's AdrNrGes with every loaded
                                ' address. This is a linear scan for each record.
                                If m_Adressen(j).AddressNumberCombined = CStr(RS.Field("AdrNrGes")) Then
                                    'Adresse bereits im Array vorhanden
                                    bFound = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    'Adresse noch nicht im Array enthalten...
                    If bFound = False Then
                        ' With a count of zero the array is rebuilt with a single slot instead of
                        ' being extended.
                        If m_nCount = 0 Then
                            'Aufpassen: Bei Reset (NewAdresse) bleibt 1 Adresse im Array hängen! (Bug!) Siehe Anfang.
                            ReDim m_Adressen(0)
                            m_nCount = 1
                        Else
                            ' Appends one slot at the end, and n points to it.
                            ReDim Preserve m_Adressen(m_nCount)
                            m_nCount += 1
                        End If

                        n = m_nCount - 1
                    End If
                Else
                    'siehe (nVon = 0 And nBis = RS.RecordCount - 1)
                    n = i
                End If

                ' A duplicate record leaves n unset, but it is never used because this block is
                ' skipped.
                If bFound = False Then
                    'Adresse noch nicht im Array enthalten...
                    NewAdresse(n)
                    ' Fills slot n from the current record through the overload that takes an
                    ' Adresse.
                    AdressDataFromRecordset(RS, m_Adressen(n), nAddressRange)
                End If

                'RecordSet normal weiterbewegen
                RS.MoveNext(1)
                '-- ++ Doppelte Adressen im RS ignorieren (via m_Adressen)
            Next

            Return True
        Catch ex As Exception
            ' Any exception is logged and reported as False. Slots filled before the error keep
            ' their data.
            ErrorLog(ex, "Fehler beim Auslesen der Adressdaten aus dem RecordSet!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        End Try
    End Function
    '-- Array befüllen (privat/intern)

End Class
