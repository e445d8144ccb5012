' Builds SQL text for reading and writing address records. GetFields combines the constant column
' lists, and GetTables combines the matching join clauses, both chosen by the requested address
' range. When the address service enables the general address fields, column references are
' redirected from adrAdressen to grdAdressen, and a LEFT JOIN on AdrNrGes is added.
' FormatiereAbfrageDatenbankübergreifend rewrites a finished query when the address and base-data
' databases have different paths. These builders read only AddressService and do not touch the
' recordset fields.
Imports ALVEDOR.Basics.bnNETCrypto
Imports ALVEDOR.Basics.bnNETTextFiles
Imports ALVEDOR.Basics.bnNETDateTime
Imports System.Windows.Forms
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETDBConnect

Partial Friend Class clsSQL

#Region " Recordsets "
Friend rsNewID As clsConnRS

''' <summary>
''' Supplies the flag AllgemeineAdressFelderVerwenden, the name array AllgemeineAdressFelder and the
''' path lookup oFilePath. It must be assigned before GetTables,
''' FormatiereAbfrageDatenbankübergreifend or GetFields (for any range except AddressInsertUpdate)
''' runs, since they dereference it.
''' </summary>
Friend AddressService As AddressServer

''' <summary>
''' Key columns that open the field list of every range, so every result carries AdrNrGes, AdrNrN,
''' AdrNrA and AdressArt.
''' </summary>
Private Const FIELDS_ADRNRGESONLY As String = "adrAdressen.AdrNrGes AS AdrNrGes, adrAdressen.AdrNrN AS AdrNrN, adrAdressen.AdrNrA AS AdrNrA, adrAdressen.AdressArt AS AdressArt"
''' <summary>
''' Columns of adrAdressen alone, used only for AddressInsertUpdate, where no lookup tables are
''' joined; the foreign keys come back as AnredeId, OrtId and OrtIdPstf.
''' </summary>
Private Const FIELDS_ADRESSONLY As String = "adrAdressen.Anrede AS AnredeId, adrAdressen.Vorname AS Vorname, adrAdressen.Name AS Name, adrAdressen.Zusatz AS Zusatz, adrAdressen.Latitude, adrAdressen.Longitude, adrAdressen.StrASse AS StrASse, adrAdressen.Ort AS OrtId, adrAdressen.StrASsePstf AS StrassePstf, adrAdressen.OrtPstf AS OrtIdPstf, adrAdressen.SperrVermerk AS SperrVermerk, adrAdressen.SperrVermerkText AS SperrVermerkText, adrAdressen.DebitKreditNr AS DebitKreditNr, adrAdressen.Kontakt1 AS Kontakt1, adrAdressen.Kontakt2 AS Kontakt2, adrAdressen.Kontakt3 AS Kontakt3, adrAdressen.BenutzerFeld1 AS BenutzerFeld1, adrAdressen.BenutzerFeld2 AS BenutzerFeld2, adrAdressen.BenutzerFeld3 AS BenutzerFeld3, adrAdressen.BenutzerFeld4 AS BenutzerFeld4, adrAdressen.BenutzerFeld5 AS BenutzerFeld5, adrAdressen.DatumErfASst AS DatumErfASst, adrAdressen.UserErfASst AS UserErfASst, adrAdressen.DatumAenderung AS DatumAenderung, adrAdressen.UserAenderung AS UserAenderung, adrAdressen.DatumLetzterZugriff AS DatumLetzterZugriff, adrAdressen.UserLetzterZugriff AS UserLetzterZugriff, adrAdressen.SyncDate AS SyncDate"
''' <summary>
''' Same columns plus values read from adrAnreden, adrOrte and its second alias adrOrtePstf, so it
''' is valid only together with TABLES_ADRESSONLY; adrOrte.Ort is aliased Ort, while the key
''' adrAdressen.Ort is aliased OrtId.
''' </summary>
Private Const FIELDS_ADRESSONLY_JOIN As String = "adrAdressen.Anrede AS AnredeId, adrAdressen.Vorname AS Vorname, adrAdressen.Name AS Name, adrAdressen.Zusatz AS Zusatz, adrAdressen.Latitude, adrAdressen.Longitude, adrAdressen.StrASse AS StrASse, adrAdressen.Ort AS OrtId, adrAdressen.StrASsePstf AS StrassePstf, adrAdressen.OrtPstf AS OrtIdPstf, adrAdressen.SperrVermerk AS SperrVermerk, adrAdressen.SperrVermerkText AS SperrVermerkText, adrAdressen.DebitKreditNr AS DebitKreditNr, adrAdressen.Kontakt1 AS Kontakt1, adrAdressen.Kontakt2 AS Kontakt2, adrAdressen.Kontakt3 AS Kontakt3, adrAdressen.BenutzerFeld1 AS BenutzerFeld1, adrAdressen.BenutzerFeld2 AS BenutzerFeld2, adrAdressen.BenutzerFeld3 AS BenutzerFeld3, adrAdressen.BenutzerFeld4 AS BenutzerFeld4, adrAdressen.BenutzerFeld5 AS BenutzerFeld5, adrAdressen.DatumErfASst AS DatumErfASst, adrAdressen.UserErfASst AS UserErfASst, adrAdressen.DatumAenderung AS DatumAenderung, adrAdressen.UserAenderung AS UserAenderung, adrAdressen.DatumLetzterZugriff AS DatumLetzterZugriff, adrAdressen.UserLetzterZugriff AS UserLetzterZugriff, adrAdressen.SyncDate AS SyncDate, adrAnreden.Anrede AS Anrede, adrAnreden.AnredeStatus AS AnredeStatus, adrAnreden.BriefAnredeId AS AnredeBriefAnredeId, adrOrte.Land AS Land, adrOrte.PLZ AS PLZ, adrOrte.PLZN AS PLZN, adrOrte.Ort AS Ort, adrOrte.OrtTyp AS OrtTyp, adrOrtePstf.Land AS LandPstf, adrOrtePstf.PLZ AS PLZPstf, adrOrtePstf.PLZN AS PLZNPstf, adrOrtePstf.Ort AS OrtPstf, adrOrtePstf.OrtTyp AS OrtTypPstf"
''' <summary>
''' Further adrAdressen columns without lookups, paired with FIELDS_ADRESSONLY for
''' AddressInsertUpdate.
''' </summary>
Private Const FIELDS_ADRESSINFO As String = "adrAdressen.Waehrung AS Waehrung, adrAdressen.AbteilungsNr AS AbteilungsNr, adrAdressen.UmsatzSteuerID AS UmsatzSteuerId, adrAdressen.MwStPflicht AS MwStPflicht, adrAdressen.EigeneKundenNr AS EigeneKundenNr, adrAdressen.BriefAnrede AS BriefAnredeId, adrAdressen.Selekt1 AS Selekt1Id, adrAdressen.Selekt2 AS Selekt2Id, adrAdressen.KreditLimit AS KreditLimit, adrAdressen.MahnSperre AS MahnSperre, adrAdressen.KST AS KST, adrAdressen.Hinweis AS Hinweis, adrAdressen.KtoNr AS KtoNr, adrAdressen.KtoNrN AS KtoNrN, adrAdressen.IBAN AS IBAN, adrAdressen.Bank AS BankId, adrAdressen.RechnungsMail as RechnungsMail"
''' <summary>
''' Adds lookup columns from adrBriefAnreden, two aliases of adrSelekts and adrBanken, so it needs
''' the joins in TABLES_ADRESSINFO.
''' </summary>
Private Const FIELDS_ADRESSINFO_JOIN As String = "adrAdressen.Waehrung AS Waehrung, adrAdressen.AbteilungsNr AS AbteilungsNr, adrAdressen.UmsatzSteuerID AS UmsatzSteuerId, adrAdressen.MwStPflicht AS MwStPflicht, adrAdressen.EigeneKundenNr AS EigeneKundenNr, adrAdressen.BriefAnrede AS BriefAnredeId, adrAdressen.Selekt1 AS Selekt1Id, adrAdressen.Selekt2 AS Selekt2Id, adrAdressen.KreditLimit AS KreditLimit, adrAdressen.MahnSperre AS MahnSperre, adrAdressen.KST AS KST, adrAdressen.Hinweis AS Hinweis, adrAdressen.KtoNr AS KtoNr, adrAdressen.KtoNrN AS KtoNrN, adrAdressen.IBAN AS IBAN, adrAdressen.Bank AS BankId, adrAdressen.RechnungsMail as RechnungsMail, adrBriefAnreden.BriefAnrede AS BriefAnrede, adrBriefAnreden.BriefAnredeStatus AS BriefAnredeStatus, adrSelekts1.SelektIndex AS Selekt1Index, adrSelekts1.Selekt AS Selekt1, adrSelekts2.SelektIndex AS Selekt2Index, adrSelekts2.Selekt AS Selekt2, adrBanken.Bank AS Bank, adrBanken.BLZ AS BLZ, adrBanken.BLZN AS BLZN, adrBanken.BIC AS BIC"
''' <summary>
''' Holds only adrAdressen columns, so it works both with joins (AddressFull) and without them
''' (AddressInsertUpdate).
''' </summary>
Private Const FIELDS_ADRESSFULL As String = "adrAdressen.SonderFaktor AS SonderFaktor, adrAdressen.GenerellerNachlASs AS GenerellerNachlASs, adrAdressen.ZahlungsKondition AS ZahlungsKondition, adrAdressen.FibuStatus AS FibuStatus, adrAdressen.InfoText AS InfoText, adrAdressen.AusgenommeneKostenarten AS AusgenommeneKostenarten "
''' <summary>
''' The trailing space separates the table name from join text appended directly after it.
''' </summary>
Private Const TABLES_ADRNRGESONLY As String = "adrAdressen "
''' <summary>
''' Three joins, each ending in a closing parenthesis, so three opening parentheses must precede
''' adrAdressen; GetTables supplies them as "(((".
''' </summary>
Private Const TABLES_ADRESSONLY As String = "INNER JOIN adrAnreden ON adrAdressen.Anrede = adrAnreden.AnredeID) INNER JOIN adrOrte ON adrAdressen.Ort = adrOrte.OrtID) INNER JOIN adrOrte AS adrOrtePstf ON adrAdressen.OrtPstf = adrOrtePstf.OrtID) "
''' <summary>
''' Four more joins with four closing parentheses; together with TABLES_ADRESSONLY this makes
''' GetTables open seven.
''' </summary>
Private Const TABLES_ADRESSINFO As String = "INNER JOIN adrBriefAnreden ON adrBriefAnreden.BriefAnredeID = adrAdressen.Briefanrede) INNER JOIN adrSelekts AS adrSelekts1 ON adrAdressen.Selekt1 = adrSelekts1.SelektID) INNER JOIN adrSelekts AS adrSelekts2 ON adrAdressen.Selekt2 = adrSelekts2.SelektID) INNER JOIN adrBanken ON adrBanken.BankId = adrAdressen.Bank) "

