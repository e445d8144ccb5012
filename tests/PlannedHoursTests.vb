Imports ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv

''' <summary>Part 002: planned working hours from a technician's schedule, breaks and holidays.</summary>
Public Class PlannedHoursTests
    Implements IDisposable

    Private ReadOnly m_oDb As New TestDb()
    ''' <summary>
    ''' This computes planned hours from the RegelArbeitsZeit, Personal and FeierTage rows seeded
    ''' below.
    ''' </summary>
    Private ReadOnly m_oRAZ As New clsSollRAZermitteln()

    Public Sub New()
        ' Mon-Fri 07:00-12:00 and 12:30-16:00 (8.5 h); Wednesday 2026-01-07 is a paid holiday.
        m_oDb.Run("INSERT INTO RegelArbeitsZeit (ID, MonVon1, MonBis1, MonVon2, MonBis2, DieVon1, DieBis1, DieVon2, DieBis2, " &
                  "MitVon1, MitBis1, MitVon2, MitBis2, DonVon1, DonBis1, DonVon2, DonBis2, FreVon1, FreBis1, FreVon2, FreBis2) VALUES " &
                  "(1, '07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00', " &
                  "'07:00','12:00','12:30','16:00', '07:00','12:00','12:30','16:00');" &
                  "INSERT INTO Personal (PersonalNr, fkRegelarbeitszeit) VALUES (100, 1), (101, NULL), (102, 99);" &
                  "INSERT INTO FeierTage VALUES ('20260107', '1', '07:00', '16:00')")
        ' Init runs after the rows have been inserted.
        m_oRAZ.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False)
    End Sub

    <Fact>
    Public Sub WholeDaysOfAWeekLessAPaidHoliday()
        ' ermittleRAZ returns its hours and its message through these two ByRef arguments.
        Dim nHours As Single, sMsg As String = Nothing
        ' The week runs from Monday 01/05 to Sunday 01/11 23:59. Five days of 8.5 h, minus the
        ' holiday Wednesday, give 4 × 8.5 = 34 h, and the weekend has no slots.
        m_oRAZ.ermittleRAZ(#1/5/2026#, #1/11/2026 11:59:00 PM#, 100, nHours, sMsg)
        Assert.Equal(4 * 8.5F, nHours)
        ' A successful run leaves the message empty.
        Assert.Equal("", sMsg)
    End Sub

    <Fact>
    Public Sub PartialFirstAndLastDay()
        Dim nHours As Single, sMsg As String = Nothing
        ' Monday from 10:00 (2 + 3.5 h), Tuesday until 14:00 (5 + 1.5 h).
        m_oRAZ.ermittleRAZ(#1/5/2026 10:00:00 AM#, #1/6/2026 2:00:00 PM#, 100, nHours, sMsg, "SILENT")
        ' Monday gives 2 + 3.5 = 5.5 h and Tuesday gives 5 + 1.5 = 6.5 h, so 12 h in total.
        Assert.Equal(12.0F, nHours)
        ' One day: from 13:00 to the day-end marker, before the first slot, after the last slot.
        m_oRAZ.ermittleRAZ(#1/5/2026 1:00:00 PM#, #1/5/2026 11:59:33 PM#, 100, nHours, sMsg, "SILENT")
        ' From 13:00 to the slot end at 16:00 is 3 h.
        Assert.Equal(3.0F, nHours)
        m_oRAZ.ermittleRAZ(#1/5/2026 6:00:00 AM#, #1/5/2026 10:00:00 AM#, 100, nHours, sMsg, "SILENT")
        ' The hour before 07:00 counts nothing, so 07:00-10:00 leaves 3 h.
        Assert.Equal(3.0F, nHours)
        m_oRAZ.ermittleRAZ(#1/5/2026 5:00:00 PM#, #1/5/2026 6:00:00 PM#, 100, nHours, sMsg, "SILENT")
        ' After 16:00 no slot is open, which gives 0.
        Assert.Equal(0F, nHours)
    End Sub

    <Fact>
    Public Sub FirstStartAndLastEndOfADay()
        Dim sStart As String = Nothing, sEnd As String = Nothing
        ' The method returns "OK" and passes the first slot start and the last slot end back
        ' through ByRef arguments.
        Assert.Equal("OK", m_oRAZ.ermittleRAZanfangUndEnde(#1/5/2026#, 100, sStart, sEnd))
        Assert.Equal("07:00", sStart)
        Assert.Equal("16:00", sEnd)
    End Sub

    <Theory>
    <InlineData(999, -1)>
    <InlineData(101, -2)>
    <InlineData(102, -3)>
    Public Sub UnknownTechnicianNoScheduleOrMissingSchedule(nTechnician As Integer, nExpected As Single)
        Dim nHours As Single, sMsg As String = Nothing
        m_oRAZ.ermittleRAZ(#1/5/2026#, #1/9/2026#, nTechnician, nHours, sMsg)
        ' An unknown personnel number gives -1, a NULL schedule gives -2, and schedule 99, which
        ' does not exist, gives -3. Each case also sets a message.
        Assert.Equal(nExpected, nHours)
        Assert.NotEqual("", sMsg)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oDb.Dispose()
    End Sub
End Class
