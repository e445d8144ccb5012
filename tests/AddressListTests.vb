Imports ALVEDOR.Adressverwaltung.renmeLor

''' <summary>Part 001: the master-data lists, as the host calls them.</summary>
Public Class AddressListTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each Fact, so every test starts with its own
    ''' TestDb and AddressServer, and the ID counts below start at 1.
    ''' </summary>
    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oSrv As New AddressServer()

    Public Sub New()
        ' The login is a tab-separated pair of two texts, and the test expects Init to report
        ' success before any list is used.
        Assert.True(m_oSrv.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oSrv.SilentMode = True
    End Sub

    <Fact>
    Public Sub SalutationList()
        Dim oListe As New Anreden(m_oSrv)
        ' NewAnrede leaves a blank entry at index 0, which the test fills in place and then hands
        ' to Add.
        oListe.NewAnrede()
        Dim oHerr As Salutation = oListe(0)
        oHerr.Anrede = "Herr"
        oHerr.Status = Salutation.enuStatus.statShow
        oHerr.BriefAnredeID = 7
        ' Add returns the new database ID, so on the empty table the three entries get 1, 2 and 3
        ' in insert order.
        Assert.Equal(1, oListe.Add(oHerr))
        Dim oFrau As New Salutation With {.Anrede = "Frau", .Status = Salutation.enuStatus.statShow, .BriefAnredeID = 7}
        Assert.Equal(2, oListe.Add(oFrau))
        Assert.Equal(3, oListe.Add(New Salutation With {.Anrede = "Firma"}))
        Assert.Equal(2, oListe.IndexFromId(2))
        ' The in-memory search ignores case, because "FRAU" finds the entry stored as "Frau" and
        ' gives its ID 2.
        Assert.Equal(2, oListe.Exists("FRAU", enuSearchType.SearchArray))
        Assert.Equal(3, oListe.Exists("Firma", enuSearchType.SearchDatabase))

        ' Find without arguments is expected to return only the two statShow entries, with Frau
        ' ahead of Herr although Herr was added first; "Firma" has no status set and only FindAll
        ' brings it back.
        Assert.True(oListe.Find())
        Assert.Equal(2, oListe.Count)
        Assert.Equal("Frau", oListe(0).Anrede)
        Assert.True(oListe.FindAll())
        Assert.Equal(3, oListe.Count)
        ' Find with an ID loads just that row, and the BriefAnredeID 7 given to Add comes back
        ' from the database.
        Assert.True(oListe.Find(2))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(7, oListe(0).BriefAnredeID)

        oFrau = New Salutation With {.AnredeID = 2, .Anrede = "Frau Dr.", .Status = Salutation.enuStatus.statHide, .BriefAnredeID = 7}
        ' Update takes a list index plus an object that carries the AnredeID, and the next line
        ' reads the table directly to show the row was written.
        Assert.True(oListe.Update(0, oFrau))
        Assert.Equal("Frau Dr.", m_oDb.Value("SELECT Anrede FROM adrAnreden WHERE AnredeID = 2"))
        ' The row is changed behind the list's back so that Refresh(0) has to re-read index 0 from
        ' the database.
        m_oDb.Run("UPDATE adrAnreden SET Anrede = 'Frau Prof.' WHERE AnredeID = 2")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Frau Prof.", oListe(0).Anrede)

        ' FindAll comes first so that the list holds every entry whose BriefAnredeID is reset; the
        ' reset must change both the list (-1) and the table (no row left with 7).
        Assert.True(oListe.FindAll())
        Assert.True(oListe.ResetBriefAnredeId(7))
        Assert.Equal(-1, oListe(oListe.IndexFromId(1)).BriefAnredeID)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrAnreden WHERE BriefAnredeId = 7"))

        ' Two of the three addresses use salutation 1, which is the count AddressCount(1) must
        ' return.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, Anrede) VALUES ('A1', 1), ('A2', 1), ('B1', 2)")
        Assert.Equal(2, oListe.AddressCount(1))
        ' Delete takes a list index, which is why IndexFromId turns ID 3 into one, and it removes
        ' the entry from the list and the row from the table.
        Assert.True(oListe.Delete(oListe.IndexFromId(3)))
        Assert.Equal(2, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrAnreden WHERE AnredeID = 3"))
    End Sub

    <Fact>
    Public Sub LetterSalutationList()
        Dim oListe As New BriefAnreden(m_oSrv)
        oListe.NewBriefAnrede()
        ' The $A, $V and $N placeholders are the ones that ReplaceBriefAnredeShortCut fills at the
        ' end of this test.
        oListe(0).BriefAnredeRaw = "Sehr geehrter $A $V $N"
        oListe(0).Status = LetterSalutation.enuStatus.statShow
        Assert.Equal(1, oListe.Add(oListe(0)))
        Assert.Equal(2, oListe.Add(New LetterSalutation With {.BriefAnredeRaw = "Hallo $V", .Status = LetterSalutation.enuStatus.statShow}))
        Assert.Equal(3, oListe.Add(New LetterSalutation With {.BriefAnredeRaw = "Guten Tag"}))
        Assert.Equal(2, oListe.Exists("HALLO $V", enuSearchType.SearchArray))
        Assert.Equal(3, oListe.Exists("Guten Tag", enuSearchType.SearchDatabase))

        ' Only the two statShow entries are expected, with "Hallo $V" first although it was added
        ' second.
        Assert.True(oListe.Find())
        Assert.Equal(2, oListe.Count)
        Assert.Equal("Hallo $V", oListe(0).BriefAnredeRaw)
        Assert.True(oListe.FindAll())
        Assert.Equal(3, oListe.Count)
        Assert.True(oListe.Find(1))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(LetterSalutation.enuStatus.statShow, oListe(0).Status)
        ' The update object sets no Status, and the test checks only that the text reaches the
        ' BriefAnrede column of row 1.
        Assert.True(oListe.Update(0, New LetterSalutation With {.BriefAnredeID = 1, .BriefAnredeRaw = "Lieber $V"}))
        Assert.Equal("Lieber $V", m_oDb.Value("SELECT BriefAnrede FROM adrBriefAnreden WHERE BriefAnredeID = 1"))
        m_oDb.Run("UPDATE adrBriefAnreden SET BriefAnrede = 'Liebe $V' WHERE BriefAnredeID = 1")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Liebe $V", oListe(0).BriefAnredeRaw)

        ' Two of the three addresses point to letter salutation 2, so AddressCount(2) must be 2.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, BriefAnrede) VALUES ('A1', 1), ('A2', 2), ('A3', 2)")
        Assert.Equal(2, oListe.AddressCount(2))
        Assert.True(oListe.FindAll())
        Assert.True(oListe.Delete(oListe.IndexFromId(3)))
        Assert.Equal(2, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrBriefAnreden WHERE BriefAnredeID = 3"))
        ' A taken ID is raised to the next free one.
        Assert.Equal(3, oListe.Add(New LetterSalutation With {.BriefAnredeID = 1, .BriefAnredeRaw = "Moin"}))

        Dim oAdressen As New Adressen(m_oSrv)
        oAdressen.NewAdresse()
        oAdressen(0).Vorname = "Eva"
        oAdressen(0).Name = "Muster"
        oAdressen(0).Anrede(0).Anrede = "Frau"
        ' $A takes the address's salutation "Frau", $V the first name "Eva" and $N the surname
        ' "Muster", while the literal text stays as it is.
        Assert.Equal("Sehr geehrter Frau Eva Muster", oAdressen.ReplaceBriefAnredeShortCut("Sehr geehrter $A $V $N", oAdressen(0)))
    End Sub

    <Fact>
    Public Sub PlaceList()
        ' Orte is built without a server, which is assigned through AdressServer before the first
        ' call.
        Dim oListe As New Orte()
        oListe.AdressServer = m_oSrv
        oListe.NewOrt()
        oListe(0).Land = "D"
        oListe(0).PLZ = "12345"
        oListe(0).Ort = "Musterstadt"
        Assert.Equal(1, oListe.Add(oListe(0)))
        ' Land, PLZ and Ort repeat entry 1, yet the Postfach type makes it a separate entry with
        ' ID 2.
        Assert.Equal(2, oListe.Add(New Location With {.Land = "D", .PLZ = "12345", .Ort = "Musterstadt", .Typ = Location.LocationType.Postfach}))
        Assert.Equal(3, oListe.Add(New Location With {.Land = "CH", .PLZ = "CH-8001", .Ort = "Zürich"}))
        ' The database search ignores case in the country and the place, and "8001" matches the
        ' stored "CH-8001".
        Assert.Equal(3, oListe.Exists("ch", "8001", "zürich", Location.LocationType.Strasse, enuSearchType.SearchDatabase))

        ' Unlike salutations, the plain Find is expected to return all three places.
        Assert.True(oListe.Find())
        Assert.Equal(3, oListe.Count)
        Assert.Equal(2, oListe.Exists("D", "12345", "musterstadt", Location.LocationType.Postfach, enuSearchType.SearchArray))
        Assert.Equal(3, oListe.Exists("CH", "8001", "Zürich", Location.LocationType.Strasse, enuSearchType.SearchArray))
        ' With the Strasse type, postcode 12345 yields ID 1 first, not the Postfach entry 2 that
        ' has the same postcode.
        Assert.True(oListe.Find("12345", "D", Location.LocationType.Strasse))
        Assert.Equal(1, oListe(0).OrtId)
        ' An "ort:" prefix makes the first argument a place name, and the entry that comes back
        ' carries the postcode "CH-8001".
        Assert.True(oListe.Find("ort:Zürich", "", Location.LocationType.Strasse))
        Assert.Equal("CH-8001", oListe(0).PLZ)
        Assert.True(oListe.Find(2, Location.LocationType.Postfach))
        Assert.Equal(Location.LocationType.Postfach, oListe(0).Typ)

        ' Besides the PLZ text, the update also writes PLZN, which the next line reads back as the
        ' number 12346.
        Assert.True(oListe.Update(0, New Location With {.OrtId = 2, .Land = "D", .PLZ = "12346", .Ort = "Musterstadt", .Typ = Location.LocationType.Postfach}))
        Assert.Equal(12346L, m_oDb.Value("SELECT PLZN FROM adrOrte WHERE OrtID = 2"))
        m_oDb.Run("UPDATE adrOrte SET Ort = 'Musterdorf' WHERE OrtID = 2")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Musterdorf", oListe(0).Ort)

        ' A1 and A2 both use place 1 in column Ort (A1 also uses place 2 as OrtPstf), so
        ' AddressCount(1) is 2.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, Ort, OrtPstf) VALUES ('A1', 1, 2), ('A2', 1, -1), ('A3', 3, -1)")
        Assert.Equal(2, oListe.AddressCount(1))
        ' The CH entry, ID 3, is expected at index 0, so Delete(0) removes it.
        Assert.True(oListe.Find())
        Assert.Equal(3, oListe(0).OrtId)
        Assert.True(oListe.Delete(0))
        Assert.Equal(2, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrOrte WHERE OrtID = 3"))

        ' GetLaenderBezeichnung maps the country code "CH" to the name "Schweiz".
        Assert.Equal("Schweiz", oListe.GetLaenderBezeichnung("CH"))
    End Sub

    <Fact>
    Public Sub BankList()
        Dim oListe As New Banken(m_oSrv)
        oListe.NewBank()
        oListe(0).Bank = "Sparkasse Musterstadt"
        ' The BLZ is given with spaces, and BLZN is stored with the digits only, 37050198, as the
        ' check below shows.
        oListe(0).BLZ = "370 501 98"
        oListe(0).BIC = "COLSDE33"
        Assert.Equal(1, oListe.Add(oListe(0)))
        Assert.Equal(2, oListe.Add(New Bank With {.Bank = "Volksbank", .BLZ = "100 900 00", .BIC = "BEVODEBB"}))
        ' Without a BLZ the numeric BLZN is expected to come back as -1.
        Assert.Equal(3, oListe.Add(New Bank With {.Bank = "Postbank", .BIC = "PBNKDEFF"}))
        Assert.Equal(37050198L, m_oDb.Value("SELECT BLZN FROM adrBanken WHERE BankId = 1"))
        ' Exists takes the BIC first and the bank name second, and both match without regard to
        ' case.
        Assert.Equal(2, oListe.Exists("bevodebb", "VOLKSBANK", enuSearchType.SearchArray))
        Assert.Equal(3, oListe.Exists("PBNKDEFF", "Postbank", enuSearchType.SearchDatabase))

        ' Postbank is expected first although it was added last.
        Assert.True(oListe.Find())
        Assert.Equal("Postbank", oListe(0).Bank)
        Assert.Equal(-1, oListe(0).BLZN)
        ' A text argument searches by BIC, an Integer argument by bank ID.
        Assert.True(oListe.Find("BEVODEBB"))
        Assert.Equal(10090000, oListe(0).BLZN)
        Assert.True(oListe.Find(1))
        Assert.Equal("COLSDE33", oListe(0).BIC)
        ' Unlike the salutation list, the bank Update takes no index, and it changes the loaded
        ' entry as well as the table.
        Assert.True(oListe.Update(New Bank With {.BankID = 1, .Bank = "Stadtsparkasse", .BLZ = "370 501 99", .BIC = "COLSDE33"}))
        Assert.Equal("Stadtsparkasse", oListe(0).Bank)
        Assert.Equal(37050199L, m_oDb.Value("SELECT BLZN FROM adrBanken WHERE BankId = 1"))
        m_oDb.Run("UPDATE adrBanken SET Bank = 'Kreissparkasse' WHERE BankId = 1")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Kreissparkasse", oListe(0).Bank)

        ' Two addresses use bank 3, and AddressCount(3) must count exactly these.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, Bank) VALUES ('A1', 3), ('A2', 3), ('A3', 1)")
        Assert.Equal(2, oListe.AddressCount(3))
        ' After the rename the order is expected to be Kreissparkasse, Postbank, Volksbank, so
        ' Postbank sits at index 1 and Volksbank moves up once it is deleted.
        Assert.True(oListe.Find())
        Assert.Equal("Postbank", oListe(1).Bank)
        Assert.True(oListe.Delete(1))
        Assert.Equal("Volksbank", oListe(1).Bank)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrBanken WHERE BankId = 3"))
    End Sub

    <Fact>
    Public Sub SelectionList()
        Dim oListe As New Selekts()
        oListe.AdressServer = m_oSrv
        ' The blank entry from NewSelekt(Selekt1) carries selection index 1, which is why
        ' Exists("Kunde", 1) finds it below with ID 1.
        oListe.NewSelekt(Selekts.enuSelektIndex.Selekt1)
        oListe(0).Selekt = "Kunde"
        Assert.Equal(1, oListe.Add(oListe(0)))
        Assert.Equal(2, oListe.Add(New Selection With {.Selekt = "Lieferant", .SelektIndex = 1}))
        ' The same name under selection index 2 is a separate entry with ID 3, so the search
        ' always needs both the name and the index.
        Assert.Equal(3, oListe.Add(New Selection With {.Selekt = "Kunde", .SelektIndex = 2}))
        Assert.Equal(3, oListe.Exists("KUNDE", 2, enuSearchType.SearchArray))
        Assert.Equal(1, oListe.Exists("Kunde", 1, enuSearchType.SearchDatabase))
        ' "Lieferant" exists only under index 1, so the search under index 2 returns -1.
        Assert.Equal(-1, oListe.Exists("Lieferant", 2, enuSearchType.SearchDatabase))

        Assert.True(oListe.Find(Selekts.enuSelektIndex.Selekt1))
        Assert.Equal(2, oListe.Count)
        Assert.Equal("Lieferant", oListe(1).Selekt)
        Assert.True(oListe.Find(Selekts.enuSelektIndex.Selekt2))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(3, oListe(0).SelektId)
        ' Find with an index and an ID loads the single entry ID 2, which the update below then
        ' changes at index 0.
        Assert.True(oListe.Find(Selekts.enuSelektIndex.Selekt1, 2))
        Assert.Equal("Lieferant", oListe(0).Selekt)
        Assert.True(oListe.Update(New Selection With {.SelektId = 2, .Selekt = "Partner", .SelektIndex = 1}))
        Assert.Equal("Partner", oListe(0).Selekt)
        Assert.Equal("Partner", m_oDb.Value("SELECT Selekt FROM adrSelekts WHERE SelektID = 2"))
        m_oDb.Run("UPDATE adrSelekts SET Selekt = 'Händler' WHERE SelektID = 2")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("Händler", oListe(0).Selekt)

        ' AddressCount(1, 1) counts Selekt1 = 1 (A1 and A2), and AddressCount(3, 2) counts Selekt2
        ' = 3 (A1 and A3), so both are 2.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, Selekt1, Selekt2) VALUES ('A1', 1, 3), ('A2', 1, -1), ('A3', 2, 3)")
        Assert.Equal(2, oListe.AddressCount(1, 1))
        Assert.Equal(2, oListe.AddressCount(3, 2))
        Assert.True(oListe.Delete(0))
        Assert.Equal(0, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrSelekts WHERE SelektID = 2"))
        ' A taken ID gives way to a new one.
        Assert.Equal(4, oListe.Add(New Selection With {.SelektId = 1, .Selekt = "Partner", .SelektIndex = 1}))
    End Sub

    <Fact>
    Public Sub ContactList()
        Dim oListe As New Kontakte(m_oSrv)
        ' NewKontakt gets -1, and the blank entry it adds is filled at index 0 before Add.
        oListe.NewKontakt(-1)
        oListe(0).AdrNrGes = "MUE1"
        oListe(0).KontaktArt = Contact.enuKontaktArt.Telefon
        ' The number is typed with a slash, spaces and a hyphen, yet TelNrN keeps only its digits,
        ' 022112345.
        oListe(0).Kontakt = "0221 / 12 34-5"
        Assert.Equal(1, oListe.Add(oListe(0)))
        Assert.Equal(2, oListe.Add(New Contact With {.AdrNrGes = "MUE1", .KontaktArt = Contact.enuKontaktArt.Mail, .Kontakt = "info@mueller.de", .Name = "Büro"}))
        ' This contact has no name, and the check two lines down expects KontaktName to be stored
        ' as "Ø".
        Assert.Equal(3, oListe.Add(New Contact With {.AdrNrGes = "SCH1", .KontaktArt = Contact.enuKontaktArt.Fax, .Kontakt = "0221-999"}))
        Assert.Equal("022112345", m_oDb.Value("SELECT TelNrN FROM adrKontakte WHERE KontaktId = 1"))
        Assert.Equal("Ø", m_oDb.Value("SELECT KontaktName FROM adrKontakte WHERE KontaktId = 3"))

        ' A single text argument selects the contacts of one address; MUE1 has the telephone and
        ' the mail entry.
        Assert.True(oListe.Find("MUE1"))
        Assert.Equal(2, oListe.Count)
        Assert.Equal(Contact.enuKontaktArt.Mail, oListe(1).KontaktArt)
        Assert.Equal("022112345", oListe(0).TelNrN)
        Assert.Equal(1, oListe.IndexFromId(2))
        ' The third argument is a comma-separated list of digit-only numbers, so the MUE1
        ' telephone and the SCH1 fax ("0221-999") are both found.
        Assert.True(oListe.Find("", "", "022112345,0221999"))
        Assert.Equal(2, oListe.Count)
        Assert.Equal("SCH1", oListe(1).AdrNrGes)
        Assert.True(oListe.Find("Büro", "info@mueller.de", ""))
        Assert.Equal(1, oListe.Count)
        ' The number stands beside the contact text as its alternative, never beside the name.
        Assert.True(oListe.Find("Büro", "", "022112345"))
        Assert.Equal(0, oListe.Count)
        ' "0221-12345" does not equal the stored contact text, but the number 022112345 matches,
        ' so one contact is found.
        Assert.True(oListe.Find("", "0221-12345", "022112345"))
        Assert.Equal(1, oListe.Count)

        Assert.True(oListe.Find("MUE1"))
        Assert.True(oListe.Update(New Contact With {.KontaktID = 2, .AdrNrGes = "MUE1", .KontaktArt = Contact.enuKontaktArt.Mail, .Kontakt = "mail@mueller.de", .Name = "Büro"}))
        Assert.Equal("mail@mueller.de", oListe(1).Kontakt)
        Assert.Equal("mail@mueller.de", m_oDb.Value("SELECT Kontakt FROM adrKontakte WHERE KontaktId = 2"))
        ' UpdateAnsprechpartner works on list index 0 and sets the contact-person ID, the
        ' KontaktArtTyp and the name together.
        Assert.True(oListe.UpdateAnsprechpartner(0, 7, Contact.enuKontaktArtTyp.geschäftlich, "Hans Müller"))
        Assert.Equal(7, oListe(0).AnsprechpartnerID)
        Assert.Equal("Hans Müller", oListe(0).Name)
        m_oDb.Run("UPDATE adrKontakte SET Bemerkung = 'nur vormittags' WHERE KontaktId = 1")
        Assert.True(oListe.Refresh(0))
        Assert.Equal("nur vormittags", oListe(0).Bemerkung)
        ' An Integer argument searches by contact-person ID, the value 7 set two steps above.
        Assert.True(oListe.Find(7))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(Contact.enuKontaktArtTyp.geschäftlich, oListe(0).KontaktArtTyp)

        Assert.True(oListe.Delete(0))
        Assert.Equal(0, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrKontakte WHERE KontaktId = 1"))
    End Sub

    <Fact>
    Public Sub ContactPersonList()
        ' The salutation row is inserted by hand because the contact person refers to it only by
        ' AnredeID 1.
        m_oDb.Run("INSERT INTO adrAnreden (AnredeID, Anrede, AnredeStatus, BriefAnredeId) VALUES (1, 'Herr', 1, -1)")
        Dim oListe As New Ansprechpartnern()
        oListe.AdressServer = m_oSrv
        Dim oHans As New Ansprechpartner(m_oSrv) With {.AdrNrGes = "MUE1", .Nachname = "Müller", .Vorname = "Hans", .BenutzerFeld1 = "Einkauf"}
        oHans.Anrede(0).AnredeID = 1
        ' Add returns the new ID, and the next add must get the next one, nHans + 1.
        Dim nHans As Integer = oListe.Add(oHans)
        Assert.True(nHans > 0)
        Dim nEva As Integer = oListe.Add(New Ansprechpartner(m_oSrv) With {.AdrNrGes = "MUE1", .Vorname = "Eva"})
        Assert.Equal(nHans + 1, nEva)
        ' The added entries stay in the list in insert order, so Eva is at index 1.
        Assert.Equal(nEva, oListe(1).AnsprechpartnerID)
        oListe.Add(New Ansprechpartner(m_oSrv) With {.AdrNrGes = "SCH1", .Nachname = "Schulz"})
        ' This contact is linked to Hans through AnsprechpartnerId, which lets the load below
        ' return it and the delete below remove it.
        m_oDb.Run("INSERT INTO adrKontakte (KontaktId, AdrNrGes, KontaktArt, KontaktArtTyp, Kontakt, KontaktName, Bemerkung, TelNrN, AnsprechpartnerId) VALUES (1, 'MUE1', 2, 1, 'hans@mueller.de', 'Hans', '', '-1', " & nHans & ")")

        Assert.True(oListe.Find("MUE1"))
        Assert.Equal(2, oListe.Count)
        ' NameToString gives "Nachname, Vorname", the first name alone when there is no surname,
        ' and "n/a" when both are empty.
        Assert.Equal("Eva", oListe(0).NameToString())
        Assert.Equal("Müller, Hans", oListe(1).NameToString())
        Assert.Equal("Herr", oListe(1).Anrede(0).Anrede)
        Assert.Equal("hans@mueller.de", oListe(1).Kontakte(0).Kontakt)
        Assert.Equal("n/a", New Ansprechpartner().NameToString())

        Dim oEva As Ansprechpartner = oListe(0)
        oEva.Nachname = "Schmidt"
        ' Update takes the changed object itself, with no index.
        Assert.True(oListe.Update(oEva))
        Assert.Equal("Schmidt", m_oDb.Value("SELECT Nachname FROM adrAnsprechpartner WHERE AnsprechpartnerId = " & nEva))
        Assert.True(oListe.Find(nEva))
        Assert.Equal(1, oListe.Count)
        Assert.Equal("Schmidt, Eva", oListe(0).NameToString())

        Assert.True(oListe.Find("MUE1"))
        ' Unlike most lists here, Delete takes the contact-person ID; it removes Hans from the
        ' list and also deletes his contact row.
        Assert.True(oListe.Delete(nHans))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(nEva, oListe(0).AnsprechpartnerID)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrAnsprechpartner WHERE AnsprechpartnerId = " & nHans))
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrKontakte"))
        ' A fresh list with nothing loaded can still delete by ID, leaving only the SCH1 person in
        ' the table.
        Assert.True(New Ansprechpartnern(m_oSrv).Delete(nEva))
        Assert.Equal(1L, m_oDb.Value("SELECT COUNT(*) FROM adrAnsprechpartner"))
    End Sub

    <Fact>
    Public Sub DiscountList()
        ' The address row carries a general discount of 2.5 and excluded cost types "3;7", which
        ' the discount list reads below.
        m_oDb.Run("INSERT INTO adrAdressen (AdrNrGes, GenerellerNachlASs, AusgenommeneKostenarten) VALUES ('MUE1', 2.5, '3;7')")
        Dim oListe As New Rabatte(m_oSrv)
        oListe.NewRabatt()
        With oListe.Item(0)
            .AdrNrGes = "MUE1"
            .RabattGruppe = "A"
            .Rabatt = 10.5
        End With
        ' The key returned by Add is AdrNrGes, then Katalog, then RabattGruppe: "MUE1" + "" + "A"
        ' gives "MUE1A", and with catalog K1 it gives "MUE1K1A".
        Assert.Equal("MUE1A", oListe.Add(oListe.Item(0)))
        Assert.Equal("MUE1K1A", oListe.Add(New Discount With {.AdrNrGes = "MUE1", .Katalog = "K1", .RabattGruppe = "A", .Rabatt = 12}))
        Assert.Equal("MUE1K1B", oListe.Add(New Discount With {.AdrNrGes = "MUE1", .Katalog = "K1", .RabattGruppe = "B", .Rabatt = 5}))
        oListe.Add(New Discount With {.AdrNrGes = "SCH1", .RabattGruppe = "A", .Rabatt = 3})
        Assert.Equal(2, oListe.IndexFromKey("MUE1K1A"))
        ' Exists takes the group before the catalog and ignores case, so ("mue1", "b", "k1") finds
        ' MUE1K1B.
        Assert.Equal("MUE1K1B", oListe.Exists("mue1", "b", "k1", enuSearchType.SearchArray))
        Assert.Equal("MUE1K1A", oListe.Exists("MUE1", "A", "K1", enuSearchType.SearchDatabase))

        Assert.True(oListe.Find("MUE1"))
        Assert.Equal(3, oListe.Count)
        Assert.Equal(12.0, oListe.Item(oListe.IndexFromKey("MUE1K1A")).Rabatt)
        ' The group filter keeps MUE1A and MUE1K1A, and the K1 entry sits at index 1.
        Assert.True(oListe.Find("MUE1", "A"))
        Assert.Equal(2, oListe.Count)
        Assert.Equal("K1", oListe.Item(1).Katalog)

        ' The update finds its entry by RabattKey, and both the loaded Item(1) and the table show
        ' the new rate of 15.
        Assert.True(oListe.Update(New Discount With {.RabattKey = "MUE1K1A", .AdrNrGes = "MUE1", .Katalog = "K1", .RabattGruppe = "A", .Rabatt = 15}))
        Assert.Equal(15.0, oListe.Item(1).Rabatt)
        Assert.Equal(15.0, m_oDb.Value("SELECT Rabatt FROM adrRabatte WHERE RabattKey = 'MUE1K1A'"))
        m_oDb.Run("UPDATE adrRabatte SET Rabatt = 11 WHERE RabattKey = 'MUE1A'")
        Assert.True(oListe.Refresh(0))
        Assert.Equal(11.0, oListe.Item(0).Rabatt)
        Assert.True(oListe.Delete(0))
        Assert.Equal(1, oListe.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrRabatte WHERE RabattKey = 'MUE1A'"))

        ' The general discount changes only in adrAdressen, so RefreshGenerellerNachlass must read
        ' it from there: 4 and "9".
        m_oDb.Run("UPDATE adrAdressen SET GenerellerNachlASs = 4, AusgenommeneKostenarten = '9' WHERE AdrNrGes = 'MUE1'")
        Assert.True(oListe.RefreshGenerellerNachlass("MUE1"))
        Assert.Equal(4.0, oListe.GenerellerNachlass)
        Assert.Equal("9", oListe.AusgenommeneKostenarten)
        ' The value is zeroed first so that the assertion shows FindGenerellerNachlass loads it
        ' again as well.
        oListe.GenerellerNachlass = 0
        Assert.True(oListe.FindGenerellerNachlass("MUE1"))
        Assert.Equal(4.0, oListe.GenerellerNachlass)
    End Sub

    <Fact>
    Public Sub SpecialFactorList()
        Dim oListe As New SonderFaktoren()
        oListe.AdressServer = m_oSrv
        oListe.NewSonderFaktor()
        With oListe.Item(0)
            .AdrNrGes = "MUE1"
            .KostenArt = 3
            .SonderFaktor = 1.25
            .Material = 1
        End With
        ' The key is AdrNrGes, an underscore and KostenArt: MUE1 with cost type 3 gives "MUE1_3".
        Assert.Equal("MUE1_3", oListe.Add(oListe.Item(0)))
        Assert.Equal("MUE1_7", oListe.Add(New SpecialFactor With {.AdrNrGes = "MUE1", .KostenArt = 7, .SonderFaktor = 0.9, .Lohn = 1}))
        Assert.Equal("SCH1_3", oListe.Add(New SpecialFactor With {.AdrNrGes = "SCH1", .KostenArt = 3, .SonderFaktor = 2}))
        Assert.Equal(2, oListe.IndexFromKey("MUE1_7"))
        ' Exists takes the cost type as text, "7", and ignores the case of the address number.
        Assert.Equal("MUE1_7", oListe.Exists("mue1", "7", enuSearchType.SearchArray))
        Assert.Equal("SCH1_3", oListe.Exists("SCH1", "3", enuSearchType.SearchDatabase))

        Assert.True(oListe.Find("MUE1"))
        Assert.Equal(2, oListe.Count)
        Assert.Equal(1.25, oListe.Item(0).SonderFaktor)
        Assert.Equal(1, oListe.Item(1).Lohn)
        ' The update finds its entry by SonderFaktorKey, and Material 1 is read back from the
        ' table as a Long.
        Assert.True(oListe.Update(New SpecialFactor With {.SonderFaktorKey = "MUE1_7", .AdrNrGes = "MUE1", .KostenArt = 7, .SonderFaktor = 0.8, .Material = 1, .Lohn = 1}))
        Assert.Equal(0.8, oListe.Item(1).SonderFaktor)
        Assert.Equal(1L, m_oDb.Value("SELECT Material FROM adrSonderFaktoren WHERE SonderFaktorKey = 'MUE1_7'"))
        m_oDb.Run("UPDATE adrSonderFaktoren SET SonderFaktor = 1.5 WHERE SonderFaktorKey = 'MUE1_3'")
        Assert.True(oListe.Refresh(0))
        Assert.Equal(1.5, oListe.Item(0).SonderFaktor)
        Assert.True(oListe.Delete(0))
        Assert.Equal(1, oListe.Count)
        Assert.Equal("MUE1_7", oListe.Item(0).SonderFaktorKey)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrSonderFaktoren WHERE SonderFaktorKey = 'MUE1_3'"))
        ' Delete with an address number removes every factor of MUE1, leaving only SCH1_3 in the
        ' table.
        Assert.True(oListe.Delete("MUE1"))
        Assert.Equal(1L, m_oDb.Value("SELECT COUNT(*) FROM adrSonderFaktoren"))
    End Sub

    <Fact>
    Public Sub DistributionLists()
        Dim oListen As New Verteilern(m_oSrv)
        oListen.NewVerteiler()
        oListen(0).Verteiler = "Weihnachtskarten"
        Assert.Equal(1, oListen.Add(oListen(0)))
        Assert.Equal(2, oListen.Add(New AddressDistributor With {.Verteiler = "Newsletter"}))
        Assert.Equal(3, oListen.Add(New AddressDistributor With {.Verteiler = "Messe"}))
        Assert.Equal(2, oListen.Exists("NEWSLETTER", enuSearchType.SearchArray))
        Assert.Equal(3, oListen.Exists("Messe", enuSearchType.SearchDatabase))
        ' The expected order is Messe, Newsletter, Weihnachtskarten, so ID 1 ends up at index 2.
        Assert.True(oListen.Find())
        Assert.Equal(3, oListen.Count)
        Assert.Equal("Messe", oListen(0).Verteiler)
        Assert.Equal(2, oListen.IndexFromId(1))
        Assert.True(oListen.Update(New AddressDistributor With {.VerteilerID = 3, .Verteiler = "Messe 2027"}))
        Assert.Equal("Messe 2027", oListen(0).Verteiler)
        m_oDb.Run("UPDATE adrVerteiler SET Verteiler = 'Hausmesse' WHERE VerteilerID = 3")
        Assert.True(oListen.Refresh(0))
        Assert.Equal("Hausmesse", oListen(0).Verteiler)
        Assert.True(oListen.Find(2))
        Assert.Equal("Newsletter", oListen(0).Verteiler)

        Dim oZuordnungen As New AdressVerteilern()
        oZuordnungen.AdressServer = m_oSrv
        ' Each pair is an address number and a distributor ID.
        For Each oPaar In {("MUE1", 1), ("MUE1", 2), ("SCH1", 2)}
            Dim oNeu As New AdressVerteiler(m_oSrv) With {.AdrNrGes = oPaar.Item1}
            ' The distributor is loaded into the new assignment by its ID before the assignment is
            ' added.
            Assert.True(oNeu.Verteiler.Find(oPaar.Item2))
            ' Here Add reports success as a Boolean instead of returning an ID.
            Assert.True(oZuordnungen.Add(oNeu))
        Next
        ' The key joins the address number and the distributor ID padded to six digits: MUE1 and 2
        ' give "MUE1000002".
        Assert.Equal("MUE1000002", oZuordnungen.Item(1).AdressVerteilerKey)
        Assert.True(oZuordnungen.Exists("mue1", 2, enuSearchType.SearchArray))
        Assert.True(oZuordnungen.Exists("SCH1", 2, enuSearchType.SearchDatabase))
        Assert.False(oZuordnungen.Exists("SCH1", 1, enuSearchType.SearchDatabase))

        ' An Integer argument selects the assignments of one distributor, here MUE1 and SCH1 for
        ' ID 2, and each carries its loaded distributor.
        Assert.True(oZuordnungen.Find(2))
        Assert.Equal(2, oZuordnungen.Count)
        Assert.Equal("Newsletter", oZuordnungen.Item(1).Verteiler(0).Verteiler)
        Assert.True(oZuordnungen.Find("MUE1"))
        Assert.Equal(2, oZuordnungen.Count)
        Assert.Equal(1, oZuordnungen.Item(0).Verteiler(0).VerteilerID)
        ' After removing the pair (MUE1, 1) only the assignment to distributor 2 stays in the
        ' list.
        Assert.True(oZuordnungen.Delete("MUE1", 1))
        Assert.Equal(1, oZuordnungen.Count)
        Assert.Equal(2, oZuordnungen.Item(0).Verteiler(0).VerteilerID)
        ' SCH1 is not in the loaded list, so the count stays 1 while the call still returns True.
        Assert.True(oZuordnungen.Delete("SCH1", 2))
        Assert.Equal(1, oZuordnungen.Count)
        ' A fresh, empty list removes the last pair from the table, so the Delete("MUE1") that
        ' follows finds no row left yet still returns True and empties the list.
        Assert.True(New AdressVerteilern(m_oSrv).Delete("MUE1", 2))
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrAdressVerteiler"))
        Assert.True(oZuordnungen.Delete("MUE1"))
        Assert.Equal(0, oZuordnungen.Count)

        Assert.True(oListen.Find())
        ' Distributor deletion takes a list index again, here the one holding ID 3.
        Assert.True(oListen.Delete(oListen.IndexFromId(3)))
        Assert.Equal(2, oListen.Count)
        Assert.Equal(0L, m_oDb.Value("SELECT COUNT(*) FROM adrVerteiler WHERE VerteilerID = 3"))
    End Sub

    ''' <summary>
    ''' The server, which was started on the database's AppPath, is disposed before the database
    ''' itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSrv.Dispose()
        m_oDb.Dispose()
    End Sub
End Class
