' Classifies German words against fixed word lists and writes single words of an address into the
' full-text search table. TextRechWordInsert skips empty words and words that do not start with a
' letter or digit. It then asks TextRechWordExists whether the word and address pair is already
' stored, and only inserts when it is not. TextRechWordExists runs a query on the address
' service's SQL object and then reads the recordset that query filled, so the query call must come
' before the row count is read. The WordIs functions compare the lower-cased word against literal
' lists.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports ALVEDOR.Adressverwaltung.renmeLor.bnNETEnumerations
Imports ALVEDOR.Adressverwaltung.renmeLor.bnNETConstants
Imports ALVEDOR.Common.bnNETBasis.bnCommon
Imports ALVEDOR.Common.bnNETBasis.clsString

Partial Public Class Adressen

    'lokale Variablen zur Aufnahme der Eigenschaftswerte
#Region " Recherche "
#Region " Adressrecherche "

#Region " Volltextrecherche "
#Region " Text indizieren "

#Region " Key-Events "

    ''' <summary>
    ''' Both delegates share one parameter list, an address number plus a position and a total
    ''' count, so one handler method can match either of them.
    ''' </summary>
    Public Delegate Sub TextRechCreatedEventHandler(ByVal sAdrNrGes As String, ByVal nIndex As Integer, ByVal nCount As Integer)
    Public Delegate Sub TextRechCreatingEventHandler(ByVal sAdrNrGes As String, ByVal nIndex As Integer, ByVal nCount As Integer)
#End Region 'Key-Events

#End Region 'Text indizieren

