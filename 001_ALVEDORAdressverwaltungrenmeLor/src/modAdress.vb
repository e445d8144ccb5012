' Works out the debtor or creditor number for an address from module-level settings kept for each
' kind. A number typed by the user is checked against the address database; otherwise one is
' generated, either by counting up from a start value or from a prefix built from the address's
' first character plus a zero-padded counter. DebitKreditNrErmitteln opens the database through
' dbOpenAdress and leaves the open connection in the shared dbAdressen for the generators, which
' read the shared recordsets filled by QueryDebitKreditNr and QueryDebitKreditNrMax and close the
' database themselves. Results are -1 for failure or a declined prompt, 0 for no number, otherwise
' the number.
Imports System.Windows.Forms

Module modAdress

    ' ALVEDOR-Check
    Friend bAlvedorIntern As Boolean = False
    Friend bAlvedorShowInfos As Boolean = False

    ''' <summary>
    ''' Per-type settings read by DebitKreditNrErmitteln and the counting helper; left unset they
    ''' default to dk5Stellig, start value 0 and automatic numbering off, so the generating path
    ''' returns 0.
    ''' </summary>
    Friend nDebitNrLen As enuDebitKreditNr
    Friend lDebitNrStartValue As Long
    Friend bDebitNrAutoValue As Boolean

    Friend nKreditNrLen As enuDebitKreditNr
    Friend lKreditNrStartValue As Long
    Friend bKreditNrAutoValue As Boolean

    ''' <summary>
    ''' The numeric order matters: DebitKreditNrErmittlenMehrstellig receives the value as an
    ''' Integer and compares it with 5 to 8, which are Fortlaufend, DATEV, DATEV6 and DATEV7.
    ''' </summary>
    Friend Enum enuDebitKreditNr
        dk5Stellig
        dk6Stellig
        dk7Stellig
        dk8Stellig
        dk9Stellig
        Fortlaufend
        DATEV
        DATEV6
        DATEV7
    End Enum

    ''' <summary>
    ''' nAdrArt 0 means debtor and 1 creditor, as the Select below maps them; any other type never
    ''' opens the database and decides from the old type and current number alone.
    ''' </summary>
    Friend Function DebitKreditNrErmitteln(
        sTxtDebitKreditNr As String,
        nDebitKreditNr As Integer,
        nAdrArt As Integer,
        nOldAdrArt As Integer,
        sAdrNrA As String,
        sAdrDBPath As String,
        bAlvedorIntern As Boolean,
        bNew As Boolean) As Integer

        Dim sBez As String = ""
        Dim nDebitKreditNrLen As enuDebitKreditNr
        Dim lDebitKreditNrStartValue As Long
        Dim bAutoValue As Boolean

        Dim dRes As DialogResult

        ' Adressart festlegen
        Select Case nAdrArt
            Case 0
                sBez = "Debitorennummer"
                bAutoValue = bDebitNrAutoValue
                nDebitKreditNrLen = nDebitNrLen
                lDebitKreditNrStartValue = lDebitNrStartValue
            Case 1
                sBez = "Kreditorennummer"
                bAutoValue = bKreditNrAutoValue
                nDebitKreditNrLen = nKreditNrLen
                lDebitKreditNrStartValue = lKreditNrStartValue
            Case Else
                ' For an existing address moved to another type, a creditor number is dropped, a
                ' debtor number is kept only if the user confirms, and a number under any other
                ' old type is kept; a new address or a number of zero or below gives 0.
                If bNew Then
                    Return 0
                Else
                    If nDebitKreditNr > 0 Then
                        If nOldAdrArt = 1 Then
                            Return 0
                        Else
                            If nOldAdrArt = 0 Then
                                dRes = MessageBox.Show("Soll die Debitorennummer beibehalten werden?", APP_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                If dRes = DialogResult.Yes Then
                                    Return nDebitKreditNr
                                Else
                                    Return 0
                                End If
                            Else
                                Return nDebitKreditNr
                            End If
                        End If
                    Else
                        Return 0
                    End If
                End If
        End Select

        ' Datenbank öffnen
        If Not dbOpenAdress(sAdrDBPath) Then
            ' Opening failed, so the shared handle is cleared and -1 returned; after a successful
            ' open, every branch below closes and clears dbAdressen, either directly or inside the
            ' generator it calls.
            dbAdressen = Nothing
            DebitKreditNrErmitteln = -1
            Exit Function
        End If

        ' DebitKreditNr vorgegeben
        If sTxtDebitKreditNr <> "" And Val(sTxtDebitKreditNr) <> 0 Then
            ' Reached only when Val finds a non-zero leading number; empty text, "0" or text not
            ' starting with digits goes to automatic numbering instead.
            If Not QueryDebitKreditNr(sTxtDebitKreditNr, nAdrArt) Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return -1
            End If

            ' DebitKreditNr noch nicht vergeben
            If rsDebitKreditNr.RecordCount = 0 Then
                ' No record with this number for this type means it is free, so it is returned as
                ' typed.
                rsDebitKreditNr = Nothing
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return CInt(sTxtDebitKreditNr)

                ' DebitKreditNr schon vergeben
            Else
                ' A taken number can still be reused as a diverse number if the user agrees;
                ' declining returns -1.
                If bNew Then
                    dRes = MessageBox.Show("Die " & sBez & " '" & sTxtDebitKreditNr & "' ist bereits vergeben!" & vbCrLf & "Soll sie als diverse " & sBez & " erneut vergeben werden?", APP_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If dRes = DialogResult.Yes Then
                        dbAdressen.CloseDatabase()
                        dbAdressen = Nothing
                        Return CInt(sTxtDebitKreditNr)
                    Else
                        dbAdressen.CloseDatabase()
                        dbAdressen = Nothing
                        Return -1
                    End If
                Else
                    ' For an existing address, a match equal to its own current number is the
                    ' address itself and is accepted without asking; only a different taken number
                    ' triggers the prompt.
                    If nDebitKreditNr <> Val(sTxtDebitKreditNr) Then
                        dRes = MessageBox.Show("Die " & sBez & " '" & sTxtDebitKreditNr & "' ist bereits vergeben!" & vbCrLf & "Soll sie als diverse " & sBez & " erneut vergeben werden?", APP_NAME, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If dRes = DialogResult.Yes Then
                            dbAdressen.CloseDatabase()
                            dbAdressen = Nothing
                            Return CInt(sTxtDebitKreditNr)
                        Else
                            dbAdressen.CloseDatabase()
                            dbAdressen = Nothing
                            Return -1
                        End If
                    Else
                        dbAdressen.CloseDatabase()
                        dbAdressen = Nothing
                        Return CInt(sTxtDebitKreditNr)
                    End If
                End If
            End If

            ' AutoValue
        Else
            If Not bAutoValue Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return 0
            Else
                ' The generators expect the database opened above and close it before returning.
                If nDebitKreditNrLen = enuDebitKreditNr.Fortlaufend Then
                    Return DebitKreditNrErmittlenFortlaufend(nAdrArt, sBez)
                Else
                    Return DebitKreditNrErmittlenMehrstellig(sAdrNrA, nAdrArt, sBez, CInt(nDebitKreditNrLen))
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Counts on from the highest stored number of this type: no rows, a max of "0" with an empty
    ''' AdrNrGesMax, or a max below the start value gives the start value, otherwise max + 1; e.g.
    ''' start 10000 with max 10457 gives 10458, and with max 500 gives 10000.
    ''' </summary>
    Private Function DebitKreditNrErmittlenFortlaufend(nAdrArt As Integer, sBezeichnung As String) As Integer

        Dim lDebitKreditNr As Long
        Dim sDebitKreditNr As String = ""
        Dim sTemp As String = ""

        Try

            ' Startwert festlegen
            Select Case nAdrArt
                Case 0
                    lDebitKreditNr = lDebitNrStartValue
                Case 1
                    lDebitKreditNr = lKreditNrStartValue
            End Select

            ' maximale DebitKreditNr ermitteln
            If Not QueryDebitKreditNrMax(nAdrArt) Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return -1
            End If

            ' es existiert noch keine DebitKreditNr
            If rsDebitKreditNrMax.RecordCount = 0 Then
                sDebitKreditNr = lDebitKreditNr.ToString
            Else

                If CStr(rsDebitKreditNrMax.Field("DebitKreditNrMax")) = "0" And CStr(rsDebitKreditNrMax.Field("AdrNrGesMax")) = "" Then
                    sDebitKreditNr = lDebitKreditNr.ToString
                ElseIf CLng(rsDebitKreditNrMax.Field("DebitKreditNrMax")) < lDebitKreditNr Then
                    sDebitKreditNr = lDebitKreditNr.ToString
                Else
                    sTemp = CStr(rsDebitKreditNrMax.Field("DebitKreditNrMax"))
                    sDebitKreditNr = (CLng(sTemp) + 1).ToString
                End If

            End If

            dbAdressen.CloseDatabase()
            dbAdressen = Nothing
            ' A value beyond Integer range makes CInt throw, and the Catch closes the database and
            ' returns -1.
            Return CInt(sDebitKreditNr)

        Catch ex As Exception
            If dbAdressen IsNot Nothing Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
            End If
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Generates numbers whose last digit is 1: it starts at 1400001, otherwise strips the final 1
    ''' from the highest stored number, adds one and appends 1, e.g. 1400051 becomes 1400061; a max
    ''' ending in any other digit is refused with a warning and -1.
    ''' </summary>
    Private Function DebitKreditNrErmittlenALVEDORLogik(nAdrArt As Integer, sBezeichnung As String) As Integer

        Try

            Dim sDebitKreditNr As String = ""
            Dim sTemp As String = ""

            ' maximale DebitKreditNr ermitteln
            If Not QueryDebitKreditNrMax(nAdrArt) Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return -1
            End If

            ' es existiert noch keine DebitKreditNr
            If rsDebitKreditNrMax.RecordCount = 0 Then
                sDebitKreditNr = "1400001"

            Else

                If CStr(rsDebitKreditNrMax.Field("DebitKreditNrMax")) = "0" And CStr(rsDebitKreditNrMax.Field("AdrNrGesMax")) = "" Then
                    sDebitKreditNr = "1400001"
                Else
                    sTemp = CStr(rsDebitKreditNrMax.Field("DebitKreditNrMax"))
                    If Right(sTemp, 1) <> "1" Then
                        MessageBox.Show("Die " & sBezeichnung & " der Adresse '" & CStr(rsDebitKreditNrMax.Field("AdrNrGesMax")) & "' lässt kein Weiterzählen der " & sBezeichnung & " zu!", APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return -1
                    Else
                        sTemp = Left(sTemp, sTemp.Length - 1)
                        sDebitKreditNr = (CLng(sTemp) + 1).ToString & "1"
                    End If
                End If

            End If

            dbAdressen.CloseDatabase()
            dbAdressen = Nothing
            Return CInt(sDebitKreditNr)

        Catch ex As Exception
            Return -1
        End Try

    End Function

    ''' <summary>
    ''' Builds candidates from a two-digit prefix taken from the first character of sAdrNrA plus a
    ''' zero-padded counter, and probes the database upward until QueryDebitKreditNr finds no
    ''' record; an empty sAdrNrA makes Substring throw, which ends in -1.
    ''' </summary>
    Private Function DebitKreditNrErmittlenMehrstellig(sAdrNrA As String, nAdrArt As Integer, sBezeichnung As String, nDebitKreditNrLen As Integer) As Integer

        Dim sTemp As String = ""
        Dim lDebitKreditNr As Long
        Dim sLastValue As String = ""
        Dim sTempDebitKreditNr As String = ""
        Dim bValid As Boolean

        Try

            ' These literals test the enum's ordinal values, so 6, 7 and 8 are DATEV, DATEV6 and
            ' DATEV7: the prefix is the digit, or the letter's position with A = 1 (Asc - 64),
            ' plus 10 for debtors or 70 for creditors, e.g. "M" gives 23 for a debtor and 83 for a
            ' creditor.
            If nDebitKreditNrLen = 6 Or nDebitKreditNrLen = 7 Or nDebitKreditNrLen = 8 Then
                Select Case nAdrArt
                    Case 0 ' Debitoren
                        If IsNumeric(sAdrNrA.Substring(0, 1)) Then
                            sTemp = Format(CInt(sAdrNrA.Substring(0, 1)) + 10, "00")
                        Else
                            sTemp = Format(Asc(sAdrNrA.Substring(0, 1)) - 64 + 10, "00")
                        End If

                    Case 1 ' Kreditoren
                        If IsNumeric(sAdrNrA.Substring(0, 1)) Then
                            sTemp = Format(CInt(sAdrNrA.Substring(0, 1)) + 70, "00")
                        Else
                            sTemp = Format(Asc(sAdrNrA.Substring(0, 1)) - 64 + 70, "00")
                        End If
                End Select
            ElseIf nDebitKreditNrLen = 5 Then
                ' Value 5 is Fortlaufend, which gets no prefix and no padding, so its candidates
                ' are the bare counter 1, 2, 3 and so on.
                sTemp = ""
            Else
                ' The fixed-length types dk5Stellig to dk9Stellig use the digit or letter position
                ' without an offset, padded to two digits, e.g. "3" gives "03" and "B" gives "02".
                If IsNumeric(sAdrNrA.Substring(0, 1)) Then
                    sTemp = Format(CInt(sAdrNrA.Substring(0, 1)), "00")
                Else
                    sTemp = Format(Asc(sAdrNrA.Substring(0, 1)) - 64, "00")
                End If
            End If

            ' Stellen und Format festlegen
            Select Case nDebitKreditNrLen
                ' The mask adds three to seven digits after the two-digit prefix, so dk5Stellig to
                ' dk9Stellig yield 5 to 9 digits, and DATEV, DATEV6 and DATEV7 yield 5, 6 and 7.
                Case enuDebitKreditNr.DATEV
                    sLastValue = "000"
                Case enuDebitKreditNr.DATEV6
                    sLastValue = "0000"
                Case enuDebitKreditNr.DATEV7
                    sLastValue = "00000"
                Case enuDebitKreditNr.dk5Stellig
                    sLastValue = "000"
                Case enuDebitKreditNr.dk6Stellig
                    sLastValue = "0000"
                Case enuDebitKreditNr.dk7Stellig
                    sLastValue = "00000"
                Case enuDebitKreditNr.dk8Stellig
                    sLastValue = "000000"
                Case enuDebitKreditNr.dk9Stellig
                    sLastValue = "0000000"
                Case enuDebitKreditNr.Fortlaufend
                    sLastValue = ""
            End Select

            ' lDebitKreditNr starts at 0, so the first candidate uses counter 1.
            Do
                lDebitKreditNr += 1
                If nDebitKreditNrLen <> enuDebitKreditNr.Fortlaufend Then
                    ' When the counter reaches the first value the mask cannot hold (10000 for
                    ' "0000"), it restarts at 0 and the prefix moves up by 26, e.g. 23, then 49
                    ' and 75; the next step, 101, is refused with -1 because the range is
                    ' exhausted.
                    If lDebitKreditNr = CLng("1" & sLastValue) Then
                        lDebitKreditNr = 0
                        sTemp = (CInt(sTemp) + 26).ToString
                        If CInt(sTemp) >= 100 Then
                            dbAdressen.CloseDatabase()
                            dbAdressen = Nothing
                            MessageBox.Show("Es können keine weiteren " & sBezeichnung & " mehr vergeben werden!", APP_NAME, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return -1
                        End If
                    End If
                End If

                ' Without a mask the counter is appended unpadded; with one, Format pads it, e.g.
                ' prefix "13" and counter 1 with "0000" give "130001".
                If sLastValue = "" Then
                    sTempDebitKreditNr = sTemp & lDebitKreditNr.ToString
                Else
                    sTempDebitKreditNr = sTemp & Format(lDebitKreditNr, sLastValue)
                End If

                If Not QueryDebitKreditNr(sTempDebitKreditNr, nAdrArt) Then
                    dbAdressen.CloseDatabase()
                    dbAdressen = Nothing
                    Return -1
                Else
                    ' An empty result for this type means the candidate is free and ends the loop;
                    ' a taken candidate just advances the counter.
                    If rsDebitKreditNr.RecordCount = 0 Then
                        bValid = True
                    Else
                        bValid = False
                    End If
                End If
            Loop Until bValid

            If bValid Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return CInt(sTempDebitKreditNr)
            Else
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
                Return -1
            End If

        Catch ex As Exception
            If dbAdressen IsNot Nothing Then
                dbAdressen.CloseDatabase()
                dbAdressen = Nothing
            End If
            Return -1
        End Try

    End Function

End Module
