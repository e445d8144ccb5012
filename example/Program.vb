Imports System.Globalization
Imports ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv

''' <summary>
''' Does the host program's part: opens each part's start class on an AppPath folder that holds
''' alvedor.db and prints what comes back.
''' Usage: Example AppPath PersonalNr "yyyy-MM-dd HH:mm" "yyyy-MM-dd HH:mm"
''' </summary>
Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 4 Then
            Console.WriteLine("Aufruf: Example AppPath PersonalNr ""yyyy-MM-dd HH:mm"" ""yyyy-MM-dd HH:mm""")
            Return 1
        End If
        Dim sAppPath As String = IO.Path.GetFullPath(args(0)).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim sLogin As String = "Firma" & vbTab & Environment.UserName
        Dim nPersNr As Integer = CInt(args(1))
        Dim dVon As Date = Date.ParseExact(args(2), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        Dim dBis As Date = Date.ParseExact(args(3), "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)

        ' Part 002: planned working hours of the technician.
        Dim oRAZ As New clsSollRAZermitteln
        oRAZ.Init(sAppPath, sLogin, False)
        Dim nStunden As Single, sMeldung As String = ""
        oRAZ.ermittleRAZ(dVon, dBis, nPersNr, nStunden, sMeldung)
        Console.WriteLine("Sollstunden ganze Tage:     " & nStunden & " " & sMeldung)
        oRAZ.ermittleRAZ(dVon, dBis, nPersNr, nStunden, sMeldung, "SILENT")
        Console.WriteLine("Sollstunden von/bis genau:  " & nStunden & " " & sMeldung)
        Dim sAnfang As String = "", sEnde As String = ""
        oRAZ.ermittleRAZanfangUndEnde(dVon, nPersNr, sAnfang, sEnde)
        Console.WriteLine("Arbeitszeit am " & dVon.ToShortDateString() & ": " & sAnfang & " - " & sEnde)
        oRAZ.Dispose()
        Return 0
    End Function

End Module
