' Computes how many hours a person identified by iMonteur is scheduled to work over a date range,
' using the RegelArbeitsZeit row assigned to them, and also reports a given day's first start and
' last end from that schedule. Each calculation method opens the personnel database afresh, reads
' the Personal row, follows fkRegelarbeitszeit to one RegelArbeitsZeit row, and closes the
' database again on each of its return paths. Each weekday holds up to three slots stored as
' "HH:mm" text, and text equal to "00:00" is treated as an unused slot. Whole days sum their slots
' and subtract paid FeierTage hours; a first or last day that starts or ends off-schedule is
' clipped to the slots, and the pauses between slots are deducted. The recordsets are fields
' shared by all helpers, so StartEndeZeitFeststellen only works after the RegelArbeitsZeit query,
' and checkeWoTag fills the sRS_global fields that the holiday pause deduction after it reads.
Imports ALVEDOR.Basics.bnNETBasis.clsBnNETErrorLog
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETDBConnect

Public Class clsSollRAZermitteln
    Implements IDisposable
    ''' <summary>
    ''' Connection to the personnel database; db_personal_oeffnen replaces it with a new instance on
    ''' every call, and each calculation closes it before returning.
    ''' </summary>
    Private db_pers As clsConnDB
    ''' <summary>
    ''' Holds the Personal row for the requested iMonteur; only fkRegelarbeitszeit is read from it.
    ''' </summary>
    Private rsPers As clsConnRS
    ''' <summary>
    ''' Holds the single RegelArbeitsZeit row whose weekday slot columns StartEndeZeitFeststellen
    ''' reads; every slot helper depends on this query having run.
    ''' </summary>
    Private rsRegelAZ As clsConnRS
    ''' <summary>
    ''' Reused for each per-day FeierTage lookup in checkeObWoTagIstFeiertag, so it only holds the
    ''' day queried last.
    ''' </summary>
    Private rs_FeierTage As clsConnRS
    ''' <summary>
    ''' Set by Init(oInit); the other Init overloads write path and login into this object, so they
    ''' need it assigned first. db_personal_oeffnen reads its settings through the clsBnNETInit type
    ''' name, not through this field.
    ''' </summary>
    Private m_oInit As ALVEDOR.Common.bnNETBasis.clsBnNETInit
    ''' <summary>
    ''' The six sRS_global fields hold the slot texts of the weekday last passed to checkeWoTag;
    ''' ggfPausenZuAbZaehlen reads them when deducting pauses from a holiday window, so checkeWoTag
    ''' must run for the same day just before it.
    ''' </summary>
    Private sRS_global_von1 As String = ""
    Private sRS_global_von2 As String = ""
    Private sRS_global_von3 As String = ""
    Private sRS_global_bis1 As String = ""
    Private sRS_global_bis2 As String = ""
    Private sRS_global_bis3 As String = ""

    ''' <summary>
    ''' Counts each visited day with its full scheduled hours; the times of day in vonZeit and
    ''' bisZeit only decide which days diff_rechnen visits. The hours, or the negative code, come
    ''' back both in rueckgabeStunden and as the String result, which is the Single converted to
    ''' text.
    ''' </summary>
    Public Function ermittleRAZ(ByVal vonZeit As DateTime, _
                                ByVal bisZeit As DateTime, _
                                ByVal iMonteur As Integer, _
                                ByRef rueckgabeStunden As Single, _
                                ByRef rueckgabeFehlerMeldung As String) As String
        ' Wenn Fehler entdeckt wurden, wird ein negativer Wert zurueckgegeben:
        ' -1 : Monteur nicht existent
        ' -2 : Monteur nicht regelarbeitszeitzugeordnet
        ' -3 : Arbeitszeitgruppe nicht existent
        rueckgabeFehlerMeldung = ""
        ' Opened with an empty parameter, so a failure to open is logged without switching
        ' clsBnNETErrorLog to silent mode.
        db_personal_oeffnen("")
        Dim intRSSort As Int16
        Dim iRAZfestgeschrieben As Integer
        Dim fDiff As Single
        Dim sSQL As String

        sSQL = "SELECT PersonalNr, fkRegelarbeitszeit " & _
               "FROM Personal " & _
                "WHERE PersonalNr = " & iMonteur
        rsPers.SQL(sSQL, "Personal", intRSSort, 0)
        If rsPers.RecordCount < 1 Then
            rueckgabeFehlerMeldung = "Angeforderter Monteur <" & iMonteur & "> ist nicht existent !"
            rueckgabeStunden = -1
            db_pers.CloseDatabase()
            Return rueckgabeStunden
        Else
            ' Val gives 0 for empty or non-numeric text, so such a row takes the -2 path below.
            iRAZfestgeschrieben = Val(rsPers.Field("fkRegelarbeitszeit"))
            If iRAZfestgeschrieben < 1 Then
                rueckgabeFehlerMeldung = "Angefordertem Monteur <" & iMonteur & "> ist keine Regelarbeitszeit zugeordnet, daher ist keine Berechnung möglich !"
                rueckgabeStunden = -2
                db_pers.CloseDatabase()
                Return rueckgabeStunden
            Else
                ' This row stays current in rsRegelAZ for every slot lookup that diff_rechnen
                ' makes later.
                sSQL = "SELECT * FROM RegelArbeitsZeit WHERE [ID] = " & iRAZfestgeschrieben
                rsRegelAZ.SQL(sSQL, "ArbeitsZeit", intRSSort, 0)
                If rsRegelAZ.RecordCount < 1 Then
                    rueckgabeFehlerMeldung = "Zum Monteur zugeordnete Arbeitszeitgruppe <" & iMonteur & "> ist nicht existent !"
                    rueckgabeStunden = -3
                    db_pers.CloseDatabase()
                    Return rueckgabeStunden
                End If

                ' The Finally closes the database even when the calculation throws; the exception
                ' still reaches the caller, and rueckgabeStunden then keeps the value the caller
                ' passed in.
                Try
                    diff_rechnen(vonZeit, bisZeit, fDiff)
                Finally
                    db_pers.CloseDatabase()
                End Try
                rueckgabeStunden = fDiff
                Return rueckgabeStunden
            End If
        End If
    End Function

    ''' <summary>
    ''' Same lookups and codes as the first overload, but here the range may start and end at any
    ''' time of day, and diff_rechnen2 clips the first and last day to the schedule. sParm goes to
    ''' db_personal_oeffnen, where "SILENT" in any letter case puts the error log into silent mode
    ''' for a failed open.
    ''' </summary>
    Public Function ermittleRAZ(ByVal vonZeit As DateTime, _
                                ByVal bisZeit As DateTime, _
                                ByVal iMonteur As Integer, _
                                ByRef rueckgabeStunden As Single, _
                                ByRef rueckgabeFehlerMeldung As String, _
                                ByRef sParm As String) As String
        ' Wenn Fehler entdeckt wurden, wird ein negativer Wert zurueckgegeben:
        ' -1 : Monteur nicht existent
        ' -2 : Monteur nicht regelarbeitszeitzugeordnet
        ' -3 : Arbeitszeitgruppe nicht existent
        rueckgabeFehlerMeldung = ""
        Dim objFrom As New TimeSpan
        Dim objTo As New TimeSpan
        objFrom = vonZeit.TimeOfDay()
        objTo = bisZeit.TimeOfDay
        ' A range from 00:00 to the 23:59:33 marker covers whole days, so it goes to the whole-day
        ' overload. That call opens the database with an empty parameter, so sParm has no effect
        ' on this path. Example: vonZeit at 00:00:00 and bisZeit at 23:59:33 four days later give
        ' the sum of five full days.
        If objFrom.Hours = 0 And objFrom.Minutes = 0 And objTo.Hours = 23 And objTo.Minutes = 59 And objTo.Seconds = 33 Then
            ' The called overload fills rueckgabeStunden and rueckgabeFehlerMeldung through ByRef,
            ' so its own return value is not needed.
            ermittleRAZ(vonZeit, bisZeit, iMonteur, rueckgabeStunden, rueckgabeFehlerMeldung)
            Return rueckgabeStunden
        End If

        db_personal_oeffnen(sParm)
        Dim intRSSort As Int16
        Dim iRAZfestgeschrieben As Integer
        Dim fDiff As Single
        Dim sSQL As String

        sSQL = "SELECT PersonalNr, fkRegelarbeitszeit " & _
               "FROM Personal " & _
                "WHERE PersonalNr = " & iMonteur
        rsPers.SQL(sSQL, "Personal", intRSSort, 0)
        If rsPers.RecordCount < 1 Then
            rueckgabeFehlerMeldung = "Angeforderter Monteur <" & iMonteur & "> ist nicht existent !"
            rueckgabeStunden = -1
            db_pers.CloseDatabase()
            Return rueckgabeStunden
        Else
            iRAZfestgeschrieben = Val(rsPers.Field("fkRegelarbeitszeit"))
            If iRAZfestgeschrieben < 1 Then
                rueckgabeFehlerMeldung = "Angefordertem Monteur <" & iMonteur & "> ist keine Regelarbeitszeit zugeordnet, daher ist keine Berechnung möglich !"
                rueckgabeStunden = -2
                db_pers.CloseDatabase()
                Return rueckgabeStunden
            Else
                sSQL = "SELECT * FROM RegelArbeitsZeit WHERE [ID] = " & iRAZfestgeschrieben
                rsRegelAZ.SQL(sSQL, "ArbeitsZeit", intRSSort, 0)
                If rsRegelAZ.RecordCount < 1 Then
                    rueckgabeFehlerMeldung = "Zum Monteur zugeordnete Arbeitszeitgruppe <" & iMonteur & "> ist nicht existent !"
                    rueckgabeStunden = -3
                    db_pers.CloseDatabase()
                    Return rueckgabeStunden
                End If
                ' diff_rechnen2 adds each day's hours onto the value passed in, so it must start
                ' at 0.
                fDiff = 0
                Try
                    diff_rechnen2(vonZeit, bisZeit, fDiff)
                Finally
                    db_pers.CloseDatabase()
                End Try
                rueckgabeStunden = fDiff
                Return rueckgabeStunden
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks forward one day at a time from vonZeit, keeping vonZeit's time of day, and stops once
    ''' that time passes bisZeit, so the time of day decides whether the last date counts. Example:
    ''' vonZeit Monday 08:00 and bisZeit Wednesday 07:00 visit Monday and Tuesday only, while
    ''' bisZeit Wednesday 23:59:33 adds Wednesday. A bisZeit before vonZeit gives 0.
    ''' </summary>
    Private Sub diff_rechnen(ByVal vonZeit As DateTime, _
                             ByVal bisZeit As DateTime, _
                             ByRef siRueckgabeDiff As Single)
        siRueckgabeDiff = 0
        Dim tagesSumme As Single
        Dim datWo As DateTime
        Dim w1 As DayOfWeek

        datWo = vonZeit

        Do While datWo <= bisZeit
            w1 = datWo.DayOfWeek
            ' checkeWoTag resets tagesSumme to the day's slot total and stores that day's slots in
            ' the sRS_global fields, which checkeObWoTagIstFeiertag reads right after for its
            ' pause deduction, so these two calls must stay in this order.
            checkeWoTag(w1, tagesSumme)
            checkeObWoTagIstFeiertag(datWo, tagesSumme)
            datWo = datWo.AddDays(1)
            siRueckgabeDiff = siRueckgabeDiff + tagesSumme
        Loop
    End Sub

    ''' <summary>
    ''' Adds hours for every calendar date from vonZeit's date to bisZeit's date inclusive,
    ''' comparing dates only. A single date is clipped as a whole by ZeitraumNurEinTag. A first date
    ''' whose start differs from slot 1's start, or a last date whose end differs from the last used
    ''' end slot, is also clipped through ZeitraumNurEinTag and skips the holiday check. Every other
    ''' date counts its full schedule less paid holiday hours. Years before 1900, or a start date
    ''' after the end date, give 0.
    ''' </summary>
    Private Sub diff_rechnen2(ByVal vonZeit As DateTime, _
                              ByVal bisZeit As DateTime, _
                              ByRef siRueckgabeDiff As Single)
        Dim blnAlleGleiche As Boolean
        Dim siTeilFTStd As Single
        Dim dtTempBisZeit As DateTime
        Dim dt1MonteurZeit As DateTime
        Dim dt2MonteurZeit As DateTime
        Dim woTag As DayOfWeek
        Dim tagesSumme As Single = 0

        Dim sRSvon1 As String = ""
        Dim sRSvon2 As String = ""
        Dim sRSvon3 As String = ""
        Dim sRSbis1 As String = ""
        Dim sRSbis2 As String = ""
        Dim sRSbis3 As String = ""

        Try
            If vonZeit.Year < 1900 Or bisZeit.Year < 1900 Then
                siRueckgabeDiff = 0
                Exit Sub
            End If
        Catch ex As Exception
            siRueckgabeDiff = 0
            Exit Sub
        End Try
        If vonZeit.Day = 0 Or vonZeit.Month = 0 Or vonZeit.Year = 0 Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If bisZeit.Day = 0 Or bisZeit.Month = 0 Or bisZeit.Year = 0 Then
            siRueckgabeDiff = 0
            Exit Sub
        End If

        Try
            If vonZeit.Year < 1900 Or bisZeit.Year < 1900 Then
                siRueckgabeDiff = 0
                Exit Sub
            End If
        Catch ex As Exception
            siRueckgabeDiff = 0
            Exit Sub
        End Try

        dt1MonteurZeit = vonZeit
        dt2MonteurZeit = bisZeit
        ' A same-date range is clipped to that day's slots in one step, and the result replaces
        ' siRueckgabeDiff instead of adding to it.
        If vonZeit.Date = bisZeit.Date Then
            ZeitraumNurEinTag(vonZeit, bisZeit, siRueckgabeDiff)
            Exit Sub
        End If
        If vonZeit.Date > bisZeit.Date Then
            siRueckgabeDiff = 0
            Exit Sub
        End If


        Do While dt1MonteurZeit.Date <= dt2MonteurZeit.Date
            woTag = dt1MonteurZeit.DayOfWeek
            ' Loads the slots for this date's weekday; both the first-day and the last-day tests
            ' compare against them.
            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)

            'erst untersuchen, ob der erste Tag zu berechnen ist oder nur Tagessaetze einbezogen werden,
            If dt1MonteurZeit.Date = vonZeit.Date Then
                ' blnAlleGleiche comes back True when the day must be clipped because the start
                ' differs from slot 1's start. Example: with slots 07:00-12:00 and 12:30-16:00, a
                ' vonZeit of 09:15 is clipped to 09:15 through 16:00, while a vonZeit of 07:00
                ' counts the whole day below.
                untersucheErstenTag(dt1MonteurZeit, woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3, blnAlleGleiche)
                If blnAlleGleiche = True Then
                    dtTempBisZeit = vonZeit
                    ' Moves the copy of vonZeit to the day's last used end slot on the same date,
                    ' which becomes the end of the clip.
                    BisTmpdatumZusammenstellen(dtTempBisZeit, sRSbis1, sRSbis2, sRSbis3)
                    ZeitraumNurEinTag(vonZeit, dtTempBisZeit, siTeilFTStd)
                    ' Skips the full-day count and the holiday check; the siTeilFTStd set by
                    ' ZeitraumNurEinTag is added at Weiter.
                    GoTo Weiter
                End If
            End If

            ' letzten Tag unteruchen
            If dt1MonteurZeit.Date = bisZeit.Date Then
                ' True unless bisZeit's time equals the day's last used end slot. Example: with a
                ' last used end of 16:00, a bisZeit of 11:00 gives a clip from the first used
                ' start slot to 11:00.
                untersucheLetztenTag(dt2MonteurZeit, woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3, blnAlleGleiche)
                If blnAlleGleiche = True Then
                    dtTempBisZeit = bisZeit
                    ' The copy of bisZeit gets the first used start slot as its time, which
                    ' becomes the start of the clip.
                    VonTmpdatumZusammenstellen(dtTempBisZeit, sRSvon1, sRSvon2, sRSvon3)
                    ZeitraumNurEinTag(dtTempBisZeit, bisZeit, siTeilFTStd)
                    GoTo Weiter
                End If
            End If

            ' ohne Geknappe einfach normal durchgehen, d.h. prüfen ob wochentag oder sogar Feiertag
            checkeWoTag(woTag, siTeilFTStd)
            ' Must follow checkeWoTag, which resets siTeilFTStd to the full slot total and sets
            ' the sRS_global slots that this holiday check reads.
            checkeObWoTagIstFeiertag(dt1MonteurZeit, siTeilFTStd)
Weiter:     ' Finalen Code ausführen
            ' The clipped and full-day paths both end here, so every date adds exactly one value.
            dt1MonteurZeit = dt1MonteurZeit.AddDays(1)
            siRueckgabeDiff = siRueckgabeDiff + siTeilFTStd
        Loop
    End Sub

    ''' <summary>
    ''' Sets bErrechneEinzeln True when the start's "HH:mm" text is not exactly sRSvon1, so the slot
    ''' text must be zero-padded like the formatted time. Seconds are dropped, so 07:00:45 matches
    ''' "07:00".
    ''' </summary>
    Private Sub untersucheErstenTag(ByVal dtRechenStartZeit As Date, _
                                    ByVal oWeekDay As DayOfWeek, _
                                    ByVal sRSvon1 As String, _
                                    ByVal sRSvon2 As String, _
                                    ByVal sRSvon3 As String, _
                                    ByVal sRSbis1 As String, _
                                    ByVal sRSbis2 As String, _
                                    ByVal sRSbis3 As String, _
                                    ByRef bErrechneEinzeln As Boolean)
        bErrechneEinzeln = False
        Dim sVonUhrzeit As String = Format(DatePart(DateInterval.Hour, dtRechenStartZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, dtRechenStartZeit), "00")
        If sVonUhrzeit <> sRSvon1 Then
            bErrechneEinzeln = True
        End If
    End Sub

    ''' <summary>
    ''' Compares the end's "HH:mm" with the last end slot that is not "00:00", trying bis3, then
    ''' bis2, then bis1; the first such slot alone decides. An equal time gives False (whole day)
    ''' and any other time gives True. If all three end slots are "00:00", the result stays True.
    ''' Only the exact text "00:00" skips a slot, so any other text, including an empty one, is
    ''' compared.
    ''' </summary>
    Private Sub untersucheLetztenTag(ByVal dtRechenStoppZeit As Date, _
                                    ByVal oWeekDay As DayOfWeek, _
                                    ByVal sRSvon1 As String, _
                                    ByVal sRSvon2 As String, _
                                    ByVal sRSvon3 As String, _
                                    ByVal sRSbis1 As String, _
                                    ByVal sRSbis2 As String, _
                                    ByVal sRSbis3 As String, _
                                    ByRef bErrechneEinzeln As Boolean)
        bErrechneEinzeln = True ' zuerst mal vorsorglich auf true setzen; erst mal als Stoppkriterium innerhalb der If-Else-Abfragen
        Dim sBisUhrzeit As String = Format(DatePart(DateInterval.Hour, dtRechenStoppZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, dtRechenStoppZeit), "00")
        If sRSbis3 <> "00:00" Then
            If sBisUhrzeit = sRSbis3 Then
                bErrechneEinzeln = False
                Exit Sub
            End If
            If sBisUhrzeit <> sRSbis3 Then
                bErrechneEinzeln = True
                Exit Sub
            End If
        End If

        If sRSbis2 <> "00:00" Then
            If sBisUhrzeit = sRSbis2 Then
                bErrechneEinzeln = False
                Exit Sub
            End If
            If sBisUhrzeit <> sRSbis2 Then
                bErrechneEinzeln = True
                Exit Sub
            End If
        End If

        If sRSbis1 <> "00:00" Then
            If sBisUhrzeit = sRSbis1 Then
                bErrechneEinzeln = False
                Exit Sub
            End If
            If sBisUhrzeit <> sRSbis1 Then
                bErrechneEinzeln = True
            Else
            End If
        Else
        End If
    End Sub

    ''' <summary>
    ''' Replaces the time of dtTempBisZeit with the first start slot that is not "00:00", trying
    ''' von1, von2 and von3 in turn, and leaves it unchanged when all three are "00:00". The
    ''' midnight date converts to text without a time, CDate of the slot converts to text as a time
    ''' only, and the joined text is parsed back under the current culture. Example: a date with
    ''' slot "07:00" becomes that date at 07:00.
    ''' </summary>
    Private Sub VonTmpdatumZusammenstellen(ByRef dtTempBisZeit As Date, _
                                           ByVal sRSvon1 As String, _
                                           ByVal sRSvon2 As String, _
                                           ByVal sRSvon3 As String)
        Dim nDatum As DateTime
        nDatum = Today
        If sRSvon1 <> "00:00" Then
            nDatum = dtTempBisZeit.Date & " " & CDate(sRSvon1)
            dtTempBisZeit = nDatum
        Else
            If sRSvon2 <> "00:00" Then
                nDatum = dtTempBisZeit.Date & " " & CDate(sRSvon2)
                dtTempBisZeit = nDatum
            Else
                If sRSvon3 <> "00:00" Then
                    nDatum = dtTempBisZeit.Date & " " & CDate(sRSvon3)
                    dtTempBisZeit = nDatum
                Else
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same text joining, but takes the last used end slot, trying bis3 first, then bis2,
    ''' then bis1, so the clip runs to the day's scheduled end. Example: bis1 "12:00", bis2 "16:00"
    ''' and bis3 "00:00" set the time to 16:00.
    ''' </summary>
    Private Sub BisTmpdatumZusammenstellen(ByRef dtTempBisZeit As Date, _
                                           ByVal sRSbis1 As String, _
                                           ByVal sRSbis2 As String, _
                                           ByVal sRSbis3 As String)
        Dim nDatum As DateTime
        nDatum = Today
        If sRSbis3 <> "00:00" Then
            nDatum = dtTempBisZeit.Date & " " & CDate(sRSbis3)
            dtTempBisZeit = nDatum
        Else
            If sRSbis2 <> "00:00" Then
                nDatum = dtTempBisZeit.Date & " " & CDate(sRSbis2)
                dtTempBisZeit = nDatum
            Else
                If sRSbis1 <> "00:00" Then
                    nDatum = dtTempBisZeit.Date & " " & CDate(sRSbis1)
                    dtTempBisZeit = nDatum
                Else
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Computes the scheduled hours inside one day's window from vonZeit to bisZeit. The weekday of
    ''' vonZeit picks the slots, the window is clamped to the slot starts and ends, and the pause
    ''' minutes between the slots the window spans are deducted. The rest is returned as hours
    ''' rounded to two decimals. An end at exactly midnight means the end of the day, and clamped
    ''' times are built on vonZeit's date.
    ''' </summary>
    Private Sub ZeitraumNurEinTag(ByVal vonZeit As DateTime, _
                                  ByVal bisZeit As DateTime, _
                                  ByRef siRueckgabeDiff As Single)
        Dim x As String = ""
        Dim istAllerKleinerVon, istAllerGroesserBis, blnRAZ24Uhr, datZeitenBox As Boolean
        Dim objFrom As TimeSpan
        Dim objTo As TimeSpan
        Dim von As Date
        Dim bis As Date
        Dim DAte1 As DateTime
        Dim woTag As DayOfWeek
        Dim sBisUhrzeit As String
        Dim sVonUhrzeit As String
        Dim siDiffNeu As Single = 0

        Dim sRSvon1 As String = ""
        Dim sRSvon2 As String = ""
        Dim sRSvon3 As String = ""
        Dim sRSbis1 As String = ""
        Dim sRSbis2 As String = ""
        Dim sRSbis3 As String = ""
        Dim blnZahlungZumNaechstenTag As Boolean = False
        Dim dtTagesende As Date
        Dim blnPrivateFlagZweiGleiche As Boolean = False
        Dim PauseMinuten As Single = 0
        Dim sBeginnUhrzeit As String = ""

        If IsDBNull(vonZeit.Day) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If IsDBNull(vonZeit.Month) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If IsDBNull(vonZeit.Year) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If IsDBNull(bisZeit.Day) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If IsDBNull(bisZeit.Month) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If IsDBNull(bisZeit.Year) Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If vonZeit.Day = 0 Or vonZeit.Month = 0 Or vonZeit.Year = 0 Then
            siRueckgabeDiff = 0
            Exit Sub
        End If
        If bisZeit.Day = 0 Or bisZeit.Month = 0 Or bisZeit.Year = 0 Then
            siRueckgabeDiff = 0
            Exit Sub
        End If

        Try
            DAte1 = vonZeit
        Catch ex As Exception
            DAte1 = Date.Today
        End Try
        von = vonZeit
        bis = bisZeit
        Try
            woTag = DAte1.DayOfWeek
        Catch ex As Exception
            woTag = Today.DayOfWeek
        End Try
        ' Fills the slot texts for vonZeit's weekday from rsRegelAZ, so the schedule row must
        ' already be loaded.
        StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
        ' Pauses are worked out from the unclamped vonZeit and bisZeit, before any of the clamping
        ' below.
        PauseZeitenFeststellen(PauseMinuten, vonZeit, bisZeit, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)

        objFrom = vonZeit.TimeOfDay()
        objTo = bisZeit.TimeOfDay

        ' An end at exactly 00:00:00 is read as the end of vonZeit's day and replaced by the
        ' 23:59:33 marker this class uses for a day's end; blnRAZ24Uhr later fixes bis at 23:59
        ' and adds back one minute.
        If objTo.Hours = 0 And objTo.Minutes = 0 And objTo.Seconds = 0 Then
            blnRAZ24Uhr = True
            dtTagesende = vonZeit.Date() & " 23:59:33 PM"
            objTo = dtTagesende.TimeOfDay
        End If

        ' A start at midnight is moved to the day's first scheduled start held in sRSvon1. The
        ' midnight Date converts to text without a time, so the slot time is appended.
        If objFrom.Hours = 0 And objFrom.Minutes = 0 Then
            von = von & " " & sRSvon1
        End If


        datZeitenBox = False
        ' Runs only for a day end, meaning either the 23:59:33 marker passed in or the midnight
        ' end converted above. Example: a start of 13:00 with slots 07:00-12:00 and 12:30-16:00
        ' lies after the 12:00 end, so bis becomes 16:00 and the clamping is skipped. That gives
        ' 180 minutes with no pause between slots 2 and 3, which is 3.0 hours.
        If objTo.Hours = 23 And objTo.Minutes = 59 And objTo.Seconds = 33 Or blnRAZ24Uhr = True Then
            ' Prüfen, ob Von-uhrzeit der Rechenhezug grösser ist als eine 'bis'-Zeit aus dem RAZ
            checkeVonzeitGroesserAlsBisRAZ(objFrom, sRSbis1, sRSbis2, sRSbis3, istAllerGroesserBis)

            ' In this branch the latest used end slot wins, because slot 3 is assigned last and
            ' each later assignment overwrites the earlier one.
            If istAllerGroesserBis = True Then
                ' With a midnight end, bis is fixed at 23:59 whatever the end slots say.
                If blnRAZ24Uhr = True Then
                    bis = vonZeit.Date() & " 23:59:00 PM"  ' diese Zuweisung ist gültig, wenn im RAZ für Mo-So '00:00' hinterlegt ist
                Else
                    If sRSbis1 <> "00:00" Then
                        bis = vonZeit.Date() & " " & sRSbis1 & ":00"
                    End If
                    If sRSbis2 <> "00:00" Then
                        bis = vonZeit.Date() & " " & sRSbis2 & ":00"
                    End If
                    If sRSbis3 <> "00:00" Then
                        bis = vonZeit.Date() & " " & sRSbis3 & ":00"
                    End If
                End If
                GoTo DiffBerechnen
            Else
                ' Otherwise bis starts at the last end slot that is neither empty nor "00:00"; the
                ' clamping further down sets bis again.
                If sRSbis1 <> "" And sRSbis1 <> "00:00" Then
                    x = sRSbis1
                End If
                If sRSbis2 <> "" And sRSbis2 <> "00:00" Then
                    x = sRSbis2
                End If
                If sRSbis3 <> "" And sRSbis3 <> "00:00" Then
                    x = sRSbis3
                End If

                ' A failing conversion is caught and bis keeps its previous value.
                Try
                    bis = vonZeit.Date() & " " & x.Trim
                Catch ex As Exception
                End Try
                If sRSbis1 <> "" And sRSbis1 <> "00:00" Then
                    bis = vonZeit.Date() & " " & sRSbis1
                End If
                If sRSbis2 <> "" And sRSbis2 <> "00:00" Then
                    bis = vonZeit.Date() & " " & sRSbis2
                End If
                If sRSbis3 <> "" And sRSbis3 <> "00:00" Then
                    bis = vonZeit.Date() & " " & sRSbis3
                End If
            End If
        End If

        ' The end time is tested here. If it lies before some scheduled start, the start is first
        ' taken as given, truncated to whole minutes. Start and end are then clamped below.
        checkeVonzeitKleinerVonRAZ(objTo, sRSvon1, sRSvon2, sRSvon3, istAllerKleinerVon)
        If istAllerKleinerVon = True Then
            von = vonZeit.Date & " " & Format(objFrom.Hours, "00") & ":" & Format(objFrom.Minutes, "00")
        End If
        sVonUhrzeit = ""
        sBisUhrzeit = ""

        ' sVonUhrzeit and sBisUhrzeit hold vonZeit's and bisZeit's time as "HH:mm", so
        ' they compare as text with the slot strings.
        sVonUhrzeit = Format(DatePart(DateInterval.Hour, vonZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, vonZeit), "00")
        sBisUhrzeit = Format(DatePart(DateInterval.Hour, bisZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, bisZeit), "00")
        If blnRAZ24Uhr = True Then
            bis = vonZeit.Date() & " 23:59:00 PM"  ' diese Zuweisung ist gültig, wenn im RAZ für Mo-So '00:00' hinterlegt ist
        Else
            ' bis is clamped to the earlier of sBisUhrzeit and each used end slot. The later
            ' slots overwrite the earlier ones. Example: sBisUhrzeit "23:59" and bis2 "16:00"
            ' give 16:00.
            If sRSbis1 <> "" And sRSbis1 <> "00:00" Then
                ' The > and < on "HH:mm" text order times correctly only because both sides have
                ' two-digit hours and minutes.
                If sBisUhrzeit > sRSbis1 Then
                    bis = vonZeit.Date() & " " & sRSbis1
                Else
                    bis = vonZeit.Date() & " " & sBisUhrzeit
                End If
            End If
            If sRSbis2 <> "" And sRSbis2 <> "00:00" Then
                If sBisUhrzeit > sRSbis2 Then
                    bis = vonZeit.Date() & " " & sRSbis2
                Else
                    bis = vonZeit.Date() & " " & sBisUhrzeit
                End If
            End If
            If sRSbis3 <> "" And sRSbis3 <> "00:00" Then
                If sBisUhrzeit > sRSbis3 Then
                    bis = vonZeit.Date() & " " & sRSbis3
                Else
                    bis = vonZeit.Date() & " " & sBisUhrzeit
                End If
            End If
        End If

        ' von is clamped to the later of sVonUhrzeit and each used start slot. sRSvon1, the first
        ' slot, is checked last and so decides. Example: sVonUhrzeit "06:30" and sRSvon1 "07:00"
        ' give 07:00, while "09:15" stays 09:15.
        If sRSvon3 <> "" And sRSvon3 <> "00:00" Then
            If sVonUhrzeit < sRSvon3 Then
                von = vonZeit.Date() & " " & sRSvon3
            Else
                von = vonZeit.Date() & " " & sVonUhrzeit
            End If
        End If
        If sRSvon2 <> "" And sRSvon2 <> "00:00" Then
            If sVonUhrzeit < sRSvon2 Then
                von = vonZeit.Date() & " " & sRSvon2
            Else
                von = vonZeit.Date() & " " & sVonUhrzeit
            End If
        End If
        If sRSvon1 <> "" And sRSvon1 <> "00:00" Then
            If sVonUhrzeit < sRSvon1 Then
                von = vonZeit.Date() & " " & sRSvon1
            Else
                von = vonZeit.Date() & " " & sVonUhrzeit
            End If
        End If


