Imports System.Globalization
Imports ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv

''' <summary>
''' Does the host program's part: opens a part's start class on an AppPath folder that holds
''' alvedor.db and prints what comes back.
''' </summary>
Module Program

    ''' <summary>
    ''' Each form matches one Case in Main, which checks both the command word and the argument
    ''' count.
    ''' </summary>
    Private Const USAGE As String =
        "Aufruf: Example AppPath stunden PersonalNr ""yyyy-MM-dd HH:mm"" ""yyyy-MM-dd HH:mm""" & vbLf &
        "        Example AppPath adresse Name Ort" & vbLf &
        "        Example AppPath termin PersonalNr ""yyyy-MM-dd HH:mm"" ""yyyy-MM-dd HH:mm""" & vbLf &
        "        Example AppPath verschieben TerminID"

    Function Main(ByVal args() As String) As Integer
        If args.Length < 3 Then
            Console.WriteLine(USAGE)
            Return 1
        End If
        ' The folder becomes an absolute path ending in exactly one separator, whether or not the
        ' argument had one.
        Dim sAppPath As String = IO.Path.GetFullPath(args(0)).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim sLogin As String = "Firma" & vbTab & Environment.UserName
        ' The lowercased command and the argument count form one key, so "Termin" with five
        ' arguments gives "termin/5", while a known command with the wrong count falls through to
        ' the usage text.
        Select Case args(1).ToLower() & "/" & args.Length
            Case "stunden/5"
                Stunden(sAppPath, sLogin, CInt(args(2)), Zeit(args(3)), Zeit(args(4)))
            Case "adresse/4"
                Addresses.Run(sAppPath, sLogin, args(2), args(3))
            Case "termin/5"
                Appointments.Run(sAppPath, sLogin, CInt(args(2)), Zeit(args(3)), Zeit(args(4)))
            Case "verschieben/3"
                MoveDialog.Run(sAppPath, sLogin, CInt(args(2)))
            Case Else
                Console.WriteLine(USAGE)
                Return 1
        End Select
        ' Exit code 0 means a command ran; 1 means the arguments did not match.
        Return 0
    End Function

    Private Function Zeit(ByVal s As String) As Date
        ' Only this exact pattern is accepted, read with the invariant culture; any other text
        ' makes ParseExact throw a FormatException.
        Return Date.ParseExact(s, "yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Part 002: planned working hours of the technician.</summary>
    Private Sub Stunden(ByVal sAppPath As String, ByVal sLogin As String, ByVal nPersNr As Integer, ByVal dVon As Date, ByVal dBis As Date)
        Dim oRAZ As New clsSollRAZermitteln
        oRAZ.Init(sAppPath, sLogin, False)
        Dim nStunden As Single, sMeldung As String = ""
        oRAZ.ermittleRAZ(dVon, dBis, nPersNr, nStunden, sMeldung)
        Console.WriteLine("Sollstunden ganze Tage:     " & nStunden & " " & sMeldung)
        ' The two calls differ only in the "SILENT" argument; the labels mark the first result as
        ' whole days and this one as the exact span.
        oRAZ.ermittleRAZ(dVon, dBis, nPersNr, nStunden, sMeldung, "SILENT")
        Console.WriteLine("Sollstunden von/bis genau:  " & nStunden & " " & sMeldung)
        Dim sAnfang As String = "", sEnde As String = ""
        ' Only the start day is used to get that day's working start and end.
        oRAZ.ermittleRAZanfangUndEnde(dVon, nPersNr, sAnfang, sEnde)
        Console.WriteLine("Arbeitszeit am " & dVon.ToShortDateString() & ": " & sAnfang & " - " & sEnde)
        oRAZ.Dispose()
    End Sub

End Module