Friend dbAdressen As clsConnDB
Friend rsAdressen As clsConnRS
Friend rsAdressenCount As clsConnRS
Friend rsAdresse As clsConnRS
Friend rsAdressMin As clsConnRS
Friend rsAdressMax As clsConnRS
Friend rsAdressNext As clsConnRS
Friend rsAdressPrev As clsConnRS
Friend rsZahlungsKondition As clsConnRS

Friend rsNewAdrNrN As clsConnRS
Friend AddressANumberRecordset As clsConnRS

Friend rsAnrede As clsConnRS
Friend rsAnreden As clsConnRS
Friend rsNewAnredeID As clsConnRS
Friend rsAnredeID As clsConnRS

Friend rsBriefAnrede As clsConnRS
Friend rsBriefAnreden As clsConnRS
Friend rsBriefAnredeID As clsConnRS
Friend rsNewBriefAnredeID As clsConnRS

Friend rsOrt As clsConnRS
Friend rsOrte As clsConnRS
Friend rsOrtId As clsConnRS
Friend rsNewOrtId As clsConnRS

Friend rsKontakte As clsConnRS
Friend rsKontakt As clsConnRS
Friend rsKontakt1Id As clsConnRS
Friend rsKontakt2Id As clsConnRS
Friend rsKontakt3Id As clsConnRS
Friend rsKontaktAdrNrGes As clsConnRS
Friend rsNewKontaktId As clsConnRS

