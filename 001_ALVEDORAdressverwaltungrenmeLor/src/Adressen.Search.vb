' Searches the address database using a template Adresse and loads the matching rows into this
' collection. Each filled-in field of the template becomes one condition, and the conditions are
' joined with AND. Empty strings and sentinel numbers mean "no condition". Contact criteria are
' first turned into ID lists by the SearchKontakt helpers, and an empty list ends the search with
' no hits. The shared connection _addressService.SQL.dbAdressen is opened here only when it is not
' already open, and in that case it is closed and cleared again on the paths after it is used.
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit
Imports System.Windows.Forms
Imports ALVEDOR.Adressverwaltung.renmeLor.modErrorLog
Partial Public Class Adressen

    ''' <summary>
    ''' Returns False if the connection cannot be opened, the WHERE clause throws, the query fails
    ''' or loading fails. It returns True otherwise, including when nothing matches or no criterion
    ''' is set. The query and the load both use enuAddressRange.AddressFull.
    ''' </summary>
    Public Function Search(ByVal oSearchData As Adresse, ByVal bAppend As Boolean _
        , ByVal nAddressRange As enuAddressRange) As Boolean

        ' Stays False when Search opens the connection itself, and then every cleanup block below
        ' closes it. It is True when the caller already had it open, and then the connection is
        ' left open for the caller.
        Dim bAdressenOpen As Boolean

        ' Without append, the current addresses and m_nCount are reset before anything else, so
        ' even a failed open below leaves the list empty.
        If bAppend = False Then
            'Bestehende Adressen löschen, wenns ins Array geht...
            NewAdresse()
            m_nCount = 0
        End If

        ' A Nothing dbAdressen means no connection is open yet, so one is opened here and owned by
        ' this call.
        If _addressService.SQL.dbAdressen Is Nothing Then
            ' If opening fails, the method returns False at once, with no query and nothing to
            ' close.
            If _addressService.SQL.dbOpenAdress Then
                'OK
            Else
                Return False
            End If
        Else
            bAdressenOpen = True
        End If

        ' The first criterion added puts "WHERE " in front and later ones put "AND ". For example,
        ' Name "Mey" plus Ort "Ber" yields "WHERE adrAdressen.Name LIKE '%Mey%' AND adrOrte.Ort
        ' LIKE '%Ber%' ".
        Dim sWhere As String = ""
        Dim sWhereA As String

        Dim sAndOr As String = "AND"


        Try
            With oSearchData
                ' A value of -1 means unset. The number is placed inside a contains pattern, so 2
                ' also matches a stored 12.
                If .AdressArt > -1 Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.AdressArt LIKE '%" & .AdressArt & "%' "
                End If

                ' Text criteria are contains-matches ('%value%') after single quotes are doubled
                ' by EscapeSqlLiteral.
                If .AddressNumberAlpha <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.AdrNrA LIKE '%" & EscapeSqlLiteral(.AddressNumberAlpha) & "%' "
                End If

                If .Anrede(0).Anrede <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAnreden.Anrede LIKE '%" & EscapeSqlLiteral(.Anrede(0).Anrede) & "%' "
                End If

                If .Name <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Name LIKE '%" & EscapeSqlLiteral(.Name) & "%' "
                End If

                If .Vorname <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Vorname LIKE '%" & EscapeSqlLiteral(.Vorname) & "%' "
                End If

                If .Zusatz <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Zusatz LIKE '%" & EscapeSqlLiteral(.Zusatz) & "%' "
                End If

                If .Strasse <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Strasse LIKE '%" & EscapeSqlLiteral(.Strasse) & "%' "
                End If

                If .StrassePstf <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.StrassePstf LIKE '%" & EscapeSqlLiteral(.StrassePstf) & "%' "
                End If

                If .Ort(0).Land <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrOrte.Land LIKE '%" & EscapeSqlLiteral(.Ort(0).Land) & "%' "
                End If

                If .Ort(0).PLZ <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    ' Only a trailing % is added here, so this is a prefix match: "80" matches
                    ' "80331" but not "18080".
                    sWhere = sWhere & sWhereA & "adrOrte.PLZ LIKE '" & EscapeSqlLiteral(.Ort(0).PLZ) & "%' "
                End If

                If .Ort(0).Ort <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrOrte.Ort LIKE '%" & EscapeSqlLiteral(.Ort(0).Ort) & "%' "
                End If

                If .OrtPstf(0).Land <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrOrtePstf.Land LIKE '%" & EscapeSqlLiteral(.OrtPstf(0).Land) & "%' "
                End If

                If .OrtPstf(0).PLZ <> "" Then
                    ' One leading zero is dropped before matching the PLZN column, so "01067" is
                    ' searched as "1067%". The shortened value is also written back into the
                    ' search object's field.
                    If .OrtPstf(0).PLZ.StartsWith("0") Then .OrtPstf(0).PLZ = .OrtPstf(0).PLZ.Substring(1)
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrOrtePstf.PLZN LIKE '" & EscapeSqlLiteral(.OrtPstf(0).PLZ) & "%' "
                End If

                If .OrtPstf(0).Ort <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrOrtePstf.Ort LIKE '%" & EscapeSqlLiteral(.OrtPstf(0).Ort) & "%' "
                End If

                If .UmsatzSteuerID <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.UmsatzSteuerId LIKE '%" & EscapeSqlLiteral(.UmsatzSteuerID) & "%' "
                End If

                ' Zero counts as a real criterion here (>= 0) and is matched exactly.
                If .DebitKreditNr >= 0 Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.DebitKreditNr = " & .DebitKreditNr.ToString & " "
                End If

                If .KreditLimit > 0 Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))

                    ' Sets a minimum limit. Commas become dots, so a culture-formatted "1500,5" is
                    ' sent as 1500.5.
                    sWhere = sWhere & sWhereA & "adrAdressen.Kreditlimit >= " & Replace(.KreditLimit.ToString, ",", ".") & " "
                End If

                ' Only True adds a filter; False leaves the Mahnsperre column unrestricted.
                If .MahnSperre Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Mahnsperre <> 0 "
                End If

                ' This check is inverted: False restricts the results to MwstPflicht = 0, while
                ' True adds no condition.
                If .MwStPflicht = False Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.MwstPflicht = " & 0 & " "
                End If

                If .EigeneKundenNr <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.EigeneKundenNr LIKE '%" & EscapeSqlLiteral(.EigeneKundenNr) & "%' "
                End If

                If .Briefanrede(0).BriefAnrede <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrBriefAnreden.BriefAnrede LIKE '%" & EscapeSqlLiteral(.Briefanrede(0).BriefAnrede) & "%' "
                End If

                If .Selekt1(0).Selekt <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrSelekts1.Selekt LIKE '%" & EscapeSqlLiteral(.Selekt1(0).Selekt) & "%' "
                End If

                If .Selekt2(0).Selekt <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrSelekts2.Selekt LIKE '%" & EscapeSqlLiteral(.Selekt2(0).Selekt) & "%' "
                End If

                If .KST <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.KST LIKE '%" & EscapeSqlLiteral(.KST) & "%' "
                End If

                ' -1 means unset; any other value is matched exactly.
                If .AbteilungsNr > -1 Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.AbteilungsNr = " & .AbteilungsNr & " "
                End If

                If .Hinweis <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    ' The note is matched both as typed and with its umlauts in RTF escape form,
                    ' since the stored text may be RTF. Escaping runs first because
                    ' ErsetzeRtfUmlaute already emits doubled quotes. For example, "Müller"
                    ' becomes "M\''fcller" in the SQL, which the database reads as M\'fcller.
                    sWhere = sWhere & sWhereA & "(adrAdressen.Hinweis LIKE '%" & EscapeSqlLiteral(.Hinweis) & "%' OR adrAdressen.Hinweis LIKE '%" & ErsetzeRtfUmlaute(EscapeSqlLiteral(.Hinweis)) & "%') "
                End If

                If .KtoNr <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.KtoNr LIKE '%" & EscapeSqlLiteral(.KtoNr) & "%' "
                End If

                If .IBAN <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.IBAN LIKE '%" & EscapeSqlLiteral(.IBAN) & "%' "
                End If

                If .Bank(0).BIC <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    ' BIC and BLZN use prefix matching like PLZ, not contains matching.
                    sWhere = sWhere & sWhereA & "adrBanken.BIC LIKE '" & EscapeSqlLiteral(.Bank(0).BIC) & "%' "
                End If

                If .Bank(0).BLZ <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrBanken.BLZN LIKE '" & EscapeSqlLiteral(.Bank(0).BLZ) & "%' "
                End If

                If .Bank(0).Bank <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrBanken.Bank LIKE '%" & EscapeSqlLiteral(.Bank(0).Bank) & "%' "
                End If

                If .BenutzerFeld1 <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.BenutzerFeld1 LIKE '%" & EscapeSqlLiteral(.BenutzerFeld1) & "%' "
                End If

                If .BenutzerFeld2 <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.BenutzerFeld2 LIKE '%" & EscapeSqlLiteral(.BenutzerFeld2) & "%' "
                End If

                If .BenutzerFeld3 <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.BenutzerFeld3 LIKE '%" & EscapeSqlLiteral(.BenutzerFeld3) & "%' "
                End If

                If .BenutzerFeld4 <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.BenutzerFeld4 LIKE '%" & EscapeSqlLiteral(.BenutzerFeld4) & "%' "
                End If

                If .BenutzerFeld5 <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.BenutzerFeld5 LIKE '%" & EscapeSqlLiteral(.BenutzerFeld5) & "%' "
                End If

                If .SperrVermerkText <> "" Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.SperrvermerkText LIKE '%" & EscapeSqlLiteral(.SperrVermerkText) & "%' "
                End If

                ' Only values above zero filter, with an exact match.
                If .SperrVermerk > 0 Then
                    sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))
                    sWhere = sWhere & sWhereA & "adrAdressen.Sperrvermerk = " & .SperrVermerk & " "
                End If


                If .Kontakt1(0).Kontakt <> "" Then
                    ' The contact text is resolved to a list of Kontakt1 IDs. A result like "3,7"
                    ' becomes "Kontakt1 IN (3,7)", and "5" becomes "Kontakt1 = 5".
                    Dim sIDs As String = SearchKontakt1Ids(.Kontakt1(0).Kontakt)
                    If sIDs <> "" Then
                        sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))

                        If sIDs.IndexOf(",") > -1 Then
                            sWhere = sWhere & sWhereA & "Kontakt1 IN (" & sIDs & ") "
                        Else
                            sWhere = sWhere & sWhereA & "Kontakt1 = " & sIDs & " "
                        End If

                    Else
                        ' No matching contact means no address can match. The search ends as
                        ' successful with nothing loaded, and the connection is closed first if
                        ' Search opened it.
                        If bAdressenOpen = False Then
                            _addressService.SQL.rsKontakt1Id = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    End If
                End If

                If .Kontakt2(0).Kontakt <> "" Then
                    ' Same resolution as Kontakt1, applied to the Kontakt2 column.
                    Dim sIDs As String = SearchKontakt2Ids(.Kontakt2(0).Kontakt)
                    If sIDs <> "" Then
                        sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))

                        If sIDs.IndexOf(",") > -1 Then
                            sWhere = sWhere & sWhereA & "Kontakt2 IN (" & sIDs & ") "
                        Else
                            sWhere = sWhere & sWhereA & "Kontakt2 = " & sIDs & " "
                        End If

                    Else
                        If bAdressenOpen = False Then
                            _addressService.SQL.rsKontakt2Id = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    End If
                End If

                If .Kontakt3(0).Kontakt <> "" Then
                    ' Same resolution as Kontakt1, applied to the Kontakt3 column.
                    Dim sIDs As String = SearchKontakt3Ids(.Kontakt3(0).Kontakt)
                    If sIDs <> "" Then
                        sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))

                        If sIDs.IndexOf(",") > -1 Then
                            sWhere = sWhere & sWhereA & "Kontakt3 IN (" & sIDs & ") "
                        Else
                            sWhere = sWhere & sWhereA & "Kontakt3 = " & sIDs & " "
                        End If

                    Else
                        If bAdressenOpen = False Then
                            _addressService.SQL.rsKontakt3Id = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    End If
                End If


                ' The general contact search runs when a name, a contact text or a normalized
                ' number is given, and it filters addresses by AdrNrGes.
                If .Kontakte(0).Name <> "" Or .Kontakte(0).Kontakt <> "" Or .Kontakte(0).TelNrN <> "" Then
                    ' For phone, fax and mobile kinds, the contact text is normalized by GetNum
                    ' into TelNrN. Other kinds get "-1", which the next step clears, so any TelNrN
                    ' the caller passed is dropped for them.
                    If .Kontakte(0).KontaktArt = Contact.enuKontaktArt.Telefon _
                       Or .Kontakte(0).KontaktArt = Contact.enuKontaktArt.Fax _
                       Or .Kontakte(0).KontaktArt = Contact.enuKontaktArt.Mobil Then
                        .Kontakte(0).TelNrN = _addressService.SQL.GetNum(.Kontakte(0).Kontakt)
                    Else
                        .Kontakte(0).TelNrN = "-1"
                    End If
                    ' Clears "-1", whether it came from GetNum or from the branch above, so an
                    ' empty number is passed on.
                    If .Kontakte(0).TelNrN = "-1" Then .Kontakte(0).TelNrN = ""


                    ' Returns comma-separated AdrNrGes values that match the name, contact text
                    ' and number, or an empty string when none match.
                    Dim sIDs As String = SearchKontaktAdrNrGes(.Kontakte(0).Name, .Kontakte(0).Kontakt, .Kontakte(0).TelNrN)

                    ' The IN-versus-equality choice and the early empty return follow the same
                    ' pattern as the Kontakt1 block.
                    If sIDs <> "" Then
                        sWhereA = CStr(IIf(sWhere = "", "WHERE ", sAndOr & " "))

                        If sIDs.IndexOf(",") > -1 Then
                            sWhere = sWhere & sWhereA & "AdrNrGes IN (" & sIDs & ") "
                        Else
                            sWhere = sWhere & sWhereA & "AdrNrGes = " & sIDs & " "
                        End If

                    Else
                        If bAdressenOpen = False Then
                            _addressService.SQL.rsKontaktAdrNrGes = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    End If
                End If
            End With

            ' With no criterion filled in, no query runs and the address list stays as prepared
            ' above; a connection opened here is closed again.
            If sWhere = "" Then
                If bAdressenOpen = False Then
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return True
            End If

        Catch ex As Exception
            ' Any exception while building the clause is logged and reported, and the search
            ' returns False.
            ErrorLog(ex, "Fehler beim Erstellen der WHERE-Klausel!", enuLogType.Full _
                     , AddressServer.nErrorMessageType, MessageBoxIcon.Error _
                     , LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        End Try



        ' The query always uses the full address range. If it fails, the recordset and the
        ' connection are released when owned here.
        If _addressService.SQL.QueryAdressenWhere(sWhere, enuAddressRange.AddressFull) = False Then
            'Abbruch....
            If bAdressenOpen = False Then
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        ' No matching rows counts as success; nothing is loaded, and a connection opened here is
        ' closed.
        If _addressService.SQL.rsAdressen.RecordCount = 0 Then
            If bAdressenOpen = False Then
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        ' Fills the collection from rsAdressen, passing bAppend through so the loaded rows follow
        ' the same append choice as the reset above.
        If AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, bAppend, enuAddressRange.AddressFull) = False Then
            'Abbruch....
            If bAdressenOpen = False Then
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        ' On success, a connection opened by this call is closed and the recordset is cleared, so
        ' the next call opens a fresh connection.
        If bAdressenOpen = False Then
            _addressService.SQL.rsAdressen = Nothing
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' Swaps the German umlauts and ß for RTF hex escapes, with the quote already doubled for use
    ''' inside a SQL literal. For example, "ä" becomes "\''e4", and after SQL unquoting that is
    ''' RTF's \'e4. Only these seven characters are replaced.
    ''' </summary>
    Private Function ErsetzeRtfUmlaute(ByVal Text As String) As String
        Text = Replace(Text, "ä", "\''e4")
        Text = Replace(Text, "ö", "\''f6")
        Text = Replace(Text, "ü", "\''fc")
        Text = Replace(Text, "Ä", "\''c4")
        Text = Replace(Text, "Ö", "\''d6")
        Text = Replace(Text, "Ü", "\''dc")
        Text = Replace(Text, "ß", "\''df")
        Return Text
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value stays one SQL string literal, for example "O'Neil"
    ''' becomes "O''Neil". The % and _ characters are left as they are, so they keep their LIKE
    ''' wildcard meaning.
    ''' </summary>
    Private Function EscapeSqlLiteral(ByVal sValue As String) As String
        Return Replace(sValue, "'", "''")
    End Function

End Class
