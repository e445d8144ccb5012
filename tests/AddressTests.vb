Imports ALVEDOR.Adressverwaltung.renmeLor

''' <summary>Part 001: the address server, as the host calls it.</summary>
Public Class AddressTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test gets its own TestDb
    ''' and AddressServer; Dispose at the end releases the server before the database it points at.
    ''' </summary>
    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oSrv As New AddressServer()

    ''' <summary>
    ''' Init must succeed before the server is used; the company argument is two parts joined by a
    ''' tab, and SilentMode is switched on only after that successful Init.
    ''' </summary>
    Public Sub New()
        Assert.True(m_oSrv.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oSrv.SilentMode = True
    End Sub

    ''' <summary>A new, filled address of the list, as the host builds one before Save.</summary>
    Private Function NeueAdresse(ByVal oAdressen As Adressen, ByVal sAdrNrA As String, ByVal sName As String, ByVal sOrt As String) As Adresse
        ' The code reads index 0 right after NewAdresse, so it relies on the new entry being
        ' placed at the front of the list. Only the alpha part of the number is set here; Save
        ' adds the running number, so the first saved "MUE" becomes MUE1 and the next MUE2.
        oAdressen.NewAdresse()
        Dim o As Adresse = oAdressen(0)
        o.AddressNumberAlpha = sAdrNrA
        o.Name = sName
        o.Strasse = "Hauptstr. 1"
        o.Ort(0).Land = "D"
        o.Ort(0).PLZ = "12345"
        o.Ort(0).Ort = sOrt
        Return o
    End Function

    ''' <summary>MUE1 Müller (Kunde, Musterstadt), MUE2 Maier (Lieferant, Berlin), SCH1 Schmidt (Kunde, Berlin), each with a phone and a PO-box place.</summary>
    Private Function DreiAdressen() As Adressen
        Dim oAdressen As New Adressen(m_oSrv)
        ' Each entry splits on "|" into alpha prefix, name, place, Selekt1 value and phone number.
        ' Saved in this order, they become MUE1, MUE2 and SCH1, which the later assertions depend
        ' on.
        For Each s As String In {"MUE|Müller GmbH|Musterstadt|Kunde|0711 111", "MUE|Maier KG|Berlin|Lieferant|030 222", "SCH|Schmidt|Berlin|Kunde|030 333"}
            Dim p() As String = s.Split("|"c)
            Dim o As Adresse = NeueAdresse(oAdressen, p(0), p(1), p(2))
            o.Selekt1(0).Selekt = p(3)
            ' The PO-box place embeds the normal place name, so a PO-box search for "Postort
            ' Muster" can tell Musterstadt from Berlin.
            o.OrtPstf(0).Land = "D" : o.OrtPstf(0).PLZ = "01300" : o.OrtPstf(0).Ort = "Postort " & p(2)
            ' The tests treat the argument of NewKontakt as the last index to create: 0 yields one
            ' contact, which is why one contact comes back for the ranges that load contacts.
            o.Kontakte.NewKontakt(0)
            o.Kontakte(0).KontaktArt = Contact.enuKontaktArt.Telefon
            o.Kontakte(0).Kontakt = p(4)
            Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, True))
        Next
        Return oAdressen
    End Function

    ''' <summary>
    ''' Joins the combined numbers in list order, with commas and no spaces, so each assertion
    ''' checks both which addresses are present and their order; an empty list gives "".
    ''' </summary>
    Private Function Nummern(ByVal oAdressen As Adressen) As String
        Dim s As String = ""
        For i As Integer = 0 To oAdressen.Count - 1
            s &= If(i > 0, ",", "") & oAdressen(i).AddressNumberCombined
        Next
        Return s
    End Function

    ''' <summary>Search criteria: everything unset.</summary>
    Private Function Kriterien() As Adresse
        ' Each call builds its own list, so criteria set for one search never carry over to the
        ' next. The two numbers are set to -1 to mark them unset, while every other field stays
        ' empty.
        Dim oListe As New Adressen(m_oSrv)
        oListe.NewAdresse()
        oListe(0).DebitKreditNr = -1
        oListe(0).AbteilungsNr = -1
        Return oListe(0)
    End Function

    ''' <summary>
    ''' Rewrites one key=value line of the base-data ini in place. The multiline anchors match only
    ''' a line that begins with the key. If the key is absent, the file is written back unchanged.
    ''' </summary>
    Private Sub Grunddaten(ByVal sKey As String, ByVal sValue As String)
        Dim sFile As String = m_oDb.AppPath & "bnGrdSrv.ini"
        IO.File.WriteAllText(sFile, Text.RegularExpressions.Regex.Replace(IO.File.ReadAllText(sFile), "(?m)^" & sKey & "=.*$", sKey & "=" & sValue))
    End Sub

    <Fact>
    Public Sub SavedAddressIsFoundByItsNumber()
        ' Here the session is opened and closed explicitly around Save. The Find on a fresh list
        ' afterwards must still succeed with the database closed.
        Assert.True(m_oSrv.dbOpenDatabase())
        Dim oAdressen As New Adressen(m_oSrv)
        Dim o As Adresse = NeueAdresse(oAdressen, "MUE", "Müller GmbH", "Musterstadt")
        Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, False))
        m_oSrv.dbCloseDatabase()

        Dim oGefunden As New Adressen(m_oSrv)
        Assert.True(oGefunden.Find(o.AddressNumberCombined, Adressen.enuAddressRange.AddressFull))
        Assert.Equal(1, oGefunden.Count)
        Assert.Equal("Müller GmbH", oGefunden(0).Name)
        Assert.Equal("Musterstadt", oGefunden(0).Ort(0).Ort)
    End Sub

    <Fact>
    Public Sub SessionClosesItsDatabaseAndReportsAMissingOne()
        Assert.True(m_oSrv.dbOpenDatabase())
        Dim oAdressen As New Adressen(m_oSrv)
        Assert.True(oAdressen.Save(NeueAdresse(oAdressen, "MUE", "Müller", "Musterstadt"), Adressen.enuAddressSave.AddressFull, False))
        Assert.True(oAdressen.Find("MUE1", Adressen.enuAddressRange.AddressOnly))
        m_oSrv.dbCloseDatabase()
        ' The row count is read through TestDb's own connection after the server has closed its
        ' session, so the insert must already be committed.
        Assert.Equal(1L, m_oDb.Value("SELECT count(*) FROM adrAdressen"))
        ' The server is disposed here, and the class Dispose disposes it a second time, so Dispose
        ' must tolerate being called twice.
        m_oSrv.Dispose()
        Assert.False(m_oSrv.dbOpenDatabase())

        Dim oOhneDb As New AddressServer()
        ' Init still returns True for a folder that does not exist; the missing database shows up
        ' only when dbOpenDatabase fails.
        Assert.True(oOhneDb.Init(m_oDb.AppPath & "fehlt" & IO.Path.DirectorySeparatorChar, "Firma" & vbTab & "TEST", False, False))
        Assert.False(oOhneDb.dbOpenDatabase())
    End Sub

    <Fact>
    Public Sub SaveStoresSubRecordsAndNumbersAndUpdates()
        ' Unlike the first test, Save runs without dbOpenDatabase being called first.
        Dim oAdressen As New Adressen(m_oSrv)
        Dim o As Adresse = NeueAdresse(oAdressen, "MUE", "Müller GmbH", "Musterstadt")
        o.AdressArt = 0
        o.Anrede(0).Anrede = "Firma"
        o.Briefanrede(0).BriefAnredeRaw = "Sehr geehrte Damen und Herren"
        o.OrtPstf(0).Land = "D" : o.OrtPstf(0).PLZ = "12300" : o.OrtPstf(0).Ort = "Postort"
        o.Selekt1(0).Selekt = "Kunde" : o.Selekt2(0).Selekt = "Bau"
        o.Bank(0).Bank = "Sparkasse" : o.Bank(0).BIC = "SPKADE11"
        o.Kontakte.NewKontakt(1)
        o.Kontakte(0).KontaktArt = Contact.enuKontaktArt.Telefon : o.Kontakte(0).Kontakt = "0711 12345" : o.Kontakte(0).KontaktID = 5
        o.Kontakte(1).KontaktArt = Contact.enuKontaktArt.Mail : o.Kontakte(1).Kontakt = "info@mueller.de" : o.Kontakte(1).KontaktID = 6
        o.Kontakt1(0).KontaktID = 5 : o.Kontakt3(0).KontaktID = 6
        Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, False))
        ' Save writes the generated number back into the same Adresse object. With AdressArt 0 it
        ' also assigns a DebitKreditNr, while the AdressArt 1 address below keeps 0.
        Assert.Equal("MUE1", o.AddressNumberCombined)
        Assert.Equal(13001, o.DebitKreditNr)

        Dim oKreditor As Adresse = NeueAdresse(oAdressen, "MUE", "Maier", "Musterstadt")
        oKreditor.AdressArt = 1
        oKreditor.Selekt1(0).Selekt = "Kunde"
        Assert.True(oAdressen.Save(oKreditor, Adressen.enuAddressSave.AddressFull, False))
        Assert.Equal("MUE2", oKreditor.AddressNumberCombined)
        Assert.Equal(0, oKreditor.DebitKreditNr)
        ' The two addresses share the place "Musterstadt" (same country and postcode), yet adrOrte
        ' holds only two rows: that shared place and the PO-box place. Places are therefore stored
        ' once and reused, and the "Kunde" selection likewise has a single row.
        Assert.Equal(2L, m_oDb.Value("SELECT count(*) FROM adrOrte WHERE OrtID > -1"))
        Assert.Equal(1L, m_oDb.Value("SELECT count(*) FROM adrSelekts WHERE Selekt = 'Kunde'"))

        Dim oGefunden As New Adressen(m_oSrv)
        Assert.True(oGefunden.Find("MUE1", Adressen.enuAddressRange.AddressFull))
        Dim g As Adresse = oGefunden(0)
        ' After loading, the PO-box type reads "Postfach" and BriefAnrede returns the text written
        ' through BriefAnredeRaw. Kontakt1 and Kontakt3 resolve to the phone and mail through
        ' KontaktIDs 5 and 6, and Kontakt2 is empty because it was never set.
        Assert.Equal("Firma|Sehr geehrte Damen und Herren|Postort|Postfach|Kunde|Bau|Sparkasse|SPKADE11|2|0711 12345||info@mueller.de",
                     String.Join("|", g.Anrede(0).Anrede, g.Briefanrede(0).BriefAnrede, g.OrtPstf(0).Ort, g.OrtPstf(0).Typ, g.Selekt1(0).Selekt, g.Selekt2(0).Selekt,
                                 g.Bank(0).Bank, g.Bank(0).BIC, g.Kontakte.Count, g.Kontakt1(0).Kontakt, g.Kontakt2(0).Kontakt, g.Kontakt3(0).Kontakt))

        ' Saving the loaded address again updates its row rather than inserting one: adrAdressen
        ' keeps two rows and adrKontakte keeps two contacts, so re-saving does not duplicate
        ' contacts.
        g.Name = "Müller AG"
        Assert.True(oGefunden.Save(g, Adressen.enuAddressSave.AddressFull, False))
        Assert.Equal("Müller AG", m_oDb.Value("SELECT Name FROM adrAdressen WHERE AdrNrGes = 'MUE1'"))
        Assert.Equal(2L, m_oDb.Value("SELECT count(*) FROM adrAdressen"))
        Assert.Equal(2L, m_oDb.Value("SELECT count(*) FROM adrKontakte"))
    End Sub

    <Fact>
    Public Sub SaveHandsTheAddressToTheAccountingProgram()
        Dim oAdressen As New Adressen(m_oSrv)
        ' Each round sets FIBU0004 to a different value and saves a new address twice, the first
        ' Save logged as a new record and the second as a change. Each round uses its own prefix,
        ' so every address becomes number 1 of its prefix: MUE1, SCH1, EUR1.
        For Each s As String In {"VIS|MUE", "SYSKAOFCK|SCH", "SYSKAEURO|EUR"}
            Grunddaten("FIBU0004", s.Split("|"c)(0))
            Dim o As Adresse = NeueAdresse(oAdressen, s.Split("|"c)(1), "Kunde " & s.Split("|"c)(0), "Musterstadt")
            o.AdressArt = 0
            Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, False))
            Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, False))
        Next
        Dim sLog As String = IO.File.ReadAllText(m_oDb.AppPath & "fibu.log")
        ' With VIS the log line carries the database path and 0 for a change; with the two SYSKA
        ' values it carries number and name and 2 for a change.
        Assert.Contains("bn2VIS.clsVarial.changeAdr(""MUE1"", """ & m_oDb.AppPath & "alvedor.db"", 1 (Neuanlage))", sLog)
        Assert.Contains("bn2VIS.clsVarial.changeAdr(""MUE1"", """ & m_oDb.AppPath & "alvedor.db"", 0 (Änderung))", sLog)
        Assert.Contains("bn2SYSKA.clsSYSKA.changeAdress(Adresse ""SCH1"" ""Kunde SYSKAOFCK"", 1 (Neuanlage))", sLog)
        Assert.Contains("bn2SYSKA.clsSYSKA.changeAdress(Adresse ""SCH1"" ""Kunde SYSKAOFCK"", 2 (Änderung))", sLog)
        Assert.Contains("bn2SYSKA.clsSYSKAEuro.changeAdress(Adresse ""EUR1"" ""Kunde SYSKAEURO"", 1 (Neuanlage))", sLog)
        Assert.Contains("bn2SYSKA.clsSYSKAEuro.changeAdress(Adresse ""EUR1"" ""Kunde SYSKAEURO"", 2 (Änderung))", sLog)
    End Sub

    <Fact>
    Public Sub FindLoadsByNumberListAndPrefixInEachRange()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        ' The assertions in this loop rely on the declared order of enuAddressRange. AdrNrGesOnly
        ' loads no name, Selekt1 is loaded from AddressInfo upward, and contacts are loaded for
        ' AddressContacts and from AddressInfoContacts upward.
        For Each nRange As Adressen.enuAddressRange In {Adressen.enuAddressRange.AdrNrGesOnly, Adressen.enuAddressRange.AddressOnly, Adressen.enuAddressRange.AddressContacts,
                                                         Adressen.enuAddressRange.AddressInfo, Adressen.enuAddressRange.AddressInfoContacts, Adressen.enuAddressRange.AddressFull}
            Assert.True(oListe.Find("MUE2", nRange))
            ' For AdrNrGesOnly the name is empty, so the expression yields "" without reading the
            ' place.
            Assert.Equal(If(nRange = Adressen.enuAddressRange.AdrNrGesOnly, "", "Maier KG|Berlin"), oListe(0).Name & If(oListe(0).Name = "", "", "|" & oListe(0).Ort(0).Ort))
            Assert.Equal(If(nRange >= Adressen.enuAddressRange.AddressInfo, "Lieferant", ""), oListe(0).Selekt1(0).Selekt)
            Assert.Equal(If(nRange = Adressen.enuAddressRange.AddressContacts OrElse nRange >= Adressen.enuAddressRange.AddressInfoContacts, 1, 0), oListe(0).Kontakte.Count)
            ' SCH1 is requested before MUE1 but comes back second, so results follow number order,
            ' not request order.
            Assert.True(oListe.Find(New String() {"SCH1", "MUE1"}, nRange))
            Assert.Equal("MUE1,SCH1", Nummern(oListe))
            Assert.True(oListe.Find("MUE1", "MUE9", nRange))
            Assert.Equal("MUE1,MUE2", Nummern(oListe))
            ' The "*" in the upper bound takes in every MUE number, MUE2 included, but stops
            ' before SCH1.
            Assert.True(oListe.Find("A", "MUE*", nRange))
            Assert.Equal("MUE1,MUE2", Nummern(oListe))
            Assert.True(oListe.FindLike("MUE", nRange))
            Assert.Equal("MUE1,MUE2", Nummern(oListe))
            ' Each comma-separated item is matched as a prefix: "MUE2" hits only MUE2, and "SCH"
            ' hits SCH1.
            Assert.True(oListe.FindLike("MUE2,SCH", nRange))
            Assert.Equal("MUE2,SCH1", Nummern(oListe))
        Next
        Assert.True(oListe.Exists("SCH1", enuSearchType.SearchDatabase))
        Assert.False(oListe.Exists("XYZ1", enuSearchType.SearchDatabase))
        ' SearchArray looks only in the loaded list, which now holds MUE2 and SCH1, and ignores
        ' case. So "sch1" is found, while MUE1, which exists in the database, is not.
        Assert.True(oListe.Exists("sch1", enuSearchType.SearchArray))
        Assert.False(oListe.Exists("MUE1", enuSearchType.SearchArray))
        Assert.Equal(1, oListe.IndexFromAdrNrGes("sch1"))
        m_oDb.Run("UPDATE adrAdressen SET Name = 'Schmidt & Sohn' WHERE AdrNrGes = 'SCH1'")
        ' Refresh reloads the entry at the given index from the database, picking up the name
        ' changed directly in SQL.
        Assert.True(oListe.Refresh(1))
        Assert.Equal("Schmidt & Sohn", oListe(1).Name)
        oListe.Clear()
        Assert.Equal(0, oListe.Count)
        Assert.Equal(-1, oListe.IndexFromAdrNrGes("SCH1"))
    End Sub

    <Fact>
    Public Sub FindReadsTheSharedFieldsFromTheBaseData()
        ' The control file points the address database at the test file and declares Name and
        ' Strasse as shared fields. Init is called again so the server reads the file before any
        ' address is saved.
        IO.File.WriteAllText(m_oDb.AppPath & "bnContrl.ini", "[Datenbanken]" & vbLf & "Adressen=SQL:=" & m_oDb.AppPath & "alvedor.db" & vbLf &
                             "[Adressverwaltung]" & vbLf & "AllgemeineAdressfelder=Name;StrASse" & vbLf)
        Assert.True(m_oSrv.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        DreiAdressen()
        Assert.Equal(3L, m_oDb.Value("SELECT count(*) FROM grdAdressen"))
        ' After the shared names are changed only in grdAdressen, every Find variant below must
        ' return the changed name, while Selekt1 still comes from the address's own tables.
        m_oDb.Run("UPDATE grdAdressen SET Name = 'Zentral ' || Name")
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Find("MUE1", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("Zentral Müller GmbH|Kunde", oListe(0).Name & "|" & oListe(0).Selekt1(0).Selekt)
        Assert.True(oListe.Find(New String() {"MUE1", "SCH1"}, Adressen.enuAddressRange.AddressOnly))
        Assert.Equal("Zentral Schmidt", oListe(1).Name)
        Assert.True(oListe.Find("A", "MUE*", Adressen.enuAddressRange.AddressInfo))
        Assert.Equal("Zentral Maier KG", oListe(1).Name)
        Assert.True(oListe.FindLike("SCH", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("Zentral Schmidt", oListe(0).Name)
        Assert.True(oListe.Exists("SCH1", enuSearchType.SearchDatabase))
        oListe(0).Name = "Schmidt neu"
        ' Saving a changed shared field writes it to grdAdressen, and Refresh reads it back from
        ' there.
        Assert.True(oListe.Save(oListe(0), Adressen.enuAddressSave.AddressFull, False))
        Assert.Equal("Schmidt neu", m_oDb.Value("SELECT Name FROM grdAdressen WHERE AdrNrGes = 'SCH1'"))
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Schmidt neu", oListe(0).Name)
    End Sub

    <Fact>
    Public Sub SearchFindsByCriteriaAndAppendsWithoutDuplicates()
        Dim oListe As New Adressen(m_oSrv)
        Dim k As Adresse = Kriterien()
        ' An empty database gives True with no entries, so "nothing found" is not a failure.
        Assert.True(oListe.Search(k, Adressen.enuAddressRange.AddressFull))
        Assert.Equal(0, oListe.Count)
        DreiAdressen()
        Assert.Equal(3L, m_oDb.Value("SELECT count(*) FROM adrAdressen"))
        k.Ort(0).Ort = "Berlin"
        Assert.True(oListe.Search(k, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE2,SCH1", Nummern(oListe))
        k.Ort(0).Ort = ""
        k.Kontakte(0).KontaktArt = Contact.enuKontaktArt.Telefon
        ' The stored number is "030 333"; the criterion without the space still matches it. The
        ' previous Berlin result is replaced, leaving only SCH1.
        k.Kontakte(0).Kontakt = "030333"
        Assert.True(oListe.Search(k, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("SCH1|Schmidt", Nummern(oListe) & "|" & oListe(0).Name)
        k = Kriterien()
        ' A partial PO-box place matches as a prefix of "Postort Musterstadt".
        k.OrtPstf(0).Ort = "Postort Muster"
        Assert.True(oListe.Search(k, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE1", Nummern(oListe))
        k = Kriterien()
        k.AddressNumberAlpha = "MUE"
        ' The list holds MUE1 before this call. The overload with True appends the matches and
        ' skips MUE1, which is already present, giving MUE1,MUE2 without a duplicate.
        Assert.True(oListe.Search(k, True, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE1,MUE2", Nummern(oListe))
    End Sub

    <Fact>
    Public Sub SearchByAMainContactWithoutDigitsFindsOnlyItsAddress()
        Dim oAdressen As New Adressen(m_oSrv)
        ' The names here are the mail addresses themselves, and each mail contact is made the main
        ' contact through a matching KontaktID.
        For Each s As String In {"SCH|schulz@example.de|1", "KLE|info@klein.de|2"}
            Dim p() As String = s.Split("|"c)
            Dim o As Adresse = NeueAdresse(oAdressen, p(0), p(1), "Berlin")
            o.Kontakte.NewKontakt(0)
            o.Kontakte(0).KontaktArt = Contact.enuKontaktArt.Mail : o.Kontakte(0).Kontakt = p(1) : o.Kontakte(0).KontaktID = CInt(p(2))
            o.Kontakt1(0).KontaktID = CInt(p(2))
            Assert.True(oAdressen.Save(o, Adressen.enuAddressSave.AddressFull, False))
        Next
        Dim k As Adresse = Kriterien()
        ' The criterion has no digits, unlike the phone search above. The test requires it still
        ' to narrow the result to SCH1 and not also return KLE1.
        k.Kontakt1(0).Kontakt = "schulz"
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Search(k, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("SCH1", Nummern(oListe))
    End Sub

    <Fact>
    Public Sub PrintListSortAndRestrictionGiveTheAddresses()
        DreiAdressen()
        ' Links only MUE2 to the distribution list with ID 1.
        m_oDb.Run("INSERT INTO adrVerteiler VALUES (1, 'Weihnachtskarte'); INSERT INTO adrAdressVerteiler VALUES ('MUE2000001', 1, 'MUE2')")
        Dim oListe As New Adressen(m_oSrv)
        ' Only the two "Kunde" addresses pass; sorting by address in descending order puts SCH1
        ' first.
        Assert.True(oListe.Search2Print("Kunde", "", "D", "", "", "", Adressen.enuSortBy.SortAdresse, Adressen.enuSortOrder.SortDesc, Adressen.enuAddressRange.AddressFull))
        Assert.Equal("SCH1,MUE1|Schmidt|Kunde", Nummern(oListe) & "|" & oListe(0).Name & "|" & oListe(0).Selekt1(0).Selekt)
        ' SCH1 also matches the "123" and "Berl" prefixes; only the distribution-list prefix
        ' "Weihnacht" excludes it and leaves MUE2.
        Assert.True(oListe.Search2Print("", "", "", "123", "Berl", "Weihnacht", Adressen.enuSortBy.SortNone, Adressen.enuSortOrder.SortAsc, Adressen.enuAddressRange.AddressOnly))
        Assert.Equal("MUE2|Maier KG", Nummern(oListe) & "|" & oListe(0).Name)
        Assert.True(oListe.Search2Print("", "", "", "", "", "", Adressen.enuSortBy.SortOrt, Adressen.enuSortOrder.SortAsc, Adressen.enuAddressRange.AdrNrGesOnly))
        Assert.Equal(3, oListe.Count)

        Assert.True(oListe.Find("A", "Z", Adressen.enuAddressRange.AddressFull))
        ' In descending order by place, Musterstadt (MUE1) comes before the Berlin entries; by
        ' Selekt1, "Lieferant" (MUE2) comes before "Kunde".
        oListe.AdressenSort(Adressen.enuSortBy.SortOrt, Adressen.enuSortOrder.SortDesc)
        Assert.Equal("MUE1", oListe(0).AddressNumberCombined)
        oListe.AdressenSort(Adressen.enuSortBy.SortSelekt1, Adressen.enuSortOrder.SortDesc)
        Assert.Equal("MUE2", oListe(0).AddressNumberCombined)
        oListe.AdressenSort(Adressen.enuSortBy.SortAdresse, Adressen.enuSortOrder.SortAsc)
        Assert.Equal("MUE1,MUE2,SCH1", Nummern(oListe))
        ' Filters the loaded list in place: the wildcard keeps the two "Kunde" entries and drops
        ' the Lieferant.
        Assert.True(oListe.AdresseEinschraenken("Kun*"))
        Assert.Equal("MUE1,SCH1", Nummern(oListe))
    End Sub

    <Fact>
    Public Sub TextIndexIsBuiltAndSearched()
        DreiAdressen()
        ' With the index table empty, TextRecherche rebuilds it, firing each event once per
        ' address (3/3) and recording TextRechOk=1 in the base-data ini.
        m_oDb.Run("DELETE FROM adrTextRecherche")
        Dim oListe As New Adressen(m_oSrv)
        Dim nCreating, nCreated As Integer
        AddHandler oListe.TextRechCreating, Sub(s, i, n) nCreating += 1
        AddHandler oListe.TextRechCreated, Sub(s, i, n) nCreated += 1
        Assert.True(oListe.TextRecherche())
        Assert.Equal("3/3", nCreating & "/" & nCreated)
        Assert.Contains("TextRechOk=1", IO.File.ReadAllText(m_oDb.AppPath & "bnGrdSrv.ini"))
        Assert.True(oListe.SearchTextRech("berlin", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE2,SCH1", Nummern(oListe))
        ' Several words must all match: "berlin" alone gives MUE2 and SCH1, and adding "schmidt"
        ' leaves SCH1.
        Assert.True(oListe.SearchTextRech("berlin schmidt", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("SCH1|Schmidt", Nummern(oListe) & "|" & oListe(0).Name)
        Assert.True(oListe.SearchTextRech("müller", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE1", Nummern(oListe))
        Assert.True(oListe.FindAdrNraAndInTextRech("MUE", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE1,MUE2", Nummern(oListe))
        ' "lieferant" is found through the text index, so the index also holds Selekt1 values.
        ' "MUE" above is matched by alpha number.
        Assert.True(oListe.FindAdrNraAndInTextRech("lieferant", Adressen.enuAddressRange.AddressFull))
        Assert.Equal("MUE2", Nummern(oListe))

        m_oDb.Run("DROP TABLE adrTextRecherche")
        ' Once the table is gone, the search returns False; the repeated call shows that the
        ' failure persists on the next call.
        Assert.False(oListe.SearchTextRech("berlin", Adressen.enuAddressRange.AddressFull))
        Assert.False(oListe.SearchTextRech("berlin", Adressen.enuAddressRange.AddressFull))
    End Sub

    <Fact>
    Public Sub NavigationMovesThroughTheNumbers()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        ' Each Move loads the address it lands on into the list and returns its index. MoveFirst
        ' puts MUE1 at 0 and MoveLast puts SCH1 at 1. MoveNext from MUE1 appends MUE2 at 2, and
        ' MoveNext from MUE2 returns 1 because SCH1 is already loaded.
        Assert.Equal(0, oListe.MoveFirst())
        Assert.Equal(1, oListe.MoveLast())
        Assert.Equal("MUE1,SCH1", Nummern(oListe))
        Assert.Equal(2, oListe.MoveNext("MUE", 1))
        Assert.Equal("Maier KG", oListe(2).Name)
        Assert.Equal(1, oListe.MoveNext("MUE", 2))
        ' Past the last number or before the first one, the result is -1. The count of 3 shows
        ' that no address was loaded twice.
        Assert.Equal(-1, oListe.MoveNext("SCH", 1))
        Assert.Equal(2, oListe.MovePrevious("SCH", 1))
        Assert.Equal(-1, oListe.MovePrevious("MUE", 1))
        Assert.Equal(3, oListe.Count)
    End Sub

    <Fact>
    Public Sub SingleFieldUpdatesReachTheDatabase()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Find("MUE2", Adressen.enuAddressRange.AddressFull))
        Dim d As New Date(2024, 3, 5, 14, 30, 0)
        ' Reads the given SQL expression from the MUE2 row as text; dates come back as "yyyy-MM-dd
        ' HH:mm:ss".
        Dim Spalten = Function(s As String) CStr(m_oDb.Value("SELECT " & s & " FROM adrAdressen WHERE AdrNrGes = 'MUE2'"))
        Assert.True(oListe.UpdateLetzterZugriff(0, "hans", d))
        Assert.Equal("2024-03-05 14:30:00|hans", Spalten("DatumLetzterZugriff || '|' || UserLetzterZugriff"))
        Assert.True(oListe.UpdateLetzteAenderung(0, "otto", d.AddDays(1)))
        Assert.Equal("2024-03-06 14:30:00|otto", Spalten("DatumAenderung || '|' || UserAenderung"))
        Assert.True(oListe.UpdateSyncDate(0, "20240101"))
        ' SaveInfoText also overwrites UserLetzterZugriff, replacing "hans" with "ilse".
        Assert.True(oListe.SaveInfoText(0, "Rückruf", "ilse", d))
        Assert.Equal("20240101|Rückruf|ilse", Spalten("SyncDate || '|' || InfoText || '|' || UserLetzterZugriff"))
        Assert.True(oListe.UpdateZahlungsKondition(0, 7, "zk", d))
        Assert.Equal("7", Spalten("ZahlungsKondition"))
        m_oDb.Run("UPDATE adrAdressen SET ZahlungsKondition = 9 WHERE AdrNrGes = 'MUE2'")
        Assert.True(oListe.RefreshZahlungsKondition(0))
        Assert.Equal(9, oListe(0).ZahlungsKondition)
        Assert.True(oListe.UpdateSonderFaktor(0, 3, "sf", d))
        Assert.True(oListe.UpdateGenerellerNachlass(0, 2.5, "KA1", "gn", d))
        Assert.Equal("3|2.5|KA1|gn", Spalten("SonderFaktor || '|' || GenerellerNachlASs || '|' || AusgenommeneKostenarten || '|' || UserAenderung"))
        ' This overload, called with empty strings, changes the discount and the excluded cost
        ' types but keeps UserAenderung at "gn".
        Assert.True(oListe.UpdateGenerellerNachlass(0, 3.5, "KA2", "", "", "", ""))
        Assert.Equal("3.5|KA2|gn", Spalten("GenerellerNachlASs || '|' || AusgenommeneKostenarten || '|' || UserAenderung"))
        Dim nKontakt As Integer = oListe(0).Kontakte(0).KontaktID
        Assert.True(oListe.UpdateHauptKontakte("MUE2", nKontakt, -1, -1))
        Assert.Equal(nKontakt & ",-1,-1", Spalten("Kontakt1 || ',' || Kontakt2 || ',' || Kontakt3"))
        Dim oKeiner As New Kontakte(m_oSrv)
        oKeiner.NewKontakt(0)
        ' The list-based overload takes the first contact's KontaktID from each list. The fresh
        ' contact in oKeiner gives -1, and the address's own contacts give nKontakt for the second
        ' slot.
        Assert.True(oListe.UpdateHauptKontakte(0, oKeiner, oListe(0).Kontakte, oKeiner))
        Assert.Equal("-1," & nKontakt & ",-1", Spalten("Kontakt1 || ',' || Kontakt2 || ',' || Kontakt3"))
        Assert.True(oListe.UpdateAllgemeineAdressfelder(oListe(0)))
    End Sub

    <Fact>
    Public Sub DeleteRemovesRowAndEntry()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Find("A", "Z", Adressen.enuAddressRange.AddressOnly))
        ' Delete(index) removes both the database row and the list entry.
        Assert.True(oListe.Delete(0))
        Assert.Equal("MUE2,SCH1|2", Nummern(oListe) & "|" & CStr(m_oDb.Value("SELECT count(*) FROM adrAdressen")))
        ' Passing True removes only the list entry: the database still holds 2 rows.
        Assert.True(oListe.Delete(0, True))
        Assert.Equal("SCH1|2", Nummern(oListe) & "|" & CStr(m_oDb.Value("SELECT count(*) FROM adrAdressen")))
        ' Deleting by number removes a row that is not in the list, so the list is left unchanged.
        Assert.True(oListe.Delete("MUE2"))
        Assert.Equal("SCH1|SCH1", Nummern(oListe) & "|" & CStr(m_oDb.Value("SELECT group_concat(AdrNrGes) FROM adrAdressen")))
    End Sub

    <Fact>
    Public Sub Convert2DebitorGivesTheAddressADebtorNumber()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Find("SCH1", Adressen.enuAddressRange.AddressFull))
        Dim o As Adresse = oListe(0)
        ' Convert2Debitor sets AdressArt 0 and assigns a DebitKreditNr on the object, writes both
        ' to the row, and adds the new number as a search word to the text index.
        Assert.True(oListe.Convert2Debitor(o))
        Assert.Equal("0|19001", o.AdressArt & "|" & o.DebitKreditNr)
        Assert.Equal("0|19001", m_oDb.Value("SELECT AdressArt || '|' || DebitKreditNr FROM adrAdressen WHERE AdrNrGes = 'SCH1'"))
        Assert.Equal(1L, m_oDb.Value("SELECT count(*) FROM adrTextRecherche WHERE AdrNrGes = 'SCH1' AND SuchWort = '19001'"))
    End Sub

    <Fact>
    Public Sub SerializedAddressReadsBackEqual()
        DreiAdressen()
        Dim oListe As New Adressen(m_oSrv)
        Assert.True(oListe.Find("MUE1", Adressen.enuAddressRange.AddressFull))
        ' Hinweis returns the plain text of the RTF set here.
        oListe(0).HinweisRtf = "{\rtf1\ansi Bitte vorher anrufen}"
        Dim sText As String = oListe.Serialize(oListe(0))
        Dim o As Adresse = oListe.DeSerialize(sText)
        ' Serializing the deserialized address must reproduce the same text, and the sub-records,
        ' contacts and note must survive the round trip.
        Assert.Equal(sText, oListe.Serialize(o))
        Assert.Equal("MUE1|Müller GmbH|Postort Musterstadt|Kunde|Bitte vorher anrufen|0711 111",
                     String.Join("|", o.AddressNumberCombined, o.Name, o.OrtPstf(0).Ort, o.Selekt1(0).Selekt, o.Hinweis, o.Kontakte(0).Kontakt))
    End Sub

    <Fact>
    Public Sub AnAddressMadeByComHasNoMainContactYet()
        ' An Adresse built with its own constructor, outside Adressen.NewAdresse, already has a
        ' HauptTelefon entry at index 0, and its KontaktID is -1.
        Assert.Equal(-1, New Adresse().HauptTelefon(0).KontaktID)
    End Sub

    ''' <summary>
    ''' The server is disposed before the test database it uses.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSrv.Dispose()
        m_oDb.Dispose()
    End Sub
End Class
