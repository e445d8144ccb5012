Imports ALVEDOR.Monteursteuerung.bnNetGanttSrv

''' <summary>
''' Does the host program's part for part 003's move-appointment dialog: reads the appointment,
''' opens the dialog through clsTermine and prints the times the host gets back.
''' </summary>
Module MoveDialog

    Public Sub Run(ByVal sAppPath As String, ByVal sLogin As String, ByVal nTerminID As Integer)
        Dim oTermine As New clsTermine
        oTermine.Init(sAppPath, sLogin, False, False)
        oTermine.Find(New clsTermin With {.TerminID = nTerminID})
        If oTermine.Count = 0 Then
            Console.WriteLine("Termin " & nTerminID & " nicht gefunden")
            oTermine.Dispose()
            Exit Sub
        End If
        Dim oTermin As clsTermin = oTermine(0)
        Console.WriteLine("Termin " & nTerminID & " bisher: " & oTermin.TerminVon & " - " & oTermin.TerminBis)
        oTermine.TerminVerschiebenMobMonteur(oTermin)
        Console.WriteLine("Termin " & nTerminID & " jetzt:  " & oTermin.TerminVon & " - " & oTermin.TerminBis)
        oTermine.Dispose()
    End Sub

End Module
