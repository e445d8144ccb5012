' Builds the full-text search entries for one address. TextRech normalizes a free-text expression
' with TextRechReplace and splits it into space-separated words. It caps each word at 29
' characters and stores it with TextRechWordInsert under the address number, optionally also
' storing shorter suffixes via TextRechWordSplit. The first failing insert stops the run and False
' propagates up. TextRechWordCheck and WordIsPräposition classify filler words against a lowercase
' list spelled with ae, oe, ue and ss, matching what the normalization produces.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ALVEDOR.Common.bnNETBasis

Partial Public Class Adressen

#Region "Variable Declaration"

#End Region

#Region "Private"

#Region "Textrecherche"

    ''' <summary>
    ''' Returns True for a missing or empty expression, since there is nothing to index. Otherwise
    ''' it returns True only if every word, and every suffix when bSplit is set, was stored.
    ''' Exceptions are logged with sLastStep and yield False.
    ''' </summary>
    Private Function TextRech(ByVal sAdrNrGes As String, _
            ByVal sExpression As String, _
            ByVal bSplit As Boolean) As Boolean

        Dim lCount As Integer = 0
        ' Set before each phase so the error log names the step that was running when an exception
        ' occurred.
        Dim sLastStep As String = ""

        Try

            ' Leerer Ausdruck
            If sExpression Is Nothing Then
                TextRech = True
                Exit Function
            End If

            ' ohne Ausdruck abbrechen
            If sExpression.Length = 0 Then
                TextRech = True
                Exit Function
            End If

            ' Sonderzeichen umwandeln
            sLastStep = "Sonderzeichen umwandeln"
            Dim sReplacedExpression As String = TextRechReplace(sExpression)

            ' Ausdruck aufsplitten
            sLastStep = "Ausdruck in Wörter aufsplitten"
            ' Only spaces separate words here, which is why TextRechReplace first turns line
            ' breaks and tabs into spaces.
            Dim sArrWords() As String = sReplacedExpression.Split(" ".ToCharArray)

            ' je Wort
            sLastStep = "Einzelne Wörter durchlaufen"
            For lCount = 0 To sArrWords.GetUpperBound(0)

                ' Max Wordlength
                If sArrWords(lCount).Trim.Length > 29 Then
                    ' Trimmed words longer than 29 characters are cut to their first 29; the
                    ' shortened word is also what gets split below.
                    sArrWords(lCount) = Left(sArrWords(lCount).Trim, 29)
                End If

                ' Wort speichern
                sLastStep = "Wort in die Textrecherche speichern"
                ' A failed insert aborts the whole expression; this code does not remove words
                ' already stored before it.
                If Not TextRechWordInsert(sArrWords(lCount).Trim, sAdrNrGes) Then
                    TextRech = False
                    Exit Function
                End If

                ' falls erlaubt, Wort aufsplitten
                If bSplit Then

                    ' aufsplitten
                    sLastStep = "Wort zerlegen"
                    If Not TextRechWordSplit(sAdrNrGes, sArrWords(lCount).Trim) Then
                        TextRech = False
                        Exit Function
                    End If

                End If

            Next lCount

            TextRech = True
        Catch ex As System.Exception

            ErrorLog(ex, _
                    "Fehler beim Erstellen der Textrecherche zum Ausdruck '" & sExpression & "'!" & _
                    "Bei: '" & sLastStep & "'", _
                    modErrorLog.enuLogType.Full, _
                    AddressServer.nErrorMessageType, _
                    MessageBoxIcon.Error, _
                    clsBnNETInit.LoginInfo, _
                    APP_NAME, _
                    _addressService.sLogFile)
            TextRech = False

        End Try

    End Function

    ''' <summary>
    ''' Uppercases first so that only the uppercase umlauts need replacing; the result is the form
    ''' in which words are indexed.
    ''' </summary>
    Private Function TextRechReplace(ByVal sExpression As String) As String

        ' alles auf Versalien
        Dim sWork As String = sExpression.ToUpper

        ' alles was einen Wordwechsel bedeutet, durch ein Leerzeichen ersetzen
        sWork = sWork.Replace(vbCrLf, " ")
        ' CRLF pairs were already turned into one space above; handling CR and LF first would turn
        ' each pair into two spaces and hence an extra empty word after splitting.
        sWork = sWork.Replace(vbCr, " ")
        sWork = sWork.Replace(vbLf, " ")
        sWork = sWork.Replace(vbTab, " ")
        sWork = sWork.Replace("#", "")

        ' Umlaute und ß ersetzen
        sWork = sWork.Replace("Ä", "AE")
        sWork = sWork.Replace("Ö", "OE")
        sWork = sWork.Replace("Ü", "UE")
        ' ToUpper leaves ß unchanged, so it is still replaced in its lowercase form, e.g. "Straße"
        ' becomes "STRASSE".
        sWork = sWork.Replace("ß", "SS")

        TextRechReplace = sWork

    End Function

    ''' <summary>
    ''' Stores each suffix by dropping the leading character one at a time, so searches can match
    ''' word endings. Example: "STRASSE" (7 characters) adds "TRASSE", "RASSE" and "ASSE". Words of
    ''' four or fewer characters add nothing and return True.
    ''' </summary>
    Private Function TextRechWordSplit(ByVal sAdrNrGes As String, _
            ByVal sWord As String) As Boolean

        Dim sLastStep As String = ""
        Dim sWork As String = sWord

        Try

            ' zu kleines Wort abbrechen, kann nicht verkürzt werden
            If sWork.Length <= 4 Then
                TextRechWordSplit = True
                Exit Function
            End If

            ' Wort bis minimal 4 Zeichen aufsplitten
            sLastStep = "Wort bis minimal drei Zeichen zerlegen"
            ' The length is checked before shortening, so the last suffix stored has exactly four
            ' characters.
            While sWork.Length > 4

                ' Wort verkürzen
                sLastStep = "Wort um ein Zeichen verkürzen"
                sWork = sWork.Substring(1, sWork.Length - 1)

                ' Wort überprüfen
                sLastStep = "Wort überprüfen"

                ' Wort einsetzen
                sLastStep = "Wort in Textrecherche speichern"
                If Not TextRechWordInsert(sWork.Trim, sAdrNrGes) Then
                    TextRechWordSplit = False
                    Exit Function
                End If
            End While

            TextRechWordSplit = True
        Catch ex As System.Exception

            ErrorLog(ex, _
                    "Fehler beim Aufsplitten des Ausdrucks '" & sWord & "' für die Textrecherche!" & _
                    "Bei: '" & sLastStep & "'", _
                    modErrorLog.enuLogType.Full, _
                    AddressServer.nErrorMessageType, _
                    MessageBoxIcon.Error, _
                    clsBnNETInit.LoginInfo, _
                    APP_NAME, _
                    _addressService.sLogFile)
            TextRechWordSplit = False
        End Try

    End Function

    ''' <summary>
    ''' Returns False as soon as one of the six checks classes the word as filterable, and True only
    ''' when none does.
    ''' </summary>
    Private Function TextRechWordCheck(ByVal sWord As String) As Boolean

        ' Prüfen, ob Wort filterbar ist: bei filterbaren Wörtern False zurückgeben
        If WordIsPräposition(sWord) Then Return False
        If WordIsKonjunktion(sWord) Then Return False
        If WordIsPronomen(sWord) Then Return False
        If WordIsInterrogative(sWord) Then Return False
        If WordIsAnrede(sWord) Then Return False
        If WordIsEnding(sWord) Then Return False

        ' sonstige Filter
        Return True

    End Function

    Private Function WordIsPräposition(ByVal sWord As String) As Boolean

        ' Wort klein geschrieben mit der Liste vergleichen
        Select Case sWord.ToLower
            Case "ab", "abseits", "abzueglich", "an", "angesichts", "anlaesslich", "auf", "auf Grund", _
                "aufgrund", "aus", "ausschliesslich", "ausser", "ausserhalb", "bei", "betreffs", _
                "bezueglich", "binnen", "bis", "dank", "diesseits", "durch", "einschliesslich", "entgegen", _
                "entlang", "fern", "fuer", "gegen", "gegenueber", "gemaess", "hinter", "in", "in Folge", _
                "infolge", "inmitten", "innerhalb", "jenseits", "laengs", "laut", "mangels", "mit", _
                "mittels", "nach", "naechst", "nahe", "neben", "noerdlich", "oberhalb", "ohne", _
                "oestlich", "seit", "seitens", "seitlich", "statt", "suedlich", "trotz", "ueber", _
                "um", "unbeschadet", "unfern", "ungeachtet", "unter", "unterhalb", "unweit", "von", _
                "vor", "waehrend", "wegen", "westlich", "wider", "zu", "zufolge", "zunaechst", _
                "zuwider", "zuzueglich", "zwischen"
                Return True
        End Select

        Return False

    End Function
#End Region

#End Region

End Class
