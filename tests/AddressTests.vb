Imports ALVEDOR.Adressverwaltung.renmeLor

''' <summary>Part 001: the address server, as the host calls it.</summary>
Public Class AddressTests
    Implements IDisposable

    Private ReadOnly m_oDb As New TestDb()
    Private ReadOnly m_oSrv As New AddressServer()

    Public Sub New()
        Assert.True(m_oSrv.Init(m_oDb.AppPath, "Firma" & vbTab & "TEST", False, False))
        m_oSrv.SilentMode = True
    End Sub

    ''' <summary>A new, filled address of the list, as the host builds one before Save.</summary>
    Private Function NeueAdresse(ByVal oAdressen As Adressen, ByVal sAdrNrA As String, ByVal sName As String, ByVal sOrt As String) As Adresse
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

    <Fact>
    Public Sub SavedAddressIsFoundByItsNumber()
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

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oSrv.Dispose()
        m_oDb.Dispose()
    End Sub
End Class