#Region " Smalltalk - Room "

    ''' <summary>
    ''' Returns True when the lower-cased word equals one of the listed conjunctions. Multi-word
    ''' entries such as "als ob" only match when the text holds exactly one space between the parts,
    ''' because the comparison is exact. For example, "Und" becomes "und" and returns True, while
    ''' "und " with a trailing space returns False.
    ''' </summary>
    Private Function WordIsKonjunktion(ByVal sWord As String) As Boolean

        Select Case sWord.ToLower
            Case "aber" : Return True
            Case "als" : Return True
            Case "als dass" : Return True
            Case "als ob" : Return True
            Case "auf dass" : Return True
            Case "bevor" : Return True
            Case "bis" : Return True
            Case "da" : Return True
            Case "damit" : Return True
            Case "dass" : Return True
            Case "denn" : Return True
            Case "desto" : Return True
            Case "ehe" : Return True
            Case "falls" : Return True
            Case "indem" : Return True
            Case "insofern" : Return True
            Case "insoweit" : Return True
            Case "modal" : Return True
            Case "nachdem" : Return True
            Case "ob" : Return True
            Case "obgleich" : Return True
            Case "obwohl" : Return True
            Case "oder" : Return True
            Case "ohne dass" : Return True
            Case "seit" : Return True
            Case "seitdem" : Return True
            Case "so dass" : Return True
            Case "sobald" : Return True
            Case "sofern" : Return True
            Case "solange" : Return True
            Case "sondern" : Return True
            Case "soweit" : Return True
            Case "statt dass" : Return True
            Case "umso" : Return True
            Case "und" : Return True
            Case "ungeachtet" : Return True
            ' Umlauts are written out as "ae", so "während" with an umlaut falls to Case Else and
            ' returns False.
            Case "waehrend" : Return True
            Case "wenn" : Return True
            Case "wenngleich" : Return True
            Case "wie" : Return True
            Case "wie wenn" : Return True
            Case "wiewohl" : Return True
            Case "wohingegen" : Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Covers articles and demonstrative, interrogative and indefinite forms. "wie" is also listed
    ''' as a conjunction and as an interrogative, so one word can pass several of these checks at
    ''' once.
    ''' </summary>
    Private Function WordIsPronomen(ByVal sWord As String) As Boolean

        Select Case sWord.ToLower

            Case "der" : Return True
            Case "die" : Return True
            Case "das" : Return True

            Case "ein" : Return True
            Case "eine" : Return True
            Case "einer" : Return True
            Case "eines" : Return True

            Case "dies" : Return True
            Case "diese" : Return True
            Case "dieser" : Return True
            Case "dieses" : Return True

            Case "jene" : Return True
            Case "jener" : Return True
            Case "jenes" : Return True

            Case "derselbe" : Return True
            Case "dieselbe" : Return True
            Case "dasselbe" : Return True

            Case "wer" : Return True
            Case "wie" : Return True
            Case "was" : Return True
            Case "welch" : Return True
            Case "welche" : Return True
            Case "welcher" : Return True
            Case "welches" : Return True

            Case "manch" : Return True
            Case "manche" : Return True
            Case "mancher" : Return True
            Case "manches" : Return True

            Case "all" : Return True
            Case "alle" : Return True
            Case "alles" : Return True

            Case "jeder" : Return True
            Case "jede" : Return True
            Case "jedes" : Return True

            Case "kein" : Return True
            Case "keiner" : Return True
            Case "keine" : Return True
            Case "keines" : Return True

            Case "mehrere" : Return True
            Case "mehreres" : Return True

            Case "etliche" : Return True
            Case "etliches" : Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' "wer", "wie" and "was" also appear in the pronoun list, so these three words return True
    ''' from both functions.
    ''' </summary>
    Private Function WordIsInterrogative(ByVal sWord As String) As Boolean

        Select Case sWord.ToLower
            Case "wer" : Return True
            Case "wie" : Return True
            Case "was" : Return True
            Case "wo" : Return True
            Case "wozu" : Return True
            Case "wieso" : Return True
            Case "weshalb" : Return True
            Case "warum" : Return True
            Case "woher" : Return True
            Case "wohin" : Return True
            Case "wovon" : Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Matches salutation words and "firma". Only the spelling "fraeulein" matches, so "Fräulein"
    ''' with an umlaut returns False.
    ''' </summary>
    Private Function WordIsAnrede(ByVal sWord As String) As Boolean

        Select Case sWord.ToLower
            Case "herr" : Return True
            Case "herrn" : Return True
            Case "frau" : Return True
            Case "fraeulein" : Return True
            Case "dame" : Return True
            Case "damen" : Return True
            Case "firma" : Return True

            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Matches only when the whole word is "ung" or "ing", so a longer word such as "Zeitung"
    ''' returns False.
    ''' </summary>
    Private Function WordIsEnding(ByVal sWord As String) As Boolean

        Select Case sWord.ToLower
            Case "ung", "ing"
                Return True

            Case Else
                Return False
        End Select
    End Function

#End Region 'Smalltalk - Room

#End Region 'Volltextrecherche

#Region " Recherche - Interne "
    ''' <summary>
    ''' Char.IsLetterOrDigit(String, Integer) throws on an empty string or Nothing, so callers must
    ''' rule those out first, as TextRechWordInsert does.
    ''' </summary>
    Private Function WordBeginningOK(ByVal sWord As String) As Boolean
        Return Char.IsLetterOrDigit(sWord, 0)
    End Function

    '''<summary>Fügt einen Begriff in die Volltext-Recherche Tabelle ein.</summary>
    Private Function TextRechWordInsert(ByVal sWord As String, ByVal sAdrNrGes As String) As Boolean
        '================================================================
        '
        'Beschreibung:  Fügt einen Begriff in die Volltext-Recherche Tabelle ein.
        '
        'Parameter:     sWord - Enthält das einzufügende Wort.
        '               sAdrNrGes - Enthält die Adressnummer.
        'Returns:       TRUE, wenn kein Fehler aufgetreten ist.
        'Aufruf durch:  TextRechAdd
        'Aufruf von:    TextRechWordExists, InsertTextRech
        '
        '================================================================
        Try
            ' In Visual Basic, Nothing = "" is True, so a Nothing word also returns here before
            ' WordBeginningOK can index it. An empty word counts as success with nothing written.
            If sWord = "" Then Return True
            ' A word starting with punctuation, such as "-abc", is skipped but still reported as
            ' True, so the caller cannot tell a skipped word from an inserted one.
            If Not WordBeginningOK(sWord) Then Return True
            ' The check is per word and address, so the same word is stored once for each address
            ' that contains it, and repeats within one address add no second row.
            If Not TextRechWordExists(sWord, sAdrNrGes) Then
                ' The insert's own Boolean result becomes this function's result.
                Return _addressService.SQL.InsertTextRech(sWord, sAdrNrGes)
            Else
                Return True
            End If

        Catch ex As Exception
            ' Any exception from the existence query or the insert ends up here. The message names
            ' both the word and the address number, and how it is shown depends on
            ' AddressServer.nErrorMessageType; the function then returns False.
            ErrorLog(ex,
                     "Fehler beim Schreiben des Ausdrucks '" & sWord & "' in die Textrecherche zur Adresse '" & sAdrNrGes & "'!",
                     enuLogType.Full, AddressServer.nErrorMessageType, System.Windows.Forms.MessageBoxIcon.Error, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False

        End Try
    End Function

    '################################################################
    '
    'Beschreibung:  Überprüfung, ob das Wort schon in der
    '               Volltextrecherche vorhanden ist.
    '
    'Parameter:     sWord - Wort nach dem gesucht wird.
    '               sAdrNrGes - Adressnummer
    'Aufruf von:    TextRechIndex, TextRechAdd
    'Aufruf durch:  QueryTextRechWordExists
    'Returns:       True, wenn das Wort vorhanden ist.
    '
    '################################################################
    Private Function TextRechWordExists(ByVal sWord As String, ByVal sAdrNrGes As String) As Boolean

        ' When the query call returns False, the word counts as absent, so TextRechWordInsert will
        ' go on and try the insert.
        If _addressService.SQL.QueryTextRechWordExists(sWord, sAdrNrGes) Then
            ' RecordCount comes from rsTextRechWordExists, which the query call above has just
            ' filled; one or more matching rows means the pair already exists.
            Return (_addressService.SQL.rsTextRechWordExists.RecordCount > 0)
        Else
            Return False
        End If
    End Function
#End Region 'Recherche - Interne

#End Region 'Adressrecherche


#End Region 'Recherche

End Class
