Imports ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv
Imports ALVEDOR.Monteursteuerung.bnNetGanttSrv

''' <summary>
''' Part 003 as the host calls it: creates an appointment with one technician, finds the appointments
''' of those days and prints each with its technicians and their planned hours (part 002).
''' </summary>
Module Appointments

    Public Sub Run(ByVal sAppPath As String, ByVal sLogin As String, ByVal nPersNr As Integer, ByVal dVon As Date, ByVal dBis As Date)
        Dim oTermine As New clsTermine
        oTermine.Init(sAppPath, sLogin, False, False)
        oTermine.bNOMSGFORMobMonteur = True
        Dim oNeu As New clsTermin With {.Kurzbezeichnung = "Beispieltermin", .Typ = "O", .TerminVon = dVon, .TerminBis = dBis}
        oTermine.addNew(oNeu)
        ' ohneMSGBoxen: no overlap question, and the planned hours are added to the appointment silently.
        Dim oUsers As New clsUsers
        oUsers.Init(sAppPath, sLogin, False, False)
        oUsers.ohneMSGBoxen = True
        oUsers.addNew(New clsUser With {.fkTerminID = oNeu.TerminID, .PersNr = CStr(nPersNr), .PersArt = 1})
        Console.WriteLine("Neuer Termin: " & oNeu.TerminID)

        ' The range bounds are whole days: from the first day's midnight to the midnight after the last.
        oTermine.Find(dVon.Date, dBis.Date)
        For i As Integer = 0 To oTermine.Count - 1
            With oTermine(i)
                Console.WriteLine("Termin " & .TerminID & ": " & .TerminVon & " - " & .TerminBis & " " & .Kurzbezeichnung)
                Dim oMonteure As clsUsers = .oUsers
                For j As Integer = 0 To oMonteure.Count - 1
                    Dim nStunden As Single, sMeldung As String = ""
                    If oMonteure(j).PersArt = 1 Then
                        Dim oRAZ As New clsSollRAZermitteln
                        oRAZ.Init(sAppPath, sLogin, False)
                        oRAZ.ermittleRAZ(.TerminVon, .TerminBis, oMonteure(j).PersNr, nStunden, sMeldung, "SILENT")
                        oRAZ.Dispose()
                    End If
                    Console.WriteLine("  Monteur " & oMonteure(j).PersNr & " " & oMonteure(j).PersName & ": " & nStunden & " Sollstunden " & sMeldung)
                Next
            End With
        Next
    End Sub

End Module
