Imports ALVEDOR.Monteursteuerung.bnNetGanttSrv

''' <summary>Part 003: technician scheduling, as the host calls it.</summary>
Public Class SchedulingTests
    Implements IDisposable

    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oTermine As New clsTermine()

    Public Sub New()
        Assert.True(m_oTermine.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oTermine.bNOMSGFORMobMonteur = True
    End Sub

    <Fact>
    Public Sub NewAppointmentIsFoundByItsID()
        Dim oNeu As New clsTermin With {.Kurzbezeichnung = "Wartung Heizung", .Typ = "W",
            .TerminVon = #1/5/2026 8:00:00 AM#, .TerminBis = #1/5/2026 12:00:00 PM#}
        Assert.True(m_oTermine.addNew(oNeu))
        Assert.True(oNeu.TerminID > 0)

        Dim oSuche As New clsTermin With {.TerminID = oNeu.TerminID}
        Assert.True(m_oTermine.Find(oSuche))
        Assert.Equal(1, m_oTermine.Count)
        Assert.Equal("Wartung Heizung", m_oTermine(0).Kurzbezeichnung)
        Assert.Equal(#1/5/2026 8:00:00 AM#, m_oTermine(0).TerminVon)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oDb.Dispose()
    End Sub
End Class