DiffBerechnen:
        ' DateDiff counts whole minute boundaries between von and bis. Example: von 07:00 and bis
        ' 16:00 give 540.
        siDiffNeu = DateDiff(DateInterval.Minute, von, bis)

        ' For the midnight end, bis was set to 23:59, so one minute is added back to reach the
        ' day's end. Example: von 07:00 and a midnight end give 1019 + 1 = 1020 minutes.
        If datZeitenBox = True Or blnRAZ24Uhr = True Then
            siDiffNeu = siDiffNeu + 1
        End If


        ' A start after the end gives 0 hours, with no pause deducted.
        If siDiffNeu < 0 Then
            siDiffNeu = 0
            PauseMinuten = 0
        End If

        ' Example: 540 minutes less a 30-minute pause give 510 / 60 = 8.5 hours, and 505 minutes
        ' with no pause give 8.42.
        siRueckgabeDiff = Math.Round((siDiffNeu - PauseMinuten) / 60, 2)
    End Sub

    ''' <summary>
    ''' Sets bGroesserJN True when the start's "HH:mm" lies strictly after any end slot whose text
    ''' is not "00:00"; any match gives True, so the order of the tests changes nothing. An empty
    ''' end slot also counts, since every time sorts after empty text. Example: a start of "12:15"
    ''' with bis1 "12:00" and bis2 "16:00" gives True through bis1, while "12:00" gives False.
    ''' </summary>
    Private Sub checkeVonzeitGroesserAlsBisRAZ(ByVal dVonUhrzeit As TimeSpan, _
                                    ByVal sRSbis1 As String, _
                                    ByVal sRSbis2 As String, _
                                    ByVal sRSbis3 As String, _
                                    ByRef bGroesserJN As Boolean)
        bGroesserJN = False
        Dim sVonUhrzeit As String = Format(dVonUhrzeit.Hours, "00") & ":" & Format(dVonUhrzeit.Minutes, "00")
        If sRSbis3 <> "00:00" And sVonUhrzeit > sRSbis3 Then
            bGroesserJN = True
            Exit Sub
        End If

        If sRSbis2 <> "00:00" And sVonUhrzeit > sRSbis2 Then
            bGroesserJN = True
            Exit Sub
        End If

        If sRSbis1 <> "00:00" And sVonUhrzeit > sRSbis1 Then
            bGroesserJN = True
        Else
        End If
    End Sub

    ''' <summary>
    ''' Sets bKleinerJN True when the time passed in, the window's end, lies strictly before any
    ''' start slot whose text is not "00:00"; seconds are dropped. Example: an end of "06:30" with
    ''' von1 "07:00" gives True, and "12:30" with von1 "07:00" and von2 "12:30" gives False.
    ''' </summary>
    Private Sub checkeVonzeitKleinerVonRAZ(ByVal dBisUhrzeit As TimeSpan, _
                                           ByVal sRSvon1 As String, _
                                           ByVal sRSvon2 As String, _
                                           ByVal sRSvon3 As String, _
                                           ByRef bKleinerJN As Boolean)
        bKleinerJN = False
        Dim sBisUhrzeit As String = Format(dBisUhrzeit.Hours, "00") & ":" & Format(dBisUhrzeit.Minutes, "00")
        If sRSvon1 <> "00:00" And sBisUhrzeit < sRSvon1 Then
            bKleinerJN = True
            Exit Sub
        End If

        If sRSvon2 <> "00:00" And sBisUhrzeit < sRSvon2 Then
            bKleinerJN = True
            Exit Sub
        End If

        If sRSvon3 <> "00:00" And sBisUhrzeit < sRSvon3 Then
            bKleinerJN = True
        Else
        End If
    End Sub

    ''' <summary>
    ''' Measures the gaps between slots 1 and 2 (pau2) and between slots 2 and 3 (pau3). It then
    ''' finds the first slot ending after the window start (iVon) and the last slot the window end
    ''' reaches (iBis), and sets siPauseMinuten to the gaps between those two slots. The slot
    ''' parameters are ByVal, so the "24:00" rewrites stay local. Equal slots give 0, while pairs
    ''' other than 1-2, 2-3 and 1-3 leave siPauseMinuten as the caller passed it; both callers pass
    ''' 0.
    ''' </summary>
    Private Sub PauseZeitenFeststellen(ByRef siPauseMinuten As Single, _
                                       ByVal vonZeit As DateTime, _
                                       ByVal bisZeit As DateTime, _
                                       ByVal sRSvon1 As String, _
                                       ByVal sRSvon2 As String, _
                                       ByVal sRSvon3 As String, _
                                       ByVal sRSbis1 As String, _
                                       ByVal sRSbis2 As String, _
                                       ByVal sRSbis3 As String)
        Dim dtPauseBeginn As DateTime
        Dim dtPauseEnde As DateTime
        Dim pau1 As Single = 0
        Dim pau2 As Single = 0
        Dim pau3 As Single = 0
        Dim von1 As Single = 0
        Dim bis1 As Single = 0

        Dim iVon As Int16 = 0
        Dim iBis As Int16 = 3

        Dim UhrzeitRechenVon As String

        Dim bDoppeltLeerJN As Boolean = False
        Dim UhrzeitRechenBis As String

        UhrzeitRechenVon = Format(DatePart(DateInterval.Hour, vonZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, vonZeit), "00")
        UhrzeitRechenBis = Format(DatePart(DateInterval.Hour, bisZeit), "00") & ":" & Format(DatePart(DateInterval.Minute, bisZeit), "00")

        ' A window ending at midnight is read as ending at "24:00", which sorts after every
        ' "HH:mm" text. The last used of end slots 2 and 3 is stretched to "24:00" as well, so the
        ' range tests below treat that slot as reaching the day's end.
        If UhrzeitRechenBis = "00:00" Then
            UhrzeitRechenBis = "24:00"
        End If
        If UhrzeitRechenBis = "24:00" Then
            If sRSbis3 = "00:00" Then
                If sRSbis2 <> "00:00" Then
                    sRSbis2 = "24:00"
                End If
            End If
            If sRSbis3 <> "00:00" Then
                sRSbis3 = "24:00"
            End If
        End If

        ' erst mal die möglichen Pausen festhalten
        If sRSvon2 <> "00:00" And sRSbis1 <> "00:00" Then
            dtPauseBeginn = sRSbis1
            dtPauseEnde = sRSvon2
            pau2 = DateDiff(DateInterval.Minute, dtPauseBeginn, dtPauseEnde)
        End If

        If sRSvon3 <> "00:00" And sRSbis2 <> "00:00" Then
            Dim bBis2War24 As Boolean
            Dim bBis3War24 As Boolean
            bBis2War24 = False
            bBis3War24 = False
            ' The "24:00" text cannot convert to a Date, so it is swapped for "23:59" during the
            ' DateDiff and restored afterwards for the text comparisons below; a negative gap is
            ' then made positive.
            If sRSbis3 = "24:00" Then
                bBis3War24 = True
                sRSbis3 = "23:59" ' dieses und das bBis3War24 ist zwingend notwendig, da ansonsten die zurückgegebene Anzahl Minuten falsch sein koennte.
            End If
            If sRSbis2 = "24:00" Then
                bBis2War24 = True
                sRSbis2 = "23:59" ' dieses und das bBis2War24 ist zwingend notwendig, da ansonsten die zurückgegebene Anzahl Minuten falsch sein koennte.
            End If
            dtPauseEnde = sRSvon3
            dtPauseBeginn = sRSbis2
            pau3 = DateDiff(DateInterval.Minute, dtPauseBeginn, dtPauseEnde)
            If bBis3War24 = True Then
                If pau3 < 0 Then
                    pau3 = pau3 * -1
                End If
                sRSbis3 = "24:00" ' lediglich diese Rückstellung dient der weiteren Verwendung der Variablen
            End If
            If bBis2War24 = True Then
                If pau3 < 0 Then
                    pau3 = pau3 * -1
                End If
                sRSbis2 = "24:00" ' lediglich diese Rückstellung dient der weiteren Verwendung der Variablen
            End If
        End If

        ' dazu muß noch untersucht werden, welche Pausen herausgenommen werden, denn innerhalb des angeforderten zeitraum können auch nur zwei oder nur eine Pause enthalten sein
        If UhrzeitRechenVon < sRSbis3 And sRSbis3 <> "00:00" Then
            iVon = 3
        End If

        If UhrzeitRechenVon < sRSbis2 And sRSbis2 <> "00:00" Then
            iVon = 2
        End If
        If UhrzeitRechenVon <= sRSbis1 And sRSbis1 <> "00:00" Then
            iVon = 1
        End If

        ' iBis starts at 3 and drops to 2 or 1 when the end lies at or before von3 or von2; an end
        ' at or after a used slot 3's start restores 3. Example: with slots 07:00-12:00 and
        ' 12:30-16:00 and slot 3 unused, an end of "12:00" gives 1 and an end of "16:00" keeps 3.
        If UhrzeitRechenBis <= sRSvon3 And sRSbis2 <> "00:00" Then
            iBis = 2
        End If
        If UhrzeitRechenBis <= sRSvon2 And sRSbis1 <> "00:00" Then
            iBis = 1
        End If

        If UhrzeitRechenBis >= sRSvon3 And sRSbis3 <> "00:00" Then
            iBis = 3
        End If

        ' Example: a start of 07:00 and an end of 16:00 give iVon 1 and iBis 3, so pau2 + pau3 =
        ' 30 + 0 = 30 minutes. A start of 07:00 and an end of 12:00 give 1 and 1, so no pause is
        ' deducted.
        If iVon = iBis Then
            siPauseMinuten = 0
        Else
            If iVon = 1 And iBis = 2 Then
                siPauseMinuten = pau2
            End If
            If iVon = 2 And iBis = 3 Then
                siPauseMinuten = pau3
            End If
            If iVon = 1 And iBis = 3 Then
                siPauseMinuten = pau2 + pau3
            End If
        End If
        ' wenn von und bis einen leeren Raum innerhalb eines Tages ausmachen, dann keine Pausenhinzurechnung, da die Pause auch innerhalb des
        'angeforderten Zeitraums auszurechnen ist
        If bDoppeltLeerJN = True Then
            siPauseMinuten = 0
        End If

    End Sub

    ''' <summary>
    ''' Sets siTagessumme to the total length of the weekday's slots and copies the slot texts to
    ''' the sRS_global fields for the holiday pause deduction that follows. Every DayOfWeek value
    ''' from 0 (Sunday) to 6 has a case, and all cases make the same two calls, so only the columns
    ''' StartEndeZeitFeststellen picks differ.
    ''' </summary>
    Private Sub checkeWoTag(ByVal oWeekDay As DayOfWeek, _
                            ByRef siTagessumme As Single)
        Dim StartVonZeit1 As String = ""
        Dim StartVonZeit2 As String = ""
        Dim StartVonZeit3 As String = ""
        Dim EndeBisZeit1 As String = ""
        Dim EndeBisZeit2 As String = ""
        Dim EndeBisZeit3 As String = ""

        ' Reset first, so a day whose first slot is missing or malformed contributes 0 hours.
        siTagessumme = 0

        Select Case oWeekDay
            Case 1 ' Mo
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 2 '
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 3 '
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 4 '
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 5
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 6 '
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
            Case 0 '
                StartEndeZeitFeststellen(oWeekDay, StartVonZeit1, StartVonZeit2, StartVonZeit3, EndeBisZeit1, EndeBisZeit2, EndeBisZeit3)
                TagesStundenBerechnung(siTagessumme, StartVonZeit1, EndeBisZeit1, StartVonZeit2, EndeBisZeit2, StartVonZeit3, EndeBisZeit3)
        End Select
        sRS_global_von1 = StartVonZeit1
        sRS_global_von2 = StartVonZeit2
        sRS_global_von3 = StartVonZeit3
        sRS_global_bis1 = EndeBisZeit1
        sRS_global_bis2 = EndeBisZeit2
        sRS_global_bis3 = EndeBisZeit3

    End Sub

    ''' <summary>
    ''' Copies the three start and three end slot texts of the given weekday from the current
    ''' rsRegelAZ row. The column prefixes Mon, Die, Mit, Don, Fre and Sam go with DayOfWeek 1 to 6,
    ''' and Son goes with 0. The texts come back as stored; callers treat "00:00" as an unused slot
    ''' and compare the rest as "HH:mm".
    ''' </summary>
    Private Sub StartEndeZeitFeststellen(ByVal oWeekDay As DayOfWeek, _
                                         ByRef sRSvon1 As String, _
                                         ByRef sRSvon2 As String, _
                                         ByRef sRSvon3 As String, _
                                         ByRef sRSbis1 As String, _
                                         ByRef sRSbis2 As String, _
                                         ByRef sRSbis3 As String)

        Select Case oWeekDay
            Case 1 ' Mo
                sRSvon1 = rsRegelAZ.Field("MonVon1")
                sRSvon2 = rsRegelAZ.Field("MonVon2")
                sRSvon3 = rsRegelAZ.Field("MonVon3")
                sRSbis1 = rsRegelAZ.Field("MonBis1")
                sRSbis2 = rsRegelAZ.Field("MonBis2")
                sRSbis3 = rsRegelAZ.Field("MonBis3")
            Case 2 '
                sRSvon1 = rsRegelAZ.Field("DieVon1")
                sRSvon2 = rsRegelAZ.Field("DieVon2")
                sRSvon3 = rsRegelAZ.Field("DieVon3")
                sRSbis1 = rsRegelAZ.Field("DieBis1")
                sRSbis2 = rsRegelAZ.Field("DieBis2")
                sRSbis3 = rsRegelAZ.Field("DieBis3")
            Case 3 '
                sRSvon1 = rsRegelAZ.Field("MitVon1")
                sRSvon2 = rsRegelAZ.Field("MitVon2")
                sRSvon3 = rsRegelAZ.Field("MitVon3")
                sRSbis1 = rsRegelAZ.Field("MitBis1")
                sRSbis2 = rsRegelAZ.Field("MitBis2")
                sRSbis3 = rsRegelAZ.Field("MitBis3")
            Case 4 '
                sRSvon1 = rsRegelAZ.Field("DonVon1")
                sRSvon2 = rsRegelAZ.Field("DonVon2")
                sRSvon3 = rsRegelAZ.Field("DonVon3")
                sRSbis1 = rsRegelAZ.Field("DonBis1")
                sRSbis2 = rsRegelAZ.Field("DonBis2")
                sRSbis3 = rsRegelAZ.Field("DonBis3")
            Case 5 '
                sRSvon1 = rsRegelAZ.Field("FreVon1")
                sRSvon2 = rsRegelAZ.Field("FreVon2")
                sRSvon3 = rsRegelAZ.Field("FreVon3")
                sRSbis1 = rsRegelAZ.Field("FreBis1")
                sRSbis2 = rsRegelAZ.Field("FreBis2")
                sRSbis3 = rsRegelAZ.Field("FreBis3")
            Case 6 '
                sRSvon1 = rsRegelAZ.Field("SamVon1")
                sRSvon2 = rsRegelAZ.Field("SamVon2")
                sRSvon3 = rsRegelAZ.Field("SamVon3")
                sRSbis1 = rsRegelAZ.Field("SamBis1")
                sRSbis2 = rsRegelAZ.Field("SamBis2")
                sRSbis3 = rsRegelAZ.Field("SamBis3")
            Case 0 '
                sRSvon1 = rsRegelAZ.Field("SonVon1")
                sRSvon2 = rsRegelAZ.Field("SonVon2")
                sRSvon3 = rsRegelAZ.Field("SonVon3")
                sRSbis1 = rsRegelAZ.Field("SonBis1")
                sRSbis2 = rsRegelAZ.Field("SonBis2")
                sRSbis3 = rsRegelAZ.Field("SonBis3")
        End Select

    End Sub

    ''' <summary>
    ''' Adds up each slot's length in hours, handling the pairs in order and stopping at the first
    ''' pair with an empty side or a side without ":"; a missing first pair leaves siTagessumme
    ''' untouched. Each side is read with the hour at positions 0-1 and the minute at 3-4, so the
    ''' layout "HH:mm" is assumed. Example: "07:00"-"12:00", "12:30"-"16:00" and "00:00"-"00:00"
    ''' give 5 + 3.5 + 0 = 8.5.
    ''' </summary>
    Private Sub TagesStundenBerechnung(ByRef siTagessumme As Single, _
                                       ByVal sRSvon1 As String, _
                                       ByVal sRSbis1 As String, _
                                       ByVal sRSvon2 As String, _
                                       ByVal sRSbis2 As String, _
                                       ByVal sRSvon3 As String, _
                                       ByVal sRSbis3 As String)

        Dim iStelleFundIn As Integer

        Dim sStd As String = ""
        Dim sStd2 As String = ""
        Dim sMin As String = ""
        Dim sMin2 As String = ""
        Dim iStdVon As Integer, iStdBis As Integer
        Dim iMinVon As Integer, iMinBis As Integer
        Dim iTeilsumme As Single

        If sRSvon1 = "" Or sRSbis1 = "" Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSvon1, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSbis1, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If

        Try
            ' A Substring that throws is caught, and the variable keeps its earlier text, which is
            ' "" for the first pair.
            sStd = sRSvon1.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin = sRSvon1.Substring(3, 2)
        Catch ex As Exception
        End Try

        Try
            sStd2 = sRSbis1.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin2 = sRSbis1.Substring(3, 2)
        Catch ex As Exception
        End Try

        ' Val reads the leading digits only, so a piece such as "7:" still gives 7.
        iStdVon = Val(sStd)
        iMinVon = Val(sMin)

        iStdBis = Val(sStd2)
        iMinBis = Val(sMin2)

        ' The end's minutes since midnight less the start's, in hours. Example: 12:30 to 16:00
        ' gives (960 - 750) / 60 = 3.5.
        iTeilsumme = ((iStdBis * 60) + iMinBis - ((iStdVon * 60) + iMinVon)) / 60
        siTagessumme = iTeilsumme

        ' Slots 2 and 3 are optional; an empty or colon-free pair ends the sum with the slots
        ' before it.
        If sRSvon2 = "" Or sRSbis2 = "" Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSvon2, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSbis2, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If

        Try
            sStd = sRSvon2.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin = sRSvon2.Substring(3, 2)
        Catch ex As Exception
        End Try

        Try
            sStd2 = sRSbis2.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin2 = sRSbis2.Substring(3, 2)
        Catch ex As Exception
        End Try

        iStdVon = Val(sStd)
        iMinVon = Val(sMin)

        iStdBis = Val(sStd2)
        iMinBis = Val(sMin2)

        iTeilsumme = ((iStdBis * 60) + iMinBis - ((iStdVon * 60) + iMinVon)) / 60
        siTagessumme = siTagessumme + iTeilsumme

        If sRSvon3 = "" Or sRSbis3 = "" Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSvon3, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If

        iStelleFundIn = InStr(1, sRSbis3, ":")
        If iStelleFundIn < 1 Then
            Exit Sub
        End If
        Try
            sStd = sRSvon3.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin = sRSvon3.Substring(3, 2)
        Catch ex As Exception
        End Try

        Try
            sStd2 = sRSbis3.Substring(0, 2)
        Catch ex As Exception
        End Try
        Try
            sMin2 = sRSbis3.Substring(3, 2)
        Catch ex As Exception
        End Try

        iStdVon = Val(sStd)
        iMinVon = Val(sMin)

        iStdBis = Val(sStd2)
        iMinBis = Val(sMin2)

        iTeilsumme = ((iStdBis * 60) + iMinBis - ((iStdVon * 60) + iMinVon)) / 60
        siTagessumme = siTagessumme + iTeilsumme

    End Sub

    ''' <summary>
    ''' Looks up startZeit's date in FeierTage and, for a row with Art "1", subtracts that holiday's
    ''' window, less the pauses inside it, from siTagessumme; any other Art leaves the day
    ''' unchanged. Example: a day total of 8.5 with a holiday window from 12:30 to 16:00 loses 210
    ''' minutes, which is 3.5 hours, leaving 5.
    ''' </summary>
    Private Sub checkeObWoTagIstFeiertag(ByVal startZeit As Date, _
                                         ByRef siTagessumme As Single)
        Dim FT_anzahl_stunden As Single = 0
        Dim bis As Date
        Dim von As Date
        ' A day without scheduled hours has nothing to reduce, so the lookup is skipped.
        If siTagessumme = 0 Then
            Exit Sub
        End If

        Dim intRSSort As Int16
        ' The key is eight digits, four for the year (for years from 1000 on) and two each for
        ' month and day, compared as text with Datum.
        Dim sFTdatum As String = Format(startZeit.Year, "00") & Format(startZeit.Month, "00") & Format(startZeit.Day, "00")
        Dim sSQL As String = "SELECT * FROM FeierTage WHERE Datum = '" & sFTdatum & "'"
        rs_FeierTage.SQL(sSQL, "Feiertage", intRSSort, 0)
        If rs_FeierTage.RecordCount < 1 Then
            Exit Sub
        End If

        If rs_FeierTage.Field("Art") = "1" Then ' dann bezahlt
            von = rs_FeierTage.Field("vonUhrzeit")
            bis = rs_FeierTage.Field("bisUhrzeit")
            ' Minutes between the two stored times; the pauses are taken off these minutes before
            ' they are turned into hours.
            FT_anzahl_stunden = DateDiff(DateInterval.Minute, von, bis)
            'Falls die Paulenzeiten noch nicht mit 'null'-werten hinterlegt wurden, hier abziehen
            ggfPausenZuAbZaehlen(FT_anzahl_stunden, von, bis)
            FT_anzahl_stunden = FT_anzahl_stunden / 60
            siTagessumme = siTagessumme - FT_anzahl_stunden
        Else
            ' soll unbezahlt bleiben
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the pause minutes that fall within the holiday window from siTeilFTStdAnzahl,
    ''' which is still in minutes at this point. The slots come from the sRS_global fields, so the
    ''' result is only right when checkeWoTag ran for the same weekday just before.
    ''' </summary>
    Private Sub ggfPausenZuAbZaehlen(ByRef siTeilFTStdAnzahl As Single, _
                                     ByVal dtArbeitsFeld_VonUhrzeit As DateTime, _
                                     ByVal dtArbeitsFeld_BisUhrzeit As DateTime)
        Dim siTmpFTStdAnzahl As Single
        Dim siTmpPausenMin As Single
        siTmpFTStdAnzahl = siTeilFTStdAnzahl
        siTmpPausenMin = 0
        PauseZeitenFeststellen(siTmpPausenMin, dtArbeitsFeld_VonUhrzeit, dtArbeitsFeld_BisUhrzeit, sRS_global_von1, sRS_global_von2, sRS_global_von3, sRS_global_bis1, sRS_global_bis2, sRS_global_bis3)
        siTeilFTStdAnzahl = siTmpFTStdAnzahl - siTmpPausenMin

    End Sub

    ''' <summary>
    ''' Builds a new connection and three new recordsets on every call, replacing the field
    ''' instances. It gets the personnel database path through DBConnect from the clsBnNETInit
    ''' settings, opens that database and binds all three recordsets to the connection. A failed
    ''' open is logged, not thrown. With sParm "SILENT" in any letter case, the log runs in silent
    ''' mode, which is switched off again right after.
    ''' </summary>
    Private Sub db_personal_oeffnen(ByVal sParm As String)
        Dim nError As Int16

        Dim sParmUpper As String = sParm.ToUpper

        Dim objConnect As DBConnect
        db_pers = New clsConnDB
        rsPers = New clsConnRS
        rsRegelAZ = New clsConnRS
        rs_FeierTage = New clsConnRS
        '||||||||||| konkreten Pfad ermitteln |||||||||||||||
        objConnect = New DBConnect
        objConnect.Init(ALVEDOR.Common.bnNETBasis.clsBnNETInit.AppPath, _
            ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, _
            ALVEDOR.Common.bnNETBasis.clsBnNETInit.EigeneGrundDaten)
        Dim sPers As String = objConnect.GetDBPfad(DBArten.Personal)

        ' DBConnect is only needed for the path and is disposed before the database is opened.
        objConnect.Dispose()
        objConnect = Nothing

        Try
            db_pers.OpenDatabase(sPers, nError, True, "", "")
        Catch ex As Exception
            If sParmUpper = "SILENT" Then
                ALVEDOR.Basics.bnNETBasis.clsBnNETErrorLog.SilentMode = True
            End If
            ALVEDOR.Basics.bnNETBasis.clsBnNETErrorLog.ErrorLog(ex, My.Resources.Capt_Achtung, "Fehler in Funktion db_personal_oeffnen", MessageBoxIcon.Hand)
            ALVEDOR.Basics.bnNETBasis.clsBnNETErrorLog.SilentMode = False
        End Try
        rsPers.Database = db_pers
        rsRegelAZ.Database = db_pers
        rs_FeierTage.Database = db_pers
    End Sub