Friend rsAnsprechpartner As clsConnRS
Friend rsNewAnsprechpartnerId As clsConnRS

Friend rsSelekts As clsConnRS
Friend rsSelekt As clsConnRS
Friend rsSelektId As clsConnRS
Friend rsNewSelektId As clsConnRS

Friend rsBanken As clsConnRS
Friend rsBank As clsConnRS
Friend rsBankId As clsConnRS
Friend rsNewBankId As clsConnRS

Friend rsTextRechForInsert As clsConnRS
Friend rsTextRech As clsConnRS
Friend rsTextRechWordExists As clsConnRS

Friend rsSonderPreis As clsConnRS
Friend rsSonderPreise As clsConnRS
Friend rsSonderPreisKey As clsConnRS

Friend rsSonderFaktor As clsConnRS
Friend rsSonderFaktoren As clsConnRS
Friend rsSonderFaktorKey As clsConnRS

Friend rsRabatt As clsConnRS
Friend rsRabatte As clsConnRS
Friend rsRabattKey As clsConnRS

Friend rsGenerellerNachlASs As clsConnRS

Friend rsKondition As clsConnRS
Friend rsKonditionen As clsConnRS
Friend rsKonditionKey As clsConnRS

Friend rsVerteiler As clsConnRS
Friend rsVerteilern As clsConnRS
Friend rsVerteilerID As clsConnRS

