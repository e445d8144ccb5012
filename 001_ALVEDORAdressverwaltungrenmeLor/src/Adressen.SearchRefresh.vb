' Runs address searches against the database held by _addressService.SQL and copies the matching
' rows into the in-memory list m_Adressen through AdressDataFromRecordset. Every public method
' here follows one pattern: open the database only when dbAdressen is Nothing, run one or more
' queries through the SQL helper, copy the rows, and close and release the connection on exit only
' if this method opened it. Search2Print and SearchTextRech start from an emptied list. Refresh
' and RefreshZahlungsKondition reload an entry that already exists at a given index, and MoveFirst
' appends an address only when it is not loaded yet. Results are Boolean success flags, or an
' index with -1 for failure in MoveFirst.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ALVEDOR.Common.fenlaVioBasis

Partial Public Class Adressen
    Implements _Adressen

    ''' <summary>
    ''' Builds a filtered and sorted address list. Each non-empty filter argument becomes one LIKE
    ''' condition, and all of them must match. The sort choice becomes an ORDER BY clause.
    ''' QueryAdressen2PrintVerteiler runs when sVerteiler is given, and QueryAdressen2Print runs
    ''' otherwise. ComVisible(False) hides this method from COM clients, unlike the members that
    ''' implement _Adressen. A search that finds nothing still returns True, with the list left
    ''' empty.
    ''' </summary>
    <ComVisible(False)>
    Public Function Search2Print(ByVal sSelekt1 As String, ByVal sSelekt2 As String, ByVal sLand As String, ByVal sPLZ As String, ByVal sOrt As String, ByVal sVerteiler As String, ByVal nSortBy As Adressen.enuSortBy, ByVal nSortOrder As Adressen.enuSortOrder, ByVal nAddressRange As Adressen.enuAddressRange) As Boolean
        ' bDbOpen is True when a connection already existed. Only when it is False does this
        ' method close and release the database on its exit paths, so a caller that opened the
        ' connection keeps it.
        Dim bDbOpen As Boolean = False
        NewAdresse()
        ' The count is reset before any query runs, so a search that fails or matches nothing does
        ' not leave earlier results counted.
        m_nCount = 0
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        Dim sPrefix As String
        ' The operator is fixed to AND, so every supplied filter narrows the result and none of
        ' them widens it.
        Dim sOperator As String = "AND"
        Dim sWhere As String = ""
        Dim sOrderBy As String = ""

        Try
            If sSelekt1 <> "" Then
                ' The first condition gets "WHERE " and every later one gets "AND ". For sLand
                ' "DE" and sOrt "Ber" the clause becomes "WHERE adrOrte.Land LIKE '%DE%' AND
                ' adrOrte.Ort LIKE '%Ber%' ". Each fragment ends in a space, so the next piece can
                ' be appended directly.
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                ' The value passes through SQLReplace before it is placed between quotes. The % on
                ' both sides matches the text anywhere inside the column.
                sWhere = sWhere & sPrefix & "adrSelekts1.Selekt LIKE '%" & _addressService.SQL.SQLReplace(sSelekt1) & "%' "
            End If
            If sSelekt2 <> "" Then
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                sWhere = sWhere & sPrefix & "adrSelekts2.Selekt LIKE '%" & _addressService.SQL.SQLReplace(sSelekt2) & "%' "
            End If
            If sLand <> "" Then
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                sWhere = sWhere & sPrefix & "adrOrte.Land LIKE '%" & _addressService.SQL.SQLReplace(sLand) & "%' "
            End If
            If sPLZ <> "" Then
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                ' Unlike the other filters, the postal code only has a trailing %, so it is a
                ' prefix match: "80" matches 80331 but not 18080. The filter reads PLZN, while
                ' sorting uses PLZ.
                sWhere = sWhere & sPrefix & "adrOrte.PLZN LIKE '" & _addressService.SQL.SQLReplace(sPLZ) & "%' "
            End If
            If sOrt <> "" Then
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                sWhere = sWhere & sPrefix & "adrOrte.Ort LIKE '%" & _addressService.SQL.SQLReplace(sOrt) & "%' "
            End If
            If sVerteiler <> "" Then
                sPrefix = IIf(sWhere = "", "WHERE ", sOperator & " ").ToString()
                sWhere = sWhere & sPrefix & "adrVerteiler.Verteiler LIKE '%" & _addressService.SQL.SQLReplace(sVerteiler) & "%' "
            End If
        Catch ex As Exception
            ' If building the WHERE clause fails, the error is logged and the method returns False
            ' before any query runs.
            modErrorLog.ErrorLog(ex, "Fehler beim Erstellen der WHERE-Klausel!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

        Try
            ' SortNone, or any value not listed here, leaves sOrderBy empty, so the query is
            ' unsorted.
            Select Case nSortBy
                Case Adressen.enuSortBy.SortNone
                    sOrderBy = ""
                Case Adressen.enuSortBy.SortAdresse
                    sOrderBy = "ORDER BY adrAdressen.AdrNrGes"
                Case Adressen.enuSortBy.SortDebitKreditNr
                    sOrderBy = "ORDER BY adrAdressen.DebitKreditNr"
                Case Adressen.enuSortBy.SortPLZ
                    sOrderBy = "ORDER BY adrOrte.PLZ"
                Case Adressen.enuSortBy.SortOrt
                    sOrderBy = "ORDER BY adrOrte.Ort"
                Case Adressen.enuSortBy.SortSelekt1
                    sOrderBy = "ORDER BY adrSelekts1.Selekt"
                Case Adressen.enuSortBy.SortSelekt2
                    sOrderBy = "ORDER BY adrSelekts2.Selekt"
            End Select
            If sOrderBy <> "" Then
                ' DESC is appended only when a sort column was chosen, so nSortOrder has no effect
                ' with SortNone.
                If nSortOrder = Adressen.enuSortOrder.SortDesc Then sOrderBy &= " DESC"
            End If
        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Erstellen der ORDER BY-Klausel!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

        ' sVerteiler decides which query runs. Its LIKE condition is part of sWhere in both cases.
        If sVerteiler = "" Then
            If Not _addressService.SQL.QueryAdressen2Print(sWhere, sOrderBy, nAddressRange) Then
                ' When the query fails, the connection is released only if this call opened it,
                ' and False is returned.
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressen = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            End If
        Else
            If Not _addressService.SQL.QueryAdressen2PrintVerteiler(sWhere, sOrderBy, nAddressRange) Then
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressen = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            End If
        End If

        ' Zero rows counts as a successful search with an empty list.
        If _addressService.SQL.rsAdressen.RecordCount = 0 Then
            If Not bDbOpen Then
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return True
        Else
            ' The rows are loaded with index -1 instead of an existing slot, unlike Refresh, which
            ' passes the position it overwrites.
            If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, nAddressRange) Then
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressen = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            Else
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressen = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Searches adrTextRecherche word by word and keeps only the addresses that match every word.
    ''' Each word becomes its own SELECT, and the SELECTs are joined with UNION ALL. The AdrNrGes
    ''' values that appear once per word are collected into a WHERE clause, and those addresses are
    ''' loaded with AddressFull.
    ''' </summary>
    Public Function SearchTextRech(ByVal sSearchExpression As String, ByVal nAddressRange As Adressen.enuAddressRange) As Boolean Implements _Adressen.SearchTextRech
        Dim bDbOpen As Boolean = False
        Dim nIndex As Integer
        Dim asWords As String()
        Dim sSQL As String = ""
        NewAdresse()
        m_nCount = 0
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        Dim nWordCount As Integer
        Dim sWhere As String

        Try
            sSearchExpression = TextRechReplace(sSearchExpression)
            ' The trimmed expression is split on single spaces, so runs of spaces produce empty
            ' tokens.
            asWords = sSearchExpression.Trim().Split(" ".ToCharArray())
            ' nWordCount starts as the number of tokens and drops by one for each empty token. For
            ' example, "Berg  Köln" splits into three tokens, one of them empty, which gives a
            ' count of 2. The matching loop below compares against this count.
            nWordCount = asWords.GetUpperBound(0) + 1
            For nIndex = 0 To asWords.GetUpperBound(0)
                If asWords(nIndex).Trim() = "" Then
                    nWordCount = nWordCount - 1
                Else
                    ' The expression is trimmed before splitting, so the first token is non-empty
                    ' whenever there is any text. That means "UNION ALL " only ever falls between
                    ' two SELECTs.
                    If nIndex > 0 Then sSQL &= "UNION ALL "
                    ' DISTINCT makes each word contribute an address at most once, even when
                    ' several of its search words match the prefix. This keeps the per-address row
                    ' count equal to the number of words it matched.
                    sSQL &= "SELECT DISTINCT AdrNrGes FROM adrTextRecherche "
                    ' A word ending in ".de" also matches the same word without that suffix. For
                    ' example, "shop.de" searches "shop.de%" OR "shop%". The suffix test ignores
                    ' case, and three characters are cut from the trimmed word.
                    If asWords(nIndex).Trim().ToLower().EndsWith(".de") Then
                        sSQL = sSQL & "WHERE SuchWort LIKE '" & _addressService.SQL.SQLReplace(asWords(nIndex).Trim()) & "%' OR SuchWort LIKE '" & _addressService.SQL.SQLReplace(asWords(nIndex).Trim().Substring(0, asWords(nIndex).Trim().Length - 3)) & "%' "
                    ElseIf asWords(nIndex).Trim().ToLower().EndsWith(".com") Then
                        ' The ".com" case works the same way but cuts four characters, so
                        ' "shop.com" also matches "shop%".
                        sSQL = sSQL & "WHERE SuchWort LIKE '" & _addressService.SQL.SQLReplace(asWords(nIndex).Trim()) & "%' OR SuchWort LIKE '" & _addressService.SQL.SQLReplace(asWords(nIndex).Trim().Substring(0, asWords(nIndex).Trim().Length - 4)) & "%' "
                    Else
                        ' Other words are plain prefix matches on SuchWort.
                        sSQL = sSQL & "WHERE SuchWort LIKE '" & _addressService.SQL.SQLReplace(asWords(nIndex).Trim()) & "%' "
                    End If
                End If
            Next
            ' Sorting the union by its only column puts identical AdrNrGes values next to each
            ' other. The counting loop below relies on that grouping.
            sSQL &= "ORDER BY 1"
        Catch ex As Exception
            ' An error while building the SELECT is logged and returns False. No query has run at
            ' that point.
            modErrorLog.ErrorLog(ex, "Fehler beim Erstellen der SELECT-Anweisung zur Textrecherche!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

        If Not _addressService.SQL.QueryTextRech(sSQL) Then
            If Not bDbOpen Then
                _addressService.SQL.rsTextRech = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        Else
            If _addressService.SQL.rsTextRech.RecordCount = 0 Then
                If Not bDbOpen Then
                    _addressService.SQL.rsTextRech = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return True
            Else
                sWhere = ""
                ' One row for a one-word search needs no counting, so a direct equality condition
                ' is used.
                If _addressService.SQL.rsTextRech.RecordCount = 1 AndAlso nWordCount = 1 Then
                    sWhere = "WHERE adrAdressen.AdrNrGes = '" & CStr(_addressService.SQL.rsTextRech.Field("AdrNrGes")) & "' "
                Else
                    Dim nHits As Integer = 0
                    Dim sLastAdrNrGes As String = ""
                    ' nHits restarts at 1 on each new AdrNrGes and increases for repeats. When it
                    ' reaches nWordCount the number is added. For the words "a b" with rows X, X,
                    ' Y, X reaches 2 and is kept, while Y stops at 1. The result is "WHERE
                    ' adrAdressen.AdrNrGes IN ('X'". Since nHits reaches nWordCount only once per
                    ' group, no number is added twice.
                    Do While Not _addressService.SQL.rsTextRech.EOF()
                        If sLastAdrNrGes <> CStr(_addressService.SQL.rsTextRech.Field("AdrNrGes")) Then
                            sLastAdrNrGes = CStr(_addressService.SQL.rsTextRech.Field("AdrNrGes"))
                            nHits = 1
                        Else
                            nHits = nHits + 1
                        End If
                        If nHits = nWordCount Then
                            If sWhere = "" Then
                                sWhere = "WHERE adrAdressen.AdrNrGes IN ('" & CStr(_addressService.SQL.rsTextRech.Field("AdrNrGes")) & "'"
                            Else
                                sWhere = sWhere & ",'" & CStr(_addressService.SQL.rsTextRech.Field("AdrNrGes")) & "'"
                            End If
                        End If
                        _addressService.SQL.rsTextRech.MoveNext(1)
                    Loop
                    ' No address matched every word. This is still reported as a successful search
                    ' with an empty list.
                    If sWhere = "" Then
                        If Not bDbOpen Then
                            _addressService.SQL.rsTextRech = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    End If
                    ' The closing parenthesis is added only after at least one number opened the
                    ' IN list.
                    sWhere &= ") "
                End If
                ' The word recordset is released before the address query, because only the
                ' collected numbers are needed from here on.
                _addressService.SQL.rsTextRech = Nothing
                ' The matching addresses are always loaded with AddressFull, whatever
                ' nAddressRange is.
                If Not _addressService.SQL.QueryAdressenWhere(sWhere, Adressen.enuAddressRange.AddressFull) Then
                    If Not bDbOpen Then
                        _addressService.SQL.rsAdressen = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return False
                Else
                    If _addressService.SQL.rsAdressen.RecordCount = 0 Then
                        If Not bDbOpen Then
                            _addressService.SQL.rsAdressen = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return True
                    Else
                        If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, Adressen.enuAddressRange.AddressFull) Then
                            If Not bDbOpen Then
                                _addressService.SQL.rsAdressen = Nothing
                                _addressService.SQL.dbAdressen.CloseDatabase()
                                _addressService.SQL.dbAdressen = Nothing
                            End If
                            Return False
                        Else
                            If Not bDbOpen Then
                                _addressService.SQL.rsAdressen = Nothing
                                _addressService.SQL.dbAdressen.CloseDatabase()
                                _addressService.SQL.dbAdressen = Nothing
                            End If
                            Return True
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs a LIKE lookup through QueryKontakt1ID and returns the KontaktId values joined by commas
    ''' without quotes, for example "3,17,42". An empty string means a failed query, no rows, or a
    ''' logged exception, and the caller cannot tell these apart. Unlike the public methods, this
    ''' helper neither opens nor closes the database.
    ''' </summary>
    Private Function SearchKontakt1Ids(ByVal sKontakt1 As String) As String
        Dim sIds As String = ""
        Try
            If Not _addressService.SQL.QueryKontakt1ID(sKontakt1, clsSQL.enuOperator.opLike) Then
                Return ""
            End If
            If _addressService.SQL.rsKontakt1Id.RecordCount = 0 Then
                Return ""
            End If
            Do While Not _addressService.SQL.rsKontakt1Id.EOF()
                If sIds = "" Then
                    sIds = CStr(_addressService.SQL.rsKontakt1Id.Field("KontaktId"))
                Else
                    sIds = sIds & "," & CStr(_addressService.SQL.rsKontakt1Id.Field("KontaktId"))
                End If
                _addressService.SQL.rsKontakt1Id.MoveNext(1)
            Loop
            Return sIds
        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Suchen nach dem Kontakt1 '" & sKontakt1 & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same as SearchKontakt1Ids, but uses QueryKontakt2ID and the rsKontakt2Id recordset.
    ''' </summary>
    Private Function SearchKontakt2Ids(ByVal sKontakt2 As String) As String
        Dim sIds As String = ""
        Try
            If Not _addressService.SQL.QueryKontakt2ID(sKontakt2, clsSQL.enuOperator.opLike) Then
                Return ""
            End If
            If _addressService.SQL.rsKontakt2Id.RecordCount = 0 Then
                Return ""
            End If
            Do While Not _addressService.SQL.rsKontakt2Id.EOF()
                If sIds = "" Then
                    sIds = CStr(_addressService.SQL.rsKontakt2Id.Field("KontaktId"))
                Else
                    sIds = sIds & "," & CStr(_addressService.SQL.rsKontakt2Id.Field("KontaktId"))
                End If
                _addressService.SQL.rsKontakt2Id.MoveNext(1)
            Loop
            Return sIds
        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Suchen nach dem Kontakt2 '" & sKontakt2 & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same as SearchKontakt1Ids, but uses QueryKontakt3ID and the rsKontakt3Id recordset.
    ''' </summary>
    Private Function SearchKontakt3Ids(ByVal sKontakt3 As String) As String
        Dim sIds As String = ""
        Try
            If Not _addressService.SQL.QueryKontakt3ID(sKontakt3, clsSQL.enuOperator.opLike) Then
                Return ""
            End If
            If _addressService.SQL.rsKontakt3Id.RecordCount = 0 Then
                Return ""
            End If
            Do While Not _addressService.SQL.rsKontakt3Id.EOF()
                If sIds = "" Then
                    sIds = CStr(_addressService.SQL.rsKontakt3Id.Field("KontaktId"))
                Else
                    sIds = sIds & "," & CStr(_addressService.SQL.rsKontakt3Id.Field("KontaktId"))
                End If
                _addressService.SQL.rsKontakt3Id.MoveNext(1)
            Loop
            Return sIds
        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Suchen nach dem Kontakt3 '" & sKontakt3 & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Looks up contacts by name, contact and number with LIKE. It returns the AdrNrGes values,
    ''' each in single quotes and joined by commas, such as "'A1','B7'", so the string can go
    ''' straight into an SQL IN list. An empty string covers failure, no rows and logged exceptions
    ''' alike. The database is neither opened nor closed here.
    ''' </summary>
    Private Function SearchKontaktAdrNrGes(ByVal sName As String, ByVal sKontakt As String, ByVal sTelNrN As String) As String
        Dim sAdrNrGesList As String = ""
        Try
            If Not _addressService.SQL.QueryKontakte(sName, sKontakt, sTelNrN, clsSQL.enuOperator.opLike) Then
                Return ""
            End If
            If _addressService.SQL.rsKontaktAdrNrGes.RecordCount = 0 Then
                Return ""
            End If
            Do While Not _addressService.SQL.rsKontaktAdrNrGes.EOF()
                If sAdrNrGesList = "" Then
                    sAdrNrGesList = "'" & CStr(_addressService.SQL.rsKontaktAdrNrGes.Field("AdrNrGes")) & "'"
                Else
                    sAdrNrGesList = sAdrNrGesList & ",'" & CStr(_addressService.SQL.rsKontaktAdrNrGes.Field("AdrNrGes")) & "'"
                End If
                _addressService.SQL.rsKontaktAdrNrGes.MoveNext(1)
            Loop
            Return sAdrNrGesList
        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Suchen nach dem Kontakt '" & sName & " " & sKontakt & "(" & sTelNrN & ")'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsFenlaVioInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reloads the entry at nIndex from the database by its AddressNumberCombined and writes the
    ''' full record back into that slot. nIndex must be a valid position in m_Adressen. An index
    ''' outside the array throws, because the lookup is not inside a Try. No rows returns True and
    ''' leaves the entry unchanged.
    ''' </summary>
    Public Function Refresh(ByVal nIndex As Integer) As Boolean Implements _Adressen.Refresh
        Dim bDbOpen As Boolean = False
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then Return False
        Else
            bDbOpen = True
        End If
        If Not _addressService.SQL.QueryAdresse(m_Adressen(nIndex).AddressNumberCombined, Adressen.enuAddressRange.AddressFull) Then
            If Not bDbOpen Then
                _addressService.SQL.rsAdresse = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        Else
            If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                If Not bDbOpen Then
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return True
            Else
                If Not AdressDataFromRecordset(_addressService.SQL.rsAdresse, nIndex, Adressen.enuAddressRange.AddressFull) Then
                    If Not bDbOpen Then
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return False
                Else
                    If Not bDbOpen Then
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Reloads the payment data of the entry at nIndex using its AddressNumberCombined. Unlike
    ''' Refresh, finding no row returns False. The connection is released on every exit path only if
    ''' this call opened it.
    ''' </summary>
    Public Function RefreshZahlungsKondition(ByVal nIndex As Integer) As Boolean Implements _Adressen.RefreshZahlungsKondition
        Dim bDbOpen As Boolean = False
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then Return False
        Else
            bDbOpen = True
        End If
        If Not _addressService.SQL.QueryZahlungsKondition(m_Adressen(nIndex).AddressNumberCombined) Then
            If Not bDbOpen Then
                _addressService.SQL.rsZahlungsKondition = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        Else
            If _addressService.SQL.rsZahlungsKondition.RecordCount = 0 Then
                If Not bDbOpen Then
                    _addressService.SQL.rsZahlungsKondition = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            Else
                If Not ZahlungsKonditionDataFromRecordset(_addressService.SQL.rsZahlungsKondition, nIndex) Then
                    If Not bDbOpen Then
                        _addressService.SQL.rsZahlungsKondition = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return False
                Else
                    If Not bDbOpen Then
                        _addressService.SQL.rsZahlungsKondition = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills the salutation placeholders: $V with the first name, $N with the name and $A with the
    ''' first Anrede entry. With Vorname "Anna", Name "Berg" and Anrede(0) "Frau", "Liebe $A $V $N"
    ''' becomes "Liebe Frau Anna Berg". The replacements are case-sensitive and run in this order.
    ''' oAdresse.Anrede must have at least one element.
    ''' </summary>
    Public Function ReplaceBriefAnredeShortCut(ByVal sBriefAnrede As String, ByVal oAdresse As Adresse) As String Implements _Adressen.ReplaceBriefAnredeShortCut
        Dim sResult As String = sBriefAnrede
        sResult = sResult.Replace("$V", oAdresse.Vorname)
        sResult = sResult.Replace("$N", oAdresse.Name)
        sResult = sResult.Replace("$A", oAdresse.Anrede(0).Anrede)
        Return sResult
    End Function

    ''' <summary>
    ''' Returns the position in m_Adressen of the address that QueryAdresseMin reports. If that
    ''' address is not in the list yet, it is loaded and appended. Every failure, including an empty
    ''' table, returns -1.
    ''' </summary>
    Public Function MoveFirst() As Integer Implements _Adressen.MoveFirst
        Dim bDbOpen As Boolean = False
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then Return -1
        Else
            bDbOpen = True
        End If
        If Not _addressService.SQL.QueryAdresseMin() Then
            If Not bDbOpen Then
                _addressService.SQL.rsAdressMin = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return -1
        Else
            If _addressService.SQL.rsAdressMin.RecordCount = 0 Then
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressMin = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return -1
            Else
                ' The Adresskuerzel field of the min query is used as the AdrNrGes key, both for
                ' the list lookup and for QueryAdresse.
                Dim sAdrNrGes As String = CStr(_addressService.SQL.rsAdressMin.Field("Adresskuerzel"))
                ' An address that is already in the list is returned as it is, without being
                ' reloaded.
                Dim nIndex As Integer = IndexFromAdrNrGes(sAdrNrGes)
                If nIndex = -1 Then
                    If Not _addressService.SQL.QueryAdresse(sAdrNrGes, Adressen.enuAddressRange.AddressFull) Then
                        If Not bDbOpen Then
                            _addressService.SQL.rsAdressMin = Nothing
                            _addressService.SQL.rsAdresse = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return -1
                    End If
                    ' If the lookup finds nothing while AllgemeineAdressFelderVerwenden is set, it
                    ' is retried once with the flag cleared. The flag is set back to True after the
                    ' retry.
                    If _addressService.SQL.rsAdresse.RecordCount = 0 And _addressService.AllgemeineAdressFelderVerwenden Then
                        _addressService.AllgemeineAdressFelderVerwenden = False
                        If Not _addressService.SQL.QueryAdresse(sAdrNrGes, Adressen.enuAddressRange.AddressFull) Then
                            _addressService.AllgemeineAdressFelderVerwenden = True
                            If Not bDbOpen Then
                                _addressService.SQL.rsAdressMin = Nothing
                                _addressService.SQL.rsAdresse = Nothing
                                _addressService.SQL.dbAdressen.CloseDatabase()
                                _addressService.SQL.dbAdressen = Nothing
                            End If
                            Return -1
                        End If
                        _addressService.AllgemeineAdressFelderVerwenden = True
                    End If
                    ' If the lookup still has no row after the optional retry, nothing is
                    ' appended.
                    If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                        If Not bDbOpen Then
                            _addressService.SQL.rsAdressMin = Nothing
                            _addressService.SQL.rsAdresse = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return -1
                    End If
                    ' The array grows by one slot at position m_nCount. With three entries loaded
                    ' (0 to 2), the upper bound becomes 3, nIndex becomes 3 and m_nCount becomes
                    ' 4.
                    ReDim Preserve m_Adressen(m_nCount)
                    nIndex = m_nCount
                    m_nCount = m_nCount + 1
                    If Not AdressDataFromRecordset(_addressService.SQL.rsAdresse, nIndex, Adressen.enuAddressRange.AddressFull) Then
                        ' If loading fails, the count is set back so the unfilled slot is not
                        ' counted, although the array keeps its extra element.
                        m_nCount = m_nCount - 1
                        If Not bDbOpen Then
                            _addressService.SQL.rsAdressMin = Nothing
                            _addressService.SQL.rsAdresse = Nothing
                            _addressService.SQL.dbAdressen.CloseDatabase()
                            _addressService.SQL.dbAdressen = Nothing
                        End If
                        Return -1
                    End If
                End If
                ' On success, both recordsets and the connection are released only if this call
                ' opened the database.
                If Not bDbOpen Then
                    _addressService.SQL.rsAdressMin = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return nIndex
            End If
        End If
    End Function

End Class
