Imports ALVEDOR.Monteursteuerung.bnNetGanttSrv

''' <summary>Part 003: technician scheduling, as the host calls it.</summary>
Public Class SchedulingTests
    Implements IDisposable

    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oTermine As New clsTermine()
    ''' <summary>
    ''' This handles the people assigned to appointments, the MontStrgPers rows.
    ''' </summary>
    Private ReadOnly m_oUsers As New clsUsers()

    Public Sub New()
        Assert.True(m_oTermine.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oTermine.bNOMSGFORMobMonteur = True
        Assert.True(m_oUsers.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        ' The switch is set on this instance only. The overlap test creates a second clsUsers
        ' without it.
        m_oUsers.bohneMSGBoxenService = True
        ' Technicians 100 and 101 work Mon-Fri 07:00-12:00 and 12:30-16:00; 102 has no schedule.
        m_oDb.Run("INSERT INTO RegelArbeitsZeit (ID, MonVon1, MonBis1, MonVon2, MonBis2, DieVon1, DieBis1, DieVon2, DieBis2, " &
                  "MitVon1, MitBis1, MitVon2, MitBis2, DonVon1, DonBis1, DonVon2, DonBis2, FreVon1, FreBis1, FreVon2, FreBis2) VALUES " &
                  "(1, '07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00', " &
                  "'07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00');" &
                  "INSERT INTO Personal (PersonalNr, fkRegelarbeitszeit, BenutzerID, Name) VALUES " &
                  "(100, 1, 'MKR', 'Meier'), (101, 1, 'HUB', 'Huber'), (102, NULL, 'LEH', 'Lehmann');" &
                  "INSERT INTO logBenutzer VALUES ('ABC', 'Anna', 'Berg')")
    End Sub

    ''' <summary>Creates the appointment with addNew, then each person with clsUsers.addNew (a number as technician).</summary>
    Private Function Neu(ByVal oTermin As clsTermin, ByVal ParamArray sPersNr() As String) As clsTermin
        ' addNew fills TerminID, and the person rows below refer to it.
        Assert.True(m_oTermine.addNew(oTermin))
        For Each s As String In sPersNr
            ' A numeric entry is stored as a technician with PersArt 1. Any other entry is a login
            ' with PersArt 2.
            Assert.True(m_oUsers.addNew(New clsUser With {.fkTerminID = oTermin.TerminID, .PersNr = s, .PersArt = If(IsNumeric(s), 1, 2)}))
        Next
        Return oTermin
    End Function

    Private Function T(ByVal sText As String, ByVal dVon As Date, ByVal dBis As Date, Optional ByVal sTyp As String = "P") As clsTermin
        ' T defaults to type P and status "1", and several searches below filter on exactly these
        ' values.
        Return New clsTermin With {.Kurzbezeichnung = sText, .TerminVon = dVon, .TerminBis = dBis, .Typ = sTyp, .Status = "1"}
    End Function

    ''' <summary>The short texts of the appointments found, in their order.</summary>
    Private Function Texte() As String
        ' Every Find replaces the collection, so this reflects only the latest search.
        Return String.Join(",", Enumerable.Range(0, m_oTermine.Count).Select(Function(i) m_oTermine(i).Kurzbezeichnung))
    End Function

    ''' <summary>The personnel numbers of the people assigned to an appointment, in their order.</summary>
    Private Shared Function Personen(ByVal oTermin As clsTermin) As String
        Return String.Join(",", Enumerable.Range(0, oTermin.oUsers.Count).Select(Function(i) oTermin.oUsers(i).PersNr))
    End Function

    <Fact>
    Public Sub FindsAnAppointmentByIDOrByItsFields()
        Dim oNeu As clsTermin = Neu(New clsTermin With {.Kurzbezeichnung = "Wartung Heizung", .Typ = "W", .TypNr = "ANL-1",
            .TerminVon = #1/5/2026 8:00:00 AM#, .TerminBis = #1/5/2026 12:00:00 PM#}, "100")
        Neu(T("B", #1/6/2026 8:00#, #1/6/2026 9:00#))
        Assert.True(oNeu.TerminID > 0)

        Dim oSuche As New clsTermin With {.TerminID = oNeu.TerminID}
        Assert.True(m_oTermine.Find(oSuche))
        Assert.Equal(1, m_oTermine.Count)
        Assert.Equal("Wartung Heizung", m_oTermine(0).Kurzbezeichnung)
        Assert.Equal(#1/5/2026 8:00:00 AM#, m_oTermine(0).TerminVon)
        ' Find fills Art with "M" for this type-W appointment, although addNew was not given an
        ' Art.
        Assert.Equal("M", m_oTermine(0).Art)

        ' Field values given together must all match.
        Assert.True(m_oTermine.Find(New clsTermin With {.TypNr = "ANL-1", .Typ = "W"}))
        Assert.Equal("Wartung Heizung", Texte())
        ' Only B matches, because A has type W.
        Assert.True(m_oTermine.Find(New clsTermin With {.Typ = "P"}))
        Assert.Equal("B", Texte())
        ' A personnel number is matched through the person rows.
        Assert.True(m_oTermine.Find(New clsTermin With {.PersNr = "100"}))
        Assert.Equal("Wartung Heizung", Texte())
        ' When nothing matches, Find returns False.
        Assert.False(m_oTermine.Find(New clsTermin With {.TerminID = -1}))
    End Sub

    <Fact>
    Public Sub FindsByDateRangeAndOverlap()
        Dim oA As clsTermin = Neu(T("A", #1/7/2030 8:00#, #1/7/2030 12:00#))
        Neu(T("B", #1/8/2030 9:00#, #1/8/2030 11:00#))
        Neu(T("C", #3/4/2030 8:00#, #3/4/2030 16:00#))

        ' C lies in March, so the January range finds A and B.
        Assert.True(m_oTermine.Find(#1/1/2030#, #1/31/2030#))
        Assert.Equal("A,B", Texte())
        Assert.True(m_oTermine.Find(#3/4/2030#, #3/5/2030#))
        Assert.Equal("C", Texte())
        ' The last day of the range counts whole.
        Assert.True(m_oTermine.Find(#3/4/2030#, #3/4/2030#))
        ' An end date without a time still covers C's hours, 08:00 to 16:00.
        Assert.Equal("C", Texte())
        ' The window from 1/7 11:00 to 1/8 10:00 overlaps the end of A and the start of B.
        Assert.True(m_oTermine.FindUeberschneidungen(#1/7/2030 11:00#, #1/8/2030 10:00#))
        Assert.Equal("A,B", Texte())
        ' A ends at 12:00, before the window opens. The method still returns True, with an empty
        ' result.
        Assert.True(m_oTermine.FindUeberschneidungen(#1/7/2030 12:30#, #1/7/2030 13:00#))
        Assert.Equal(0, m_oTermine.Count)
        ' The third argument leaves out the appointment with that ID, so only B remains.
        Assert.True(m_oTermine.FindUeberschneidungen(#1/7/2030 11:00#, #1/8/2030 10:00#, oA.TerminID))
        Assert.Equal("B", Texte())
        ' FindDate takes the bounds as #-delimited date strings.
        Assert.True(m_oTermine.FindDate("#01/07/2030#", "#01/08/2030 23:59:59#"))
        Assert.Equal("A,B", Texte())
    End Sub

    <Fact>
    Public Sub FindsByStatusAndType()
        Dim oA As clsTermin = T("A", #1/7/2030 8:00#, #1/7/2030 12:00#)
        oA.BStatus = 2 : oA.BTyp = 3
        Neu(oA)
        Dim oB As clsTermin = T("B", #1/8/2030 9:00#, #1/8/2030 11:00#, "W")
        oB.Status = "4" : oB.BStatus = 5 : oB.BTyp = 6
        Neu(oB)
        Dim oC As clsTermin = T("C", #3/4/2030 8:00#, #3/4/2030 16:00#)
        oC.BStatus = 5
        Neu(oC)

        ' Status is given as a quoted list, so "'4'" finds B.
        Assert.True(m_oTermine.FindStatus("'4'", "", #1/1/2030#, #1/31/2030#))
        Assert.Equal("B", Texte())
        ' Either status 1 (A) or BStatus 5 (B) matches. C fits both but lies outside January.
        Assert.True(m_oTermine.FindStatus("'1'", "5", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A,B", Texte())
        ' Type P over January to March finds A and C, and B is excluded because it has type W.
        Assert.True(m_oTermine.Find("P", "", "", "", #1/1/2030#, #3/31/2030#))
        Assert.Equal("A,C", Texte())
        Assert.True(m_oTermine.Find("P", "", "", "", #3/1/2030#, #3/4/2030#))
        Assert.Equal("C", Texte())
        ' A BTyp of 6 matches only B.
        Assert.True(m_oTermine.Find("", "6", "", "", #1/1/2030#, #3/31/2030#))
        Assert.Equal("B", Texte())
        Assert.True(m_oTermine.Find("", "", "'1'", "5", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A,B", Texte())
        ' A type filter is combined with the status/BStatus condition, so B (type W) drops out.
        Assert.True(m_oTermine.Find("P", "", "'1'", "5", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A", Texte())
        ' BTyp 3 must hold together with status 4 or BStatus 2. A meets this through its BStatus,
        ' and B has status 4 but the wrong BTyp.
        Assert.True(m_oTermine.Find("", "3", "'4'", "2", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A", Texte())
        Assert.True(m_oTermine.Find(oA, "P", "", "'1'", "5", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A", Texte())
        ' Passing C, which lies outside the January range, yields nothing.
        Assert.True(m_oTermine.Find(oC, "", "", "", "", #1/1/2030#, #1/31/2030#))
        Assert.Equal(0, m_oTermine.Count)
        Assert.True(m_oTermine.FindFilter(oB, "W", #1/1/2030#, #1/31/2030#))
        Assert.Equal("B", Texte())
        ' B is of type W, so filtering for type P finds nothing.
        Assert.True(m_oTermine.FindFilter(oB, "P", #1/1/2030#, #1/31/2030#))
        Assert.Equal(0, m_oTermine.Count)
    End Sub

    <Fact>
    Public Sub FindsTheAppointmentsOfAPersonOrUser()
        Dim oA As clsTermin = T("A", #1/7/2030 8:00#, #1/7/2030 12:00#)
        oA.WV = True : oA.WVDatum = #1/20/2030#
        Neu(oA, "100")
        ' B is assigned only to the login MKR, which is technician 100's BenutzerID.
        Neu(T("B", #1/8/2030 8:00#, #1/8/2030 12:00#), "MKR")
        Neu(T("C", #1/9/2030 8:00#, #1/9/2030 12:00#), "101")
        Dim oD As clsTermin = T("D", #1/10/2030 8:00#, #1/10/2030 12:00#)
        oD.Status = "4"
        Neu(oD, "100")

        ' A search by number finds A and D but not B, which is linked only through the login.
        Assert.True(m_oTermine.Find("100", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A,D", Texte())
        ' This variant takes its bounds as date strings.
        Assert.True(m_oTermine.Find(New clsUser With {.PersNr = "101"}, "01/01/2030", "01/31/2030"))
        Assert.Equal("C", Texte())
        ' The Infocenter search by login also covers the login's personnel number 100, so it finds
        ' A, B and D.
        Assert.True(m_oTermine.FindInfocenter("MKR", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A,B,D", Texte())
        ' With a single date, only A, the appointment with WV set, is returned.
        Assert.True(m_oTermine.FindInfocenter("MKR", #1/15/2030#))
        Assert.Equal("A", Texte())
        ' D has status 4 and is not listed among the open appointments.
        Assert.True(m_oTermine.FindunerledigteTermine("MKR", #1/1/2030#, #1/31/2030#))
        Assert.Equal("A,B", Texte())
        Dim nAnzahl As Integer
        ' HUB maps to 101, which has only C, and the count comes back through nAnzahl.
        Assert.True(m_oTermine.FindunerledigteTermine("HUB", #1/1/2030#, #1/31/2030#, nAnzahl))
        Assert.Equal(1, nAnzahl)

        Dim sPersNr As String = ""
        ' A login resolves to its personnel number, and an unknown login returns False.
        Assert.True(m_oTermine.GetKorrBenutzer("HUB", sPersNr))
        Assert.Equal("101", sPersNr)
        Assert.False(m_oTermine.GetKorrBenutzer("XYZ", sPersNr))
    End Sub

    <Fact>
    Public Sub FindOfAUserKeepsToTheWindow()
        For Each nTag As Integer In {8, 9, 10, 11}
            Neu(T(CStr(nTag), New Date(2027, 3, nTag, 8, 0, 0), New Date(2027, 3, nTag, 12, 0, 0)), "101")
        Next
        ' The window from 03/09 to 03/10 23:59:59 leaves out the appointments on the 8th and the
        ' 11th.
        Assert.True(m_oTermine.Find(New clsUser With {.PersNr = "101"}, "03/09/2027", "03/10/2027 23:59:59"))
        Assert.Equal("9,10", Texte())
    End Sub

    <Fact>
    Public Sub FindsByOrderAddressAndSeries()
        Dim oA As clsTermin = T("A", #1/7/2030 8:00#, #1/7/2030 12:00#)
        oA.TypNr = "P-1" : oA.Adresse = "KUN1"
        Neu(oA, "100")
        Dim oB As clsTermin = T("B", #1/8/2030 8:00#, #1/8/2030 12:00#)
        oB.TypNr = "P-1" : oB.Adresse = "KUN1" : oB.Status = "4"
        Neu(oB)
        m_oDb.Run("INSERT INTO MontStrgTerminSerie VALUES (7, '2030-01-01 00:00:00', '2030-12-31 00:00:00', 'W1')")
        For Each s As String In {"D", "E", "F"}
            ' D falls on 1/14, E on 1/21 and F on 1/28, one week apart by letter.
            Dim d As Date = #1/14/2030 8:00#.AddDays(7 * (Asc(s) - Asc("D")))
            Dim o As clsTermin = T(s, d, d.AddHours(2))
            ' F keeps IDSerie 7 but is marked as removed from the series.
            o.TerminSerieID = If(s = "F", 0, 7) : o.IDSerie = 7 : o.ausSerieEntfernt = (s = "F")
            Neu(o)
        Next

        ' A search by order number finds A and B.
        Assert.True(m_oTermine.Find("P-1"))
        Assert.Equal("A,B", Texte())
        ' With False, B, which has status 4, is left out.
        Assert.True(m_oTermine.Find("P-1", False))
        Assert.Equal("A", Texte())
        ' The range 1/1-1/7 contains only A.
        Assert.True(m_oTermine.Find("P-1", "P", #1/1/2030#, #1/7/2030#))
        Assert.Equal("A", Texte())
        ' Date.MinValue for both bounds applies no date limit.
        Assert.True(m_oTermine.Find("P-1", "P", Date.MinValue, Date.MinValue))
        Assert.Equal("A,B", Texte())
        ' With False, only A is returned for the address, the same result as Find with False
        ' above.
        Assert.True(m_oTermine.FindAdresse("KUN1", False))
        Assert.Equal("A", Texte())
        ' With "~100" and True, the result is A, the appointment person 100 is on.
        Assert.True(m_oTermine.FindAdresse("~100", True))
        Assert.Equal("A", Texte())

        ' The series search finds D and E, and F, which was removed, is missing.
        Assert.True(m_oTermine.FindTerminSerie(7))
        Assert.Equal("D,E", Texte())
        ' D starts at 08:00 on 1/14, before the moment given, so only E remains.
        Assert.True(m_oTermine.FindTerminSerieUpdate(7, #1/14/2030 12:00#))
        Assert.Equal("E", Texte())
        Assert.True(m_oTermine.FindTerminSerieUpdate(-4, Today))
        Assert.Equal("D,E", Texte())
        ' TerminDauertermin is filled with W1 from the series row.
        Assert.Equal("W1", m_oTermine(1).TerminDauertermin)
        Assert.True(m_oTermine.FindTerminSerieUpdatekopierteTermine(7, #1/1/2030#))
        Assert.Equal("D", Texte())
        Assert.True(m_oTermine.FindTerminSerieUpdatekopierteTermine(-3, Today))
        Assert.Equal("D", Texte())
        Assert.True(m_oTermine.FindTerminSerieUpdatekopierteTermineEinzeln(7))
        Assert.Equal("D", Texte())
        Assert.Equal("W1", m_oTermine(0).TerminDauertermin)
        Assert.True(m_oTermine.FindSerie())
        Assert.Equal("E", Texte())
    End Sub

    <Fact>
    Public Sub CreatesAnAppointmentWithItsTechniciansAndTheirPlannedHours()
        ' 102 has no working time, so he adds no planned hours.
        Dim oA As clsTermin = Neu(T("A", #1/7/2030 8:00#, #1/7/2030 11:30#), "100", "101", "102")
        Assert.Equal(7.0, CDbl(m_oDb.Value("SELECT RAZ FROM MontStrgTermine WHERE TerminID = " & oA.TerminID)))
        Dim oLogin As New clsUser With {.fkTerminID = oA.TerminID, .PersNr = "LEH", .PersArt = 2}
        ' The login LEH is stored as its technician number 102 with PersArt 1.
        Assert.True(m_oUsers.addNew(oLogin, "A"))
        Assert.Equal("102|1", m_oDb.Value("SELECT PersNr || '|' || PersArt FROM MontStrgPers WHERE ID = " & oLogin.ID))

        ' Without the service switch the overlap check runs: another technician's appointment is no overlap.
        Dim oUsers As New clsUsers()
        oUsers.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False)
        Dim oB As clsTermin = Neu(T("B", #1/7/2030 10:00#, #1/7/2030 14:00#))
        ' ABC has no other appointment, so no overlap is found.
        Assert.True(oUsers.addNew(New clsUser With {.fkTerminID = oB.TerminID, .PersNr = "ABC", .PersArt = 2}))
        ' Until the ini entry exists, ohneMSGBoxen stays False.
        Assert.False(oUsers.ohneMSGBoxen)
        ' ohneTerminUeberschneidung=1 skips it, also for technician 100, who is busy at that time.
        IO.File.WriteAllText(m_oDb.AppPath & "bnContrl.ini", "[Monteursteuerung]" & vbCrLf & "ohneTerminUeberschneidung=1" & vbCrLf)
        ' After reading the entry, this clsUsers sets ohneMSGBoxen.
        Assert.True(oUsers.addNew(New clsUser With {.fkTerminID = oB.TerminID, .PersNr = "XYZ", .PersArt = 2}))
        Assert.True(oUsers.ohneMSGBoxen)
        ' Technician 100 is on A until 11:30, which overlaps B from 10:00, yet he is added.
        Assert.True(oUsers.addNew(New clsUser With {.fkTerminID = oB.TerminID, .PersNr = "100", .PersArt = 1}))
        Assert.Equal(3L, m_oDb.Value("SELECT COUNT(*) FROM MontStrgPers WHERE fkTerminID = " & oB.TerminID))
    End Sub

    <Fact>
    Public Sub SavesChangesAlsoOfAnAppointmentOnAMobileDevice()
        Dim oA As clsTermin = Neu(T("A", #1/7/2030 8:00#, #1/7/2030 12:00#))
        ' The Montjourn row with status 41 and the MontjournMobLog row make up the mobile-device
        ' case of the test name.
        m_oDb.Run("INSERT INTO Montjourn (MontJournID, TerminID, Status) VALUES (1, " & oA.TerminID & ", 41); INSERT INTO MontjournMobLog VALUES (1)")
        ' Each call reads the appointment back from the database.
        Dim oGespeichert As Func(Of clsTermin) = Function()
                                                     Assert.True(m_oTermine.Find(New clsTermin With {.TerminID = oA.TerminID}))
                                                     Return m_oTermine(0)
                                                 End Function

        oA.Kurzbezeichnung = "neu" : oA.Status = "4"
        Assert.True(m_oTermine.Save(oA))
        Assert.Equal("neu", oGespeichert().Kurzbezeichnung)
        Assert.Equal("4", oGespeichert().Status)
        ' Save records the Init user TEST as BenutzerIDEdit.
        Assert.Equal("TEST", oGespeichert().BenutzerIDEdit)

        oA.TerminVon = #1/8/2030 8:00# : oA.TerminBis = #1/8/2030 10:00# : oA.WV = True : oA.WVDatum = #1/20/2030#
        ' SaveAnzeige stores the times and the WV date.
        Assert.True(m_oTermine.SaveAnzeige(oA))
        Assert.Equal(#1/8/2030 10:00#, oGespeichert().TerminBis)
        Assert.Equal(#1/20/2030#, oGespeichert().WVDatum)

        oA.Kurzbezeichnung = "Gantt" : oA.TerminVon = #1/9/2030 8:00#
        Assert.True(m_oTermine.SaveAnzeigeGantt(oA))
        Assert.Equal("Gantt", oGespeichert().Kurzbezeichnung)
        Assert.Equal(#1/9/2030 8:00#, oGespeichert().TerminVon)

        oA.Typ = "R" : oA.TerminVon = #2/1/2030 8:00#
        ' SaveSerie stores the type but leaves the start at 1/9.
        Assert.True(m_oTermine.SaveSerie(oA))
        Assert.Equal("R", oGespeichert().Typ)
        Assert.Equal(#1/9/2030 8:00#, oGespeichert().TerminVon)

        ' With AlvedorTerminMonteur pointing to a file that does not exist, Save returns False. So
        ' Save reads bnContrl.ini when it is called.
        IO.File.WriteAllText(m_oDb.AppPath & "bnContrl.ini", "[Datenbanken]" & vbLf & "AlvedorTerminMonteur=" & m_oDb.AppPath & "fehlt.db" & vbLf)
        Assert.False(m_oTermine.Save(oA))
    End Sub

    <Fact>
    Public Sub DeletesAppointmentsAndTheirPeople()
        Dim oA As clsTermin = T("A", #1/7/2030 8:00#, #1/7/2030 12:00#, "W")
        oA.WartTerminNr = "WA-1"
        Neu(oA)
        m_oDb.Run("INSERT INTO WartAuftraege VALUES ('WA-1', " & oA.TerminID & ", '2030-01-07 00:00:00')")
        Dim oB As clsTermin = Neu(T("B", #1/8/2030 8:00#, #1/8/2030 12:00#))
        Dim oC As clsTermin = Neu(T("C", #1/9/2030 8:00#, #1/9/2030 12:00#), "100", "101", "ABC")

        ' Deleting A resets the maintenance order's link to -1 and clears its TerminDatum.
        Assert.True(m_oTermine.Delete(oA))
        Assert.Equal("-1|", m_oDb.Value("SELECT fkMontStrgTermine || '|' || IFNULL(TerminDatum, '') FROM WartAuftraege"))
        ' After DeleteSerie, only C remains in January.
        Assert.True(m_oTermine.DeleteSerie(oB))
        Assert.True(m_oTermine.Find(#1/1/2030#, #1/31/2030#))
        Assert.Equal("C", Texte())
        ' ID 0 returns False, and the ID of the deleted B returns True.
        Assert.False(m_oTermine.DeleteDamagedTermin(0))
        Assert.True(m_oTermine.DeleteDamagedTermin(oB.TerminID))

        ' oC.oUsers reflects this deletion, even though it was made through m_oUsers.
        Assert.True(m_oUsers.DeleteSelUser(New clsUser With {.fkTerminID = oC.TerminID, .PersNr = "101"}))
        Assert.Equal("100,ABC", Personen(oC))
        ' This removes exactly the row passed, which is person 100.
        Assert.True(m_oUsers.DeleteSelUserGantt(oC.oUsers(0)))
        Assert.Equal("ABC", oC.oUsers(0).PersNr)
        ' Given only fkTerminID, Delete removes every person of C.
        Assert.True(m_oUsers.Delete(New clsUser With {.fkTerminID = oC.TerminID}))
        Assert.Equal(0, oC.oUsers.Count)
        IO.File.WriteAllText(m_oDb.AppPath & "bnContrl.ini", "[Datenbanken]" & vbLf & "TerminDB=" & m_oDb.AppPath & "fehlt.db" & vbLf)
        ' With TerminDB pointing to a missing file, Delete returns False.
        Assert.False(m_oUsers.Delete(New clsUser With {.fkTerminID = oC.TerminID}))
    End Sub

    <Fact>
    Public Sub FindsAndChangesTheTechniciansOfAnAppointment()
        Dim oA As clsTermin = Neu(T("A", #1/7/2030 8:00#, #1/7/2030 12:00#), "100", "ABC")
        Neu(T("B", #1/8/2030 8:00#, #1/8/2030 12:00#), "101")

        ' With no arguments, Find returns all three person rows.
        Assert.True(m_oUsers.Find())
        Assert.Equal(3, m_oUsers.Count)
        Assert.True(m_oUsers.Find(oA.TerminID))
        Assert.Equal(2, m_oUsers.Count)
        Assert.True(m_oUsers.Find(New clsUser With {.fkTerminID = oA.TerminID}))
        Assert.Equal(2, m_oUsers.Count)
        Assert.True(m_oUsers.FindinclName(oA.TerminID))
        Assert.Equal(2, m_oUsers.Count)
        ' Only PersArt 1 rows count here, so technician 100 is found and not the login ABC.
        Assert.True(m_oUsers.FindMonteure(oA.TerminID))
        Assert.Equal("100", m_oUsers(0).PersNr)
        Assert.Equal(1, m_oUsers.Count)
        Assert.True(m_oUsers.FindPersNr("101", #1/1/2030#, #1/31/2030#))
        Assert.Equal(1, m_oUsers.Count)
        ' A range of a single day still finds B at 08:00 on that day.
        Assert.True(m_oUsers.FindPersNr("101", #1/8/2030#, #1/8/2030#))
        Assert.Equal(1, m_oUsers.Count)
        Dim oABC As clsUser = oA.oUsers(1)
        Assert.True(m_oUsers.FindPersID(oABC.ID))
        Assert.Equal("ABC", m_oUsers(0).PersNr)

        oABC.PersNr = "HUB"
        Assert.True(m_oUsers.Update(oABC))
        Assert.Equal("HUB", oA.oUsers(1).PersNr)
        m_oUsers.ohneMSGBoxen = True
        ' SaveAnzeige takes the row ID and PersArt as strings.
        Assert.True(m_oUsers.SaveAnzeige(CStr(oABC.ID), "LEH", "2"))
        Assert.Equal("LEH", oA.oUsers(1).PersNr)
        Assert.True(m_oUsers.Save(New clsUser With {.fkTerminID = oA.TerminID, .PersNr = "101", .PersArt = 1}))
        Assert.Equal("100,LEH,101", Personen(oA))
        ' Saving 100 again adds no second row. The list then shows 100 last.
        Assert.True(m_oUsers.Save(New clsUser With {.fkTerminID = oA.TerminID, .PersNr = "100", .PersArt = 1}))
        Assert.Equal("LEH,101,100", Personen(oA))
    End Sub

    <Fact>
    Public Sub SaveAnzeigeAddsThePlannedHoursToTheAppointmentOfTheRow()
        Dim oA As clsTermin = Neu(T("A", #3/8/2027 8:00#, #3/8/2027 12:00#), "101", "ABC")
        Dim oB As clsTermin = Neu(T("B", #3/9/2027 8:00#, #3/9/2027 12:00#), "ABC")
        Dim nZeile As Integer = oA.oUsers(1).ID
        ' The row ID of ABC on A equals B's TerminID. This checks that SaveAnzeige updates the
        ' hours of the row's own appointment, not of the appointment with that ID.
        Assert.Equal(oB.TerminID, nZeile)
        m_oUsers.ohneMSGBoxen = True
        Assert.True(m_oUsers.SaveAnzeige(CStr(nZeile), "100", "1"))
        Assert.Equal("100|1", m_oDb.Value("SELECT PersNr || '|' || PersArt FROM MontStrgPers WHERE ID = " & nZeile))
        ' On A, 101 and 100 each add 4 h for 08:00-12:00, and B's only person is a login, so B
        ' stays at 0.
        Assert.Equal(8.0, CDbl(m_oDb.Value("SELECT RAZ FROM MontStrgTermine WHERE TerminID = " & oA.TerminID)))
        Assert.Equal(0.0, CDbl(m_oDb.Value("SELECT RAZ FROM MontStrgTermine WHERE TerminID = " & oB.TerminID)))
    End Sub

    <Fact>
    Public Sub NameOfATechnicianOrALogin()
        ' A number gives Personal.Name, a login gives first and last name from logBenutzer joined
        ' by a space, and an unknown number gives "".
        Assert.Equal("Meier", New clsUser With {.PersNr = "100"}.PersName)
        Assert.Equal("Anna Berg", New clsUser With {.PersNr = "ABC"}.PersName)
        Assert.Equal("", New clsUser With {.PersNr = "999"}.PersName)
    End Sub

    <Fact>
    Public Sub PlannedAndActualHoursOfAnAppointment()
        m_oDb.Run("INSERT INTO Position VALUES ('P-1', 'P', 'X', NULL, 'Minuten', 90, 30, 2), ('P-1', 'P', 'X', NULL, 'Stunden', 1, 2, 1), " &
                  "('P-1', 'P', 'X', NULL, 'Arb.Einh', 50, 50, 1), ('P-1', 'Z', 'X', 5, 'Minuten', 60, 0, 1), " &
                  "('P-1', 'P', 'A', NULL, 'Stunden', 9, 9, 1), ('P-1', 'P', 'X', 3, 'Stunden', 9, 9, 1);" &
                  "INSERT INTO RegiePos VALUES ('R-1', 'P', 'X', NULL, 'Stunden', 2, 0, 3);" &
                  "INSERT INTO Wartvertraege VALUES ('ANL-1', 7.5)")
        ' P-1 sums to 9.0 from these Position rows and R-1 to 6.0 from RegiePos.
        Assert.Equal(9.0F, New clsTermin With {.Typ = "P", .Art = "P", .TypNr = "P-1"}.SollZeit)
        Assert.Equal(6.0F, New clsTermin With {.Typ = "R", .Art = "R", .TypNr = "R-1"}.SollZeit)
        ' Type W reads Wartvertraege, and an unknown contract or a missing TypNr gives -1.
        Assert.Equal(7.5F, New clsTermin With {.Typ = "W", .TypNr = "ANL-1"}.SollZeit)
        Assert.Equal(-1.0F, New clsTermin With {.Typ = "W", .TypNr = "ANL-2"}.SollZeit)
        Assert.Equal(-1.0F, New clsTermin With {.Typ = "P"}.SollZeit)

        ' Order P-9: Monday 2020-01-06 with two technicians and 102 without working time, Tuesday and Wednesday
        ' with one, and a Monday in 2030.
        For Each o As clsTermin In {T("A", #1/6/2020#, #1/6/2020 11:59:00 PM#), T("B", #1/7/2020#, #1/8/2020 11:59:00 PM#), T("C", #1/7/2030#, #1/7/2030 11:59:00 PM#)}
            o.TypNr = "P-9"
            Neu(o, If(o.Kurzbezeichnung = "A", {"100", "101", "102"}, {"100"}))
        Next
        Assert.True(m_oTermine.Find("P-9"))
        ' IstZeit totals all appointments of order P-9. The two-man Monday gives 2, Tuesday and
        ' Wednesday give 2, and the 2030 Monday gives 1, so 5 × 8.5.
        Assert.Equal(5 * 8.5F, m_oTermine(0).IstZeit)
        Assert.Equal(5 * 8.5F, m_oTermine(2).IstZeit)
        ' IstZeitAktuell leaves out the 2030 day's 8.5 h.
        Assert.Equal(4 * 8.5F, m_oTermine(2).IstZeitAktuell)
    End Sub

    <Fact>
    Public Sub SyncsByItemIDAndDate()
        Dim oA As clsTermin = Neu(T("A", #1/7/2030 8:00#, #1/7/2030 12:00#), "100")
        Neu(T("B", #1/8/2030 8:00#, #1/8/2030 12:00#))
        oA.SyncItemID = "X1" : oA.SyncDate = #12/1/2029 10:00#
        ' SaveSyncDateTobit stores the item ID and date, and Find returns the date as DatumEdit.
        Assert.True(m_oTermine.SaveSyncDateTobit(oA))
        Assert.True(m_oTermine.FindSyncItemID(New clsTermin With {.SyncItemID = "X1"}))
        Assert.Equal("A", Texte())
        Assert.Equal(#12/1/2029 10:00#, m_oTermine(0).DatumEdit)
        ' Without a SyncItemID, the search returns False.
        Assert.False(m_oTermine.FindSyncItemID(New clsTermin))

        oA.SyncDate = #12/2/2029 9:00#
        Assert.True(m_oTermine.SaveSyncDate(oA))
        Assert.True(m_oTermine.FindSyncItemID(oA))
        Assert.Equal(#12/2/2029 9:00#, m_oTermine(0).SyncDate)
        ' The person row keeps its own SyncDate.
        Assert.True(m_oUsers.SaveSyncDate(oA.oUsers(0).ID, #12/3/2029 9:00#))
        Assert.Equal(#12/3/2029 9:00#, oA.oUsers(0).SyncDate)
        ' An appointment that is no longer there is not reported as synced.
        Assert.False(m_oTermine.SaveSyncDate(New clsTermin With {.TerminID = 999}))
        Assert.False(m_oTermine.SaveSyncDateTobit(New clsTermin With {.TerminID = 999}))
    End Sub

    <Fact>
    Public Sub RightsOfTheUserForTheOverlapMessage()
        ' This stores a rights row for TEST, the user given to Init.
        m_oDb.Run("INSERT INTO [User] VALUES ('TEST', '" & New String("3"c, 321) & "1')")
        ' modRechte is reached through reflection by its full name, and Rechte is a shared method
        ' without arguments.
        Dim oRechte As Type = GetType(clsTermine).Assembly.GetType("ALVEDOR.Monteursteuerung.bnNetGanttSrv.modRechte")
        oRechte.GetMethod("Rechte").Invoke(Nothing, Nothing)
        ' For this row, Rechte sets the shared field Benutzer to 1.
        Assert.Equal(1, oRechte.GetField("Benutzer").GetValue(Nothing))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oDb.Dispose()
    End Sub
End Class
