Imports System.Windows.Forms
Imports ALVEDOR.Monteursteuerung.bnNetGanttSrv
Imports C1.Win.C1Input

''' <summary>Part 003: the move-appointment dialog, opened through clsTermine as the host opens it.</summary>
Public Class MoveDialogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so every test starts with its own
    ''' TestDb and clsTermine, and Dispose releases both.
    ''' </summary>
    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oTermine As New clsTermine()
    ''' <summary>
    ''' This holds the ID that addNew gave the seeded appointment. Verlauf and the database checks
    ''' filter by it.
    ''' </summary>
    Private m_nTerminID As Integer

    Public Sub New()
        ' Init has to succeed before any other call. The second argument joins a firm and the user
        ' name TEST with a tab, and TEST later shows up as Createuser in the move history.
        Assert.True(m_oTermine.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oTermine.bNOMSGFORMobMonteur = True
        ' These rows are the source of the dialog's address line "Subunternehmer GmbH;Hauptstr.
        ' 1;Musterstadt;0711 1234;0171 5555". Place 7 supplies the town, and SUB1's Kontakt1 and
        ' Kontakt2 point to contacts 10 and 11. Technician 100 carries AdrKuerzel MON1, which has
        ' contact 20.
        m_oDb.Run("INSERT INTO adrOrte (OrtID, Land, PLZ, PLZN, Ort, OrtTyp) VALUES (7, 'D', '12345', 12345, 'Musterstadt', 0);" &
            "INSERT INTO adrAdressen (AdrNrGes, AdrNrA, AdrNrN, AdressArt, Anrede, Name, StrASse, Ort, OrtPstf, Kontakt1, Kontakt2, Kontakt3, BriefAnrede, Selekt1, Selekt2, Bank)" &
            " VALUES ('SUB1', 'SUB', 1, 1, -1, 'Subunternehmer GmbH', 'Hauptstr. 1', 7, -1, 10, 11, -1, -1, -1, -1, -1);" &
            "INSERT INTO adrKontakte (KontaktId, AdrNrGes, KontaktArt, KontaktArtTyp, Kontakt, KontaktName, Bemerkung, TelNrN, AnsprechpartnerId) VALUES" &
            " (10, 'SUB1', 0, 1, '0711 1234', 'Ø', '', '07111234', -1), (11, 'SUB1', 4, 1, '0171 5555', 'Ø', '', '01715555', -1)," &
            " (20, 'MON1', 4, 1, '0172 9999', 'Ø', '', '01729999', -1);" &
            "INSERT INTO Personal (PersonalNr, Name, AdrKuerzel) VALUES (100, 'Maier', 'MON1');")
        ' The stored times, 03/02 08:00-12:00, come back as the dialog's "Bisher" line and as the
        ' Alt columns of the history row.
        Dim oTermin As New clsTermin With {.Kurzbezeichnung = "Wartung Heizung", .Typ = "W", .TypNr = "A-4711", .Adresse = "SUB1",
            .Beschreibung = "Kessel", .TerminVon = #3/2/2026 8:00:00 AM#, .TerminBis = #3/2/2026 12:00:00 PM#}
        Assert.True(m_oTermine.addNew(oTermin))
        ' addNew writes the new ID into the object it was given.
        m_nTerminID = oTermin.TerminID
        ' This assigns technician 100 (PersArt 1), and the SMS test expects "an 100" as the
        ' recipient.
        m_oDb.Run("INSERT INTO MontStrgPers (fkTerminID, PersNr, PersArt) VALUES (" & m_nTerminID & ", '100', 1)")
    End Sub

    ''' <summary>
    ''' The host's call with the proposed times 03/03 09:00-13:00; aktion works the shown dialog like a
    ''' person. The call returns whether the move was saved; this returns the appointment it hands back.
    ''' </summary>
    Private Function Verschieben(ByVal aktion As Action(Of Form), Optional ByVal bGespeichert As Boolean = True) As clsTermin
        ' The proposed times are a day and an hour later than the stored ones, so a test can tell
        ' which of the two the dialog shows.
        Dim oTermin As New clsTermin With {.TerminID = m_nTerminID, .Adresse = "SUB1", .TypNr = "A-4711", .Beschreibung = "Kessel",
            .TerminVon = #3/3/2026 9:00:00 AM#, .TerminBis = #3/3/2026 1:00:00 PM#}
        Dim oFehler As Exception = Nothing
        ' The test's actions run from a Windows Forms timer tick on the UI thread while
        ' TerminVerschiebenMobMonteur waits for the dialog. Without the timer, nothing would drive
        ' the form.
        Dim oTimer As New Timer With {.Interval = 100}
        AddHandler oTimer.Tick, Sub()
                                    ' The timer stops before the actions start, so they run once
                                    ' even if the dialog stays open past the next interval.
                                    oTimer.Stop()
                                    ' The dialog is found by its form name. If no such form is
                                    ' open, f is Nothing and aktion fails, and that failure is
                                    ' reported through oFehler.
                                    Dim f As Form = Application.OpenForms("frmTerminverschieben")
                                    Try
                                        aktion(f)
                                    Catch ex As Exception
                                        ' An exception thrown inside the tick would not reach the
                                        ' test through the waiting call, so it is kept here and
                                        ' rethrown after the call returns.
                                        oFehler = ex
                                    Finally
                                        ' Closing here lets the host call return even when an
                                        ' assertion failed. After a save the form may already be
                                        ' closed and disposed, hence the checks.
                                        If f IsNot Nothing AndAlso Not f.IsDisposed Then f.Close()
                                    End Try
                                End Sub
        oTimer.Start()
        ' The result tells whether the move was saved: True after bnnetspeichern, False after
        ' bnnetschliessen.
        Assert.Equal(bGespeichert, m_oTermine.TerminVerschiebenMobMonteur(oTermin))
        oTimer.Dispose()
        ' The dialog's failure is wrapped as the inner exception, so its assertion message still
        ' reaches the test output.
        If oFehler IsNot Nothing Then Throw New Exception("Fehler im Dialog", oFehler)
        ' This is the same object that was handed to the call, so it shows what the call wrote
        ' back into it.
        Return oTermin
    End Function

    ''' <summary>
    ''' The control is searched for by name through the whole control tree. An unknown name throws
    ''' at index 0, and a control of another type fails the cast.
    ''' </summary>
    Private Shared Function Feld(Of T As Control)(ByVal f As Form, ByVal sName As String) As T
        Return CType(f.Controls.Find(sName, True)(0), T)
    End Function

    Private Function Verlauf(ByVal sSpalte As String) As Object
        ' sSpalte goes into the SQL unchanged, so callers can pass count(*) or expressions joined
        ' with ||.
        Return m_oDb.Value("SELECT " & sSpalte & " FROM MontStrgTerminVerschiebungMM WHERE fkTerminID = " & m_nTerminID)
    End Function

    <Fact>
    Public Sub MoveShowsAppointmentAndSavesChangedDateAndTime()
        Dim oZurueck As clsTermin = Verschieben(
            Sub(f)
                ' The date editor shows the proposed start, not the stored one.
                Assert.Equal(#3/3/2026 9:00:00 AM#, Feld(Of C1DateEdit)(f, "jsccStartDate").Value)
                Assert.Equal(#3/3/2026 1:00:00 PM#, Feld(Of C1DateEdit)(f, "jsccEndTime").Value)
                Dim sText As String = Feld(Of TextBox)(f, "txtInterneBemerkung").Text
                ' The expected dates are formed by VB's implicit Date-to-String conversion in the
                ' current culture.
                Assert.Contains("Bisher: " & #3/2/2026 8:00:00 AM# & " Bis " & #3/2/2026 12:00:00 PM#, sText)
                Assert.Contains("Subunternehmer GmbH;Hauptstr. 1;Musterstadt;0711 1234;0171 5555", sText)
                ' a day picked in the calendar, then times as typed into the time editors
                Feld(Of C1DateEdit)(f, "jsccStartDate").Value = #3/5/2026 9:00:00 AM#
                ' This time editor holds 03/03, yet the saved start is 03/05 10:30. The day comes
                ' from jsccStartDate and only the time of day from jsccStartTime.
                Feld(Of C1DateEdit)(f, "jsccStartTime").Value = #3/3/2026 10:30:00 AM#
                ' In the same way, 15:00 is joined with the chosen day 03/05, which gives 03/05
                ' 15:00.
                Feld(Of C1DateEdit)(f, "jsccEndTime").Value = #3/3/2026 3:00:00 PM#
                Feld(Of Button)(f, "bnnetspeichern").PerformClick()
                ' A save hides the dialog by itself.
                Assert.False(f.Visible)
            End Sub)
        Assert.Equal(#3/5/2026 10:30:00 AM#, oZurueck.TerminVon)
        Assert.Equal(#3/5/2026 3:00:00 PM#, oZurueck.TerminBis)
        ' One saved move writes exactly one history row.
        Assert.Equal(1L, Verlauf("count(*)"))
        ' The history keeps old and new times as yyyy-MM-dd HH:mm:ss text, then the Init user.
        Assert.Equal("2026-03-02 08:00:00|2026-03-02 12:00:00|2026-03-05 10:30:00|2026-03-05 15:00:00|TEST",
                     Verlauf("TerminVonAlt || '|' || TerminBisAlt || '|' || TerminVonNeu || '|' || TerminBisNeu || '|' || Createuser"))
        ' No SMS was chosen, so no sms.log exists.
        Assert.False(IO.File.Exists(m_oDb.AppPath & "sms.log"))
    End Sub

    <Fact>
    Public Sub SmsGoesToTheTechnicianAtTheChosenSendTime()
        Dim sZeitpunkt As String = ""
        Verschieben(Sub(f)
                        Feld(Of CheckBox)(f, "rdbSMS").Checked = True
                        Feld(Of CheckBox)(f, "chkZeitpunkt").Checked = True
                        Feld(Of C1DateEdit)(f, "jsccVersendezeitpunkt").Value = #3/2/2026 7:00:00 PM#
                        ' The send time is captured as the editor displays it, because the log
                        ' line contains that text.
                        sZeitpunkt = Feld(Of C1DateEdit)(f, "jsccVersendezeitpunkt").Text
                        Feld(Of Button)(f, "bnnetspeichern").PerformClick()
                    End Sub)
        Dim sZeile As String = IO.File.ReadAllText(m_oDb.AppPath & "sms.log")
        ' The recipient is the technician's personnel number 100, written between tabs.
        Assert.Contains(vbTab & "an 100" & vbTab, sZeile)
        Assert.Contains("Subunternehmer GmbH;Hauptstr. 1;Musterstadt", sZeile)
        ' The line ends with the send time after SENDEZEITPUNKT=, followed by a newline.
        Assert.EndsWith("Optionen: SENDEZEITPUNKT=" & sZeitpunkt & Environment.NewLine, sZeile)
        Assert.Contains("19:00", sZeitpunkt)
        Assert.Equal(1L, Verlauf("count(*)"))
    End Sub

    <Fact>
    Public Sub ClosingWithoutSavingLeavesTheData()
        Dim oZurueck As clsTermin = Verschieben(Sub(f)
                                                    Feld(Of CheckBox)(f, "rdbSMS").Checked = True
                                                    Feld(Of C1DateEdit)(f, "jsccStartDate").Value = #3/5/2026 9:00:00 AM#
                                                    ' Closing discards the changes, even though SMS and
                                                    ' a new day were set.
                                                    Feld(Of Button)(f, "bnnetschliessen").PerformClick()
                                                End Sub, False)
        ' Closing writes the stored start back into the passed object, replacing the proposed
        ' 03/03 09:00.
        Assert.Equal(#3/2/2026 8:00:00 AM#, oZurueck.TerminVon)
        Assert.Equal(0L, Verlauf("count(*)"))
        Assert.False(IO.File.Exists(m_oDb.AppPath & "sms.log"))
        ' The appointment row in the database still has its old start.
        Assert.Equal(#3/2/2026 8:00:00 AM#, m_oDb.Value("SELECT TerminVon FROM MontStrgTermine WHERE TerminID = " & m_nTerminID))
    End Sub

    <Fact>
    Public Sub MovesAnAppointmentThatHasNoDateYet()
        ' With both times cleared, the dialog shows the "kein Termin vereinbart" text in place of
        ' the Bisher line.
        m_oDb.Run("UPDATE MontStrgTermine SET TerminVon = NULL, TerminBis = NULL WHERE TerminID = " & m_nTerminID)
        Dim oZurueck As clsTermin = Verschieben(Sub(f)
                                                    Assert.Contains("Bisher: kein Termin vereinbart", Feld(Of TextBox)(f, "txtInterneBemerkung").Text)
                                                    Feld(Of Button)(f, "bnnetspeichern").PerformClick()
                                                End Sub)
        ' Saving without edits keeps the proposed start.
        Assert.Equal(#3/3/2026 9:00:00 AM#, oZurueck.TerminVon)
        Assert.Equal(1L, Verlauf("count(*)"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' clsTermine is disposed before the database it works on.
        m_oTermine.Dispose()
        m_oDb.Dispose()
    End Sub
End Class