#Region "Init,Dispose,etc."
    ''' <summary>
    ''' Initialisierung mit Applikationspfad und Login
    ''' </summary>
    ''' <returns>Initialisierung erfolgreich: True/False</returns>
    Public Function Init(oInit As ALVEDOR.Common.bnNETBasis.clsBnNETInit) As Boolean
        ' Passes an empty parameter to the full overload, which always returns True.
        Return Init(oInit, "")
    End Function

    ''' <summary>
    ''' Initialisierung mit Applikationspfad und Login
    ''' </summary>
    ''' <returns>Initialisierung erfolgreich: True/False</returns>
    Public Function Init(oInit As ALVEDOR.Common.bnNETBasis.clsBnNETInit, ByRef sParam As String) As Boolean
        ' Only stores the object; nothing is opened or checked here, so the result is always True.
        m_oInit = oInit
        Return True
    End Function

    Public Function Init(sAppPath As String _
                         , sLoginInfo As String _
                         , bEigeneGrundDaten As Boolean) As Boolean
        Return Init(sAppPath, sLoginInfo, bEigeneGrundDaten, "")
    End Function

    Public Function Init(sAppPath As String _
                         , sLoginInfo As String _
                         , bEigeneGrundDaten As Boolean _
                         , ByRef sParam As String) As Boolean
        ' Writes into the object that m_oInit holds, so Init(oInit) must have assigned it earlier.
        With m_oInit
            .AppPath = sAppPath
            .LoginInfo = sLoginInfo
            .EigeneGrundDaten = bEigeneGrundDaten
        End With
        Return True
    End Function

    ''' <summary>
    ''' Holds no resources of its own to release; each calculation closes its database on its own
    ''' return paths, and this only records that disposal happened.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                'nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    Private disposedValue As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Returns "OK" with the day's first start slot and last used end slot as text, or "" with both
    ''' outputs empty when the person, the schedule assignment or the schedule row is missing. The
    ''' start is sRSvon1 whenever it is not empty, even "00:00", while the end is the last of bis1,
    ''' bis2 and bis3 that is neither empty nor "00:00". Example: bis1 "12:00", bis2 "16:00" and
    ''' bis3 "00:00" give an end of "16:00"; if all three are "00:00", the end stays "".
    ''' </summary>
    Public Function ermittleRAZanfangUndEnde(ByVal vonTag As DateTime, _
                                             ByVal iMonteur As Integer, _
                                             ByRef rueckgabeAnfangUhrzeit As String, _
                                             ByRef rueckgabeEndeUhrzeit As String) As String
        Dim intRSSort As Int16
        Dim iRAZfestgeschrieben As Integer
        Dim woTag As DayOfWeek
        Dim sRSvon1 As String = ""
        Dim sRSvon2 As String = ""
        Dim sRSvon3 As String = ""
        Dim sRSbis1 As String = ""
        Dim sRSbis2 As String = ""
        Dim sRSbis3 As String = ""
        Dim sSQL As String

        rueckgabeAnfangUhrzeit = ""
        rueckgabeEndeUhrzeit = ""
        db_personal_oeffnen("")

        sSQL = "SELECT PersonalNr, fkRegelarbeitszeit " & _
               "FROM Personal " & _
                "WHERE PersonalNr = " & iMonteur
        rsPers.SQL(sSQL, "Personal", intRSSort, 0)
        If rsPers.RecordCount < 1 Then
            db_pers.CloseDatabase()
            Return ""
        Else
            ' As in ermittleRAZ, an empty or non-numeric key gives 0 and leads to the empty
            ' result.
            iRAZfestgeschrieben = Val(rsPers.Field("fkRegelarbeitszeit"))
            If iRAZfestgeschrieben < 1 Then
                db_pers.CloseDatabase()
                Return ""
            Else
                sSQL = "SELECT * FROM RegelArbeitsZeit WHERE [ID] = " & iRAZfestgeschrieben
                rsRegelAZ.SQL(sSQL, "ArbeitsZeit", intRSSort, 0)
                If rsRegelAZ.RecordCount < 1 Then
                    db_pers.CloseDatabase()
                    Return ""
                Else
                    Try
                        woTag = vonTag.DayOfWeek
                    Catch ex As Exception
                        woTag = Today.DayOfWeek
                    End Try

                    ' All seven cases make the same call, so the slots depend only on how
                    ' StartEndeZeitFeststellen maps woTag to columns.
                    Select Case woTag
                        Case 1 ' Mo
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 2
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 3
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 4
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 5
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 6
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                        Case 0
                            StartEndeZeitFeststellen(woTag, sRSvon1, sRSvon2, sRSvon3, sRSbis1, sRSbis2, sRSbis3)
                    End Select

                    If Not String.IsNullOrEmpty(sRSvon1) Then
                        rueckgabeAnfangUhrzeit = sRSvon1
                    End If
                    If Not String.IsNullOrEmpty(sRSbis1) And sRSbis1 <> "00:00" Then
                        rueckgabeEndeUhrzeit = sRSbis1
                    End If
                    If Not String.IsNullOrEmpty(sRSbis2) And sRSbis2 <> "00:00" Then
                        rueckgabeEndeUhrzeit = sRSbis2
                    End If
                    If Not String.IsNullOrEmpty(sRSbis3) And sRSbis3 <> "00:00" Then
                        rueckgabeEndeUhrzeit = sRSbis3
                    End If
                    ' Closed here on success; each early return above closes the database itself.
                    db_pers.CloseDatabase()
                    Return "OK"
                End If
            End If
        End If
    End Function
End Class