Friend rsAdressVerteiler As clsConnRS
Friend rsAdressVerteilern As clsConnRS

#End Region

#Region " Klassenvariablen - Ersetzungen "

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal; for example, l'Est
    ''' becomes l''Est. The ByRef argument itself is not changed.
    ''' </summary>
    Friend Function SQLReplace(ByRef sString As String) As String
        Return Replace(sString, "'", "''")
    End Function

    ''' <summary>
    ''' Double.ToString() follows the current culture, so under a comma decimal separator 1234,5
    ''' becomes "1234.5"; where the culture already uses a point, Replace changes nothing.
    ''' </summary>
    Friend Function SQLReplace(ByRef dDouble As Double) As String
        Return Replace(dDouble.ToString(), ",", ".")
    End Function

#End Region

    ''' <summary>
    ''' Each larger range extends the previous one. AddressOnly and AddressContacts give the same
    ''' list, as do AddressInfo and AddressInfoContacts, and AddressFull adds FIELDS_ADRESSFULL. A
    ''' range not listed keeps the single space, so the result is two spaces.
    ''' </summary>
    Private Function GetFields(AdressRange As Adressen.enuAddressRange) As String
        Dim sFields As String = " "
        Select Case AdressRange
            Case Adressen.enuAddressRange.AdrNrGesOnly
                sFields = FIELDS_ADRNRGESONLY
            Case Adressen.enuAddressRange.AddressOnly, Adressen.enuAddressRange.AddressContacts
                sFields = FIELDS_ADRNRGESONLY & ", " & FIELDS_ADRESSONLY_JOIN
            Case Adressen.enuAddressRange.AddressInfo, Adressen.enuAddressRange.AddressInfoContacts
                sFields = FIELDS_ADRNRGESONLY & ", " & FIELDS_ADRESSONLY_JOIN & ", " & FIELDS_ADRESSINFO_JOIN
            Case Adressen.enuAddressRange.AddressFull
                sFields = FIELDS_ADRNRGESONLY & ", " & FIELDS_ADRESSONLY_JOIN & ", " & FIELDS_ADRESSINFO_JOIN & ", " & FIELDS_ADRESSFULL
            Case Adressen.enuAddressRange.AddressInsertUpdate
                ' Uses the lookup-free lists, matching the bare adrAdressen source that GetTables
                ' returns for this range.
                sFields = FIELDS_ADRNRGESONLY & ", " & FIELDS_ADRESSONLY & ", " & FIELDS_ADRESSINFO & ", " & FIELDS_ADRESSFULL
        End Select
        ' Every range except insert/update is redirected to grdAdressen; insert/update works on
        ' adrAdressen only and gets no grdAdressen join in GetTables.
        If Not (AdressRange = Adressen.enuAddressRange.AddressInsertUpdate) Then sFields = ReplaceFieldsAllgemein(sFields)
        Return sFields & " "
    End Function

    ''' <summary>
    ''' When the flag is set, each name in AllgemeineAdressFelder has its adrAdressen-qualified form
    ''' replaced by plain substring replacement, in array order. For example, with "Vorname" listed,
    ''' "adrAdressen.Vorname AS Vorname" becomes "grdAdressen.Vorname AS Vorname". The alias is
    ''' untouched, so result columns keep their names. An empty array returns the input unchanged.
    ''' </summary>
    Private Function ReplaceFieldsAllgemein(Fields As String) As String
        If Not AddressService.AllgemeineAdressFelderVerwenden Then
            Return Fields
        Else
            Dim sResult As String = Fields
            For i As Integer = 0 To AddressService.AllgemeineAdressFelder.Length - 1
                sResult = sResult.Replace("adrAdressen." & AddressService.AllgemeineAdressFelder(i), "grdAdressen." & AddressService.AllgemeineAdressFelder(i))
            Next
            Return sResult
        End If
    End Function

    ''' <summary>
    ''' Opens as many parentheses as the appended joins close. AddressFull shares AddressInfo's
    ''' joins because its extra columns all lie in adrAdressen. Unlisted ranges yield two spaces.
    ''' </summary>
    Private Function GetTables(AdressRange As Adressen.enuAddressRange) As String
        Dim sTables As String = " "
        Select Case AdressRange
            Case Adressen.enuAddressRange.AdrNrGesOnly
                sTables = TABLES_ADRNRGESONLY
            Case Adressen.enuAddressRange.AddressOnly, Adressen.enuAddressRange.AddressContacts
                sTables = "(((" & TABLES_ADRNRGESONLY & TABLES_ADRESSONLY
            Case Adressen.enuAddressRange.AddressInfo, Adressen.enuAddressRange.AddressInfoContacts, Adressen.enuAddressRange.AddressFull
                sTables = "(((((((" & TABLES_ADRNRGESONLY & TABLES_ADRESSONLY & TABLES_ADRESSINFO
            Case Adressen.enuAddressRange.AddressInsertUpdate
                sTables = TABLES_ADRNRGESONLY
        End Select
        ' The LEFT JOIN keeps addresses that have no grdAdressen row; their redirected columns
        ' then read as null. The whole source gets one more pair of parentheses, for example
        ' "(adrAdressen LEFT JOIN grdAdressen ON ...)" for AdrNrGesOnly.
        If AddressService.AllgemeineAdressFelderVerwenden And Not (AdressRange = Adressen.enuAddressRange.AddressInsertUpdate) Then sTables = "(" & sTables & "LEFT JOIN grdAdressen ON adrAdressen.AdrNrGes = grdAdressen.AdrNrGes)"
        Return sTables & " "
    End Function

    ''' <summary>
    ''' Returns the query unchanged when general fields are off, or when the Adressen and Grunddaten
    ''' database kinds resolve to the same path. Only when the paths differ is the query rewritten.
    ''' </summary>
    Private Function FormatiereAbfrageDatenbankübergreifend(RS As clsConnRS, Query As String) As String
        If Not AddressService.AllgemeineAdressFelderVerwenden Then
            Return Query
        ElseIf AddressService.oFilePath.GetDBPfad(DBArten.Adressen) = AddressService.oFilePath.GetDBPfad(DBArten.Grunddaten) Then
            Return Query
        Else
            Dim dbArtenList As New List(Of DBArten)
            dbArtenList.Add(DBArten.Adressen)
            dbArtenList.Add(DBArten.Grunddaten)
            Dim sInfo As String = ""
            Dim sQuery As String = Query
            ' Both database kinds are handed to the shared clsConnRS routine, and sQuery is
            ' returned as it stands after the call; sInfo is not read afterwards.
            clsConnRS.ErsetzeTabelleDurchDBTabelleAll(sQuery, dbArtenList, sInfo, "")
            Return sQuery
        End If
    End Function

End Class
