Imports ALVEDOR.Adressverwaltung.renmeLor

''' <summary>
''' Part 001, as the host calls it: opens an address server on the AppPath, saves a new address
''' with the given name and place, finds it again by its number and prints it.
''' </summary>
Module Addresses

    Public Sub Run(ByVal sAppPath As String, ByVal sLogin As String, ByVal sName As String, ByVal sOrt As String)
        Dim oSrv As New AddressServer()
        If Not oSrv.Init(sAppPath, sLogin, False, False) Then
            Console.WriteLine("Adress-Server: Init fehlgeschlagen")
            Return
        End If
        oSrv.SilentMode = True

        Dim oAdressen As New Adressen(oSrv)
        oAdressen.NewAdresse()
        Dim oNeu As Adresse = oAdressen(0)
        oNeu.AddressNumberAlpha = Left(sName.ToUpper(), 3)
        oNeu.Name = sName
        oNeu.Ort(0).Ort = sOrt
        If Not oAdressen.Save(oNeu, Adressen.enuAddressSave.AddressFull, False) Then
            Console.WriteLine("Adresse konnte nicht gespeichert werden")
        ElseIf oAdressen.Find(oNeu.AddressNumberCombined, Adressen.enuAddressRange.AddressFull) AndAlso oAdressen.Count = 1 Then
            With oAdressen(0)
                Console.WriteLine("Adresse " & .AddressNumberCombined & ": " & .Name & ", " & .Strasse & ", " & .Ort(0).Ort)
            End With
        Else
            Console.WriteLine("Adresse " & oNeu.AddressNumberCombined & " nicht gefunden")
        End If
        oSrv.Dispose()
    End Sub

End Module
