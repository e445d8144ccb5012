' Provides record navigation and in-memory sorting for the Adressen collection. MoveLast, MoveNext
' and MovePrevious each ask _addressService.SQL for one row, read its Adresskuerzel, and return
' that address's index in the local m_Adressen array. When the address is not cached yet, they
' load and append the full record first, and any failure or empty result yields -1. Each opens the
' shared dbAdressen connection only when it is not already open, and only in that case closes it
' together with the recordsets it used, so a caller that opened the database keeps it.
' AdressenSort picks one of twelve recursive quicksort routines by key and direction, and these
' reorder the entries in place through Me.Item.
Imports ALVEDOR.bnBasics

Partial Public Class Adressen

#Region "Declarations"
#End Region

#Region "Public-Functions"

#Region "Autocomplete - Navigate through records"
    ''' <summary>
    ''' Returns the m_Adressen index of the row delivered by QueryAdresseMax, or -1 when the
    ''' database cannot be opened, a query fails, or no row is found. A cached entry is reused
    ''' through IndexFromAdrNrGes; otherwise the full record is read and appended, so a successful
    ''' call may raise m_nCount by one.
    ''' </summary>
    Public Function MoveLast() As Integer

        ':Purpose:  moves (re-sets) the position of indicator to the last record
        ':Outputs:  MoveLast

        '---declarations---
        Dim bDBIsOpen As Boolean

        '--- query ADRESSE.MDB if necessary and open ADRESSEN table ---
        If _addressService.SQL.dbAdressen Is Nothing Then
            ' bDBIsOpen stays False when the connection is opened here, which makes every exit
            ' path below responsible for closing it. If opening fails, nothing has been created
            ' yet, so the function returns -1 without any cleanup.
            If _addressService.SQL.dbOpenAdress() = False Then
                '--- failed to open db ---
                MoveLast = -1
                Exit Function
            End If
        Else
            ' The connection belongs to an earlier caller; bDBIsOpen = True keeps every cleanup
            ' block in this function from closing it underneath that caller.
            bDBIsOpen = True
        End If

        '--- get the right adresses (only database of acutal mandant) ---
        If _addressService.SQL.QueryAdresseMax() = False Then
            ' Only rsAdressMax can exist at this point, so it is the only recordset released
            ' before the database is closed.
            MoveLast = -1
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressMax = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- check if there are some data on this query ---
        If _addressService.SQL.rsAdressMax.RecordCount = 0 Then
            ' An empty result returns -1, just as a failed query does, so callers cannot tell the
            ' two cases apart.
            MoveLast = -1
            '--- close database only if opened in this function ---
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressMax = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- proceed with result ---
        Dim sAdNrGes As String = CStr(_addressService.SQL.rsAdressMax.Field("Adresskuerzel"))
        ' IndexFromAdrNrGes gives -1 when the address is not yet in m_Adressen. Only then is the
        ' database read again, so an address already cached is returned as it stands, without
        ' being refreshed from the table.
        Dim nIndex As Integer = IndexFromAdrNrGes(sAdNrGes)
        If nIndex = -1 Then
            ' Reads the complete record for the key into rsAdresse; from here on every cleanup
            ' block also releases rsAdresse.
            If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                MoveLast = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressMax = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            End If
            '--- if nothing found and general adress fields are turned on then turn it off and try reading again ---
            If _addressService.SQL.rsAdresse.RecordCount = 0 And _addressService.AllgemeineAdressFelderVerwenden Then
                _addressService.AllgemeineAdressFelderVerwenden = False
                If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                    MoveLast = -1
                    _addressService.AllgemeineAdressFelderVerwenden = True
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressMax = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Exit Function
                End If
                '--- restore old setting ---
                _addressService.AllgemeineAdressFelderVerwenden = True
            End If

            ' This check covers both the first query and the retry; zero rows after either of them
            ' still yields -1.
            If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                MoveLast = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressMax = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            Else
                ' ReDim Preserve sizes the array to m_nCount + 1 elements and keeps the existing
                ' entries, so the new slot is at index m_nCount. Example: with 5 cached addresses
                ' the array becomes 0..5 and the record goes to index 5.
                ReDim Preserve m_Adressen(m_nCount)
                nIndex = m_nCount
                ' The count is raised before the record is loaded and lowered again when
                ' AdressDataFromRecordset returns False.
                m_nCount += 1
                ' When loading fails, only the count is lowered again and the array keeps its
                ' size. The next append redims to that same size and reuses the slot.
                If AdressDataFromRecordset(_addressService.SQL.rsAdresse, nIndex, enuAddressRange.AddressFull) = False Then
                    m_nCount -= 1
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressMax = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If
            End If
        End If

        '--- return value in index ---
        MoveLast = nIndex

        ' Reached only on success; the same ownership rule as on the error paths decides whether
        ' the connection and both recordsets are released.
        If bDBIsOpen = False Then
            _addressService.SQL.rsAdressMax = Nothing
            _addressService.SQL.rsAdresse = Nothing
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

    End Function
    ''' <summary>
    ''' Follows the same flow as MoveLast, but the row comes from QueryAdresseNext with sAdrNrA and
    ''' nAdrNrN passed unchanged, and rsAdressNext is the recordset released on cleanup. The result
    ''' is an index into m_Adressen, not a position in the database.
    ''' </summary>
    Public Function MoveNext(ByVal sAdrNrA As String, ByVal nAdrNrN As Integer) As Integer

        ':Purpose:  moves (re-sets) the position of indicator to the next record (according to current order, alphabetically)
        ':Outputs:  Interger value - index of found record; -1 if not found (error).

        Dim bDBIsOpen As Boolean

        '--- query ADRESSE.MDB if necessary and open ADRESSEN table ---
        If _addressService.SQL.dbAdressen Is Nothing Then
            ' As in MoveLast, a failed open returns -1 before anything needs releasing, and
            ' bDBIsOpen stays False so later exits close the connection.
            If _addressService.SQL.dbOpenAdress() = False Then
                '--- failed to open db ---
                MoveNext = -1
                Exit Function
            End If
        Else
            bDBIsOpen = True
        End If

        ' Only the current row of rsAdressNext is read below through its Adresskuerzel field; if
        ' the query returns several rows, the others are not looked at.
        If _addressService.SQL.QueryAdresseNext(sAdrNrA, nAdrNrN) = False Then
            MoveNext = -1
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressNext = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- check if there are some data on this query ---
        If _addressService.SQL.rsAdressNext.RecordCount = 0 Then
            ' No row returned gives -1, the same value as a failed query or a failed open.
            MoveNext = -1
            '--- close database only if opened in this function ---
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressNext = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- proceed with result ---
        Dim sAdNrGes As String = CStr(_addressService.SQL.rsAdressNext.Field("Adresskuerzel"))
        ' As in MoveLast, a cached address returns its existing index and skips every further
        ' database read.
        Dim nIndex As Integer = IndexFromAdrNrGes(sAdNrGes)
        If nIndex = -1 Then
            If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                MoveNext = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressNext = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            End If
            '--- if nothing found and general adress fields are turned on then turn it off and try reading again ---
            If _addressService.SQL.rsAdresse.RecordCount = 0 And _addressService.AllgemeineAdressFelderVerwenden Then
                ' Turned off only for the retry query; both exits that follow set it back to True,
                ' the value it had on entry to this branch.
                _addressService.AllgemeineAdressFelderVerwenden = False
                If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                    MoveNext = -1
                    _addressService.AllgemeineAdressFelderVerwenden = True
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressNext = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Exit Function
                End If
                '--- restore old setting ---
                _addressService.AllgemeineAdressFelderVerwenden = True
            End If
            ' Zero rows after the first query or after the retry ends the call with -1.
            If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                MoveNext = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressNext = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            Else
                ' Appends at index m_nCount exactly as MoveLast does, so a newly loaded address
                ' always gets the highest index in use.
                ReDim Preserve m_Adressen(m_nCount)
                nIndex = m_nCount
                m_nCount += 1
                If AdressDataFromRecordset(_addressService.SQL.rsAdresse, nIndex, enuAddressRange.AddressFull) = False Then
                    ' The array slot added by ReDim stays in place after a failed load and is
                    ' reused by the next append.
                    m_nCount -= 1
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressNext = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If
            End If
        End If

        '--- return value in index ---
        MoveNext = nIndex

        ' On success the connection and both recordsets are released only when this call opened
        ' the database.
        If bDBIsOpen = False Then
            _addressService.SQL.rsAdressNext = Nothing
            _addressService.SQL.rsAdresse = Nothing
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

    End Function
    ''' <summary>
    ''' Mirrors MoveNext, but asks QueryAdressePrev with the given sAdrNrA and nAdrNrN and uses
    ''' rsAdressPrev as the recordset to read and release. Returns an m_Adressen index, or -1 on
    ''' failure or when no row comes back.
    ''' </summary>
    Public Function MovePrevious(ByVal sAdrNrA As String, ByVal nAdrNrN As Integer) As Integer

        ':Purpose:  moves (re-sets) the position of indicator to the previous record
        ':Outputs:  Interger value - index of found record; -1 if not found (error).

        Dim bDBIsOpen As Boolean

        '--- query ADRESSE.MDB if necessary and open ADRESSEN table ---
        If _addressService.SQL.dbAdressen Is Nothing Then
            ' A failed open returns -1 at once; bDBIsOpen stays False whenever the connection is
            ' opened here.
            If _addressService.SQL.dbOpenAdress() = False Then
                '--- failed to open db ---
                MovePrevious = -1
                Exit Function
            End If
        Else
            bDBIsOpen = True
        End If

        ' Only rsAdressPrev exists if this query fails, so only it is released with the
        ' connection.
        If _addressService.SQL.QueryAdressePrev(sAdrNrA, nAdrNrN) = False Then
            MovePrevious = -1
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressPrev = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- check if there are some data on this query ---
        If _addressService.SQL.rsAdressPrev.RecordCount = 0 Then
            ' No row gives -1, the same value used for errors.
            MovePrevious = -1
            '--- close database only if opened in this function ---
            If bDBIsOpen = False Then
                _addressService.SQL.rsAdressPrev = Nothing
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        '--- proceed with result ---
        Dim sAdNrGes As String = CStr(_addressService.SQL.rsAdressPrev.Field("Adresskuerzel"))
        Dim nIndex As Integer = IndexFromAdrNrGes(sAdNrGes)
        ' Only an address missing from m_Adressen leads to the full record being queried and
        ' appended.
        If nIndex = -1 Then
            If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                MovePrevious = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressPrev = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            End If
            '--- if nothing found and general adress fields are turned on then turn it off and try reading again ---
            If _addressService.SQL.rsAdresse.RecordCount = 0 And _addressService.AllgemeineAdressFelderVerwenden Then
                ' The retry runs with the flag off and restores it to True on every path out of
                ' this branch.
                _addressService.AllgemeineAdressFelderVerwenden = False
                If _addressService.SQL.QueryAdresse(sAdNrGes, enuAddressRange.AddressFull) = False Then
                    MovePrevious = -1
                    _addressService.AllgemeineAdressFelderVerwenden = True
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressPrev = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Exit Function
                End If
                '--- restore old setting ---
                _addressService.AllgemeineAdressFelderVerwenden = True
            End If
            ' Zero rows after the first query or after the retry returns -1.
            If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                MovePrevious = -1
                If bDBIsOpen = False Then
                    _addressService.SQL.rsAdressPrev = Nothing
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Exit Function
            Else
                ' Appends at index m_nCount and counts the entry before loading, as in the other
                ' two navigation functions.
                ReDim Preserve m_Adressen(m_nCount)
                nIndex = m_nCount
                m_nCount += 1
                If AdressDataFromRecordset(_addressService.SQL.rsAdresse, nIndex, enuAddressRange.AddressFull) = False Then
                    ' After a failed load the count drops back, but the array keeps the slot for
                    ' the next append.
                    m_nCount -= 1
                    If bDBIsOpen = False Then
                        _addressService.SQL.rsAdressPrev = Nothing
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If
            End If
        End If

        '--- return value in index ---
        MovePrevious = nIndex

        ' Cleanup on success follows the same rule as on the error paths: only a connection opened
        ' in this call is closed.
        If bDBIsOpen = False Then
            _addressService.SQL.rsAdressPrev = Nothing
            _addressService.SQL.rsAdresse = Nothing
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If


    End Function
#End Region

#Region "Sorting"
    ''' <summary>
    ''' Sorts the whole collection, indices 0 to Count - 1, by the chosen key. SortNone and any
    ''' value not listed leave the order unchanged, and any enuSortOrder other than SortAsc sorts
    ''' descending.
    ''' </summary>
    Public Sub AdressenSort(ByVal nSortBy As enuSortBy, ByVal nSortOrder As enuSortOrder)
        Select Case nSortBy
            ' No sort requested: the entries keep their current order.
            Case enuSortBy.SortNone
            Case enuSortBy.SortAdresse
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortAdresseAsc(0, Me.Count - 1)
                Else
                    QuickSortAdresseDesc(0, Me.Count - 1)
                End If
            Case enuSortBy.SortPLZ
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortPLZAsc(0, Me.Count - 1)
                Else
                    QuickSortPLZDesc(0, Me.Count - 1)
                End If
            Case enuSortBy.SortOrt
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortOrtAsc(0, Me.Count - 1)
                Else
                    QuickSortOrtDesc(0, Me.Count - 1)
                End If
            Case enuSortBy.SortSelekt1
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortSelekt1Asc(0, Me.Count - 1)
                Else
                    QuickSortSelekt1Desc(0, Me.Count - 1)
                End If
            Case enuSortBy.SortSelekt2
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortSelekt2Asc(0, Me.Count - 1)
                Else
                    QuickSortSelekt2Desc(0, Me.Count - 1)
                End If

            ' DebitKreditNr is compared as an Integer, so the order follows numeric value rather
            ' than text.
            Case enuSortBy.SortDebitKreditNr
                If nSortOrder = enuSortOrder.SortAsc Then
                    QuickSortDebitKreditNrAsc(0, Me.Count - 1)
                Else
                    QuickSortDebitKreditNrDesc(0, Me.Count - 1)
                End If

        End Select


    End Sub
    ''' <summary>
    ''' Recursive quicksort with Hoare-style partitioning. The key is AddressNumberAlpha followed by
    ''' AddressNumberNumeric zero-padded to six digits, and the padding makes text comparison follow
    ''' numeric order within a prefix. Example: "K000042" sorts before "K000100", whereas "K42"
    ''' would sort after "K100".
    ''' </summary>
    Private Sub QuickSortAdresseAsc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        ' The pivot key comes from the middle index. CInt rounds the halved sum to even, so L=0,
        ' R=3 gives 1.5 → 2 and L=0, R=5 gives 2.5 → 2. The key is stored as a string before
        ' swapping starts, so it stays fixed even when the pivot entry moves.
        Dim m_sCompSortString As String = _
                Me.Item(CInt((L + R) / 2)).AddressNumberAlpha & Format(Me.Item(CInt((L + R) / 2)).AddressNumberNumeric, "000000")

        Do
            ' No bounds check is needed: the pivot's own entry stops this scan and the one below
            ' on the first pass, and swapped entries stop them on later passes.
            While (Me.Item(L).AddressNumberAlpha & Format(Me.Item(L).AddressNumberNumeric, "000000")) < m_sCompSortString
                L = L + 1
            End While

            While (Me.Item(R).AddressNumberAlpha & Format(Me.Item(R).AddressNumberNumeric, "000000")) > m_sCompSortString
                R = R - 1
            End While

            ' Entries equal to the pivot are swapped as well, which spreads duplicates over both
            ' halves. L and R then step past each other, so the loop ends.
            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        ' After partitioning, LB..R holds keys not above the pivot and L..UB holds keys not below
        ' it. Each half is sorted only when it has at least two entries.
        If LB < R Then
            QuickSortAdresseAsc(LB, R)
        End If

        If L < UB Then
            QuickSortAdresseAsc(L, UB)
        End If


    End Sub
    ''' <summary>
    ''' The same algorithm as QuickSortAdresseAsc with both comparisons reversed, so the largest
    ''' combined key ends at the lowest index.
    ''' </summary>
    Private Sub QuickSortAdresseDesc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = _
                Me.Item(CInt((L + R) / 2)).AddressNumberAlpha & Format(Me.Item(CInt((L + R) / 2)).AddressNumberNumeric, "000000")

        Do
            ' Scans from the left past keys greater than the pivot; because the comparisons are
            ' reversed, larger keys collect in the lower half.
            While (Me.Item(L).AddressNumberAlpha & Format(Me.Item(L).AddressNumberNumeric, "000000")) > m_sCompSortString
                L = L + 1
            End While

            While (Me.Item(R).AddressNumberAlpha & Format(Me.Item(R).AddressNumberNumeric, "000000")) < m_sCompSortString
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        ' Recurses into the left part LB..R and then into the right part L..UB, each only when it
        ' holds two or more entries.
        If LB < R Then
            QuickSortAdresseDesc(LB, R)
        End If

        If L < UB Then
            QuickSortAdresseDesc(L, UB)
        End If
    End Sub

    ''' <summary>
    ''' Sorts ascending by the Selekt text of Selekt1(0) only; later entries in Selekt1 do not
    ''' affect the order. Index 0 is read for every item in the range, so each Adresse needs at
    ''' least one Selekt1 entry.
    ''' </summary>
    Private Sub QuickSortSelekt1Asc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        ' The pivot is the middle entry's Selekt1(0).Selekt, picked with the same rounding as in
        ' QuickSortAdresseAsc.
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Selekt1(0).Selekt

        Do
            While (Me.Item(L).Selekt1(0).Selekt < m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Selekt1(0).Selekt > m_sCompSortString)
                R = R - 1
            End While

            ' Entries equal to the pivot are swapped too, which keeps the two halves balanced when
            ' many Selekt values are the same.
            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortSelekt1Asc(LB, R)
        End If

        If L < UB Then
            QuickSortSelekt1Asc(L, UB)
        End If


    End Sub
    ''' <summary>
    ''' Descending counterpart of QuickSortSelekt1Asc: the comparisons are reversed, and Selekt1(0)
    ''' is still the only key.
    ''' </summary>
    Private Sub QuickSortSelekt1Desc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Selekt1(0).Selekt

        Do
            While (Me.Item(L).Selekt1(0).Selekt > m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Selekt1(0).Selekt < m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        ' The left part LB..R is sorted first and the right part L..UB afterwards, each by
        ' recursion.
        If LB < R Then
            QuickSortSelekt1Desc(LB, R)
        End If

        If L < UB Then
            QuickSortSelekt1Desc(L, UB)
        End If


    End Sub

    ''' <summary>
    ''' Sorts ascending by the Selekt text of Selekt2(0), in the same way that QuickSortSelekt1Asc
    ''' uses Selekt1(0); every Adresse in range needs a Selekt2 entry at index 0.
    ''' </summary>
    Private Sub QuickSortSelekt2Asc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Selekt2(0).Selekt

        Do
            While (Me.Item(L).Selekt2(0).Selekt < m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Selekt2(0).Selekt > m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortSelekt2Asc(LB, R)
        End If

        If L < UB Then
            QuickSortSelekt2Asc(L, UB)
        End If


    End Sub
    ''' <summary>
    ''' Descending counterpart of QuickSortSelekt2Asc, with both scan comparisons reversed.
    ''' </summary>
    Private Sub QuickSortSelekt2Desc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Selekt2(0).Selekt

        Do
            While (Me.Item(L).Selekt2(0).Selekt > m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Selekt2(0).Selekt < m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortSelekt2Desc(LB, R)
        End If

        If L < UB Then
            QuickSortSelekt2Desc(L, UB)
        End If

    End Sub

    ''' <summary>
    ''' Sorts ascending by the PLZ of the first Ort entry; the pivot key is held in a String, and
    ''' index 0 of Ort must exist for every entry in the range.
    ''' </summary>
    Private Sub QuickSortPLZAsc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Ort(0).PLZ

        Do
            While (Me.Item(L).Ort(0).PLZ < m_sCompSortString)
                L = L + 1
            End While

            ' Scans from the right past keys above the pivot; it stops at the pivot entry itself,
            ' so R cannot drop below LB.
            While (Me.Item(R).Ort(0).PLZ > m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortPLZAsc(LB, R)
        End If

        If L < UB Then
            QuickSortPLZAsc(L, UB)
        End If

    End Sub
    ''' <summary>
    ''' Descending counterpart of QuickSortPLZAsc: the largest PLZ of Ort(0) ends at index LB.
    ''' </summary>
    Private Sub QuickSortPLZDesc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Ort(0).PLZ

        Do
            While (Me.Item(L).Ort(0).PLZ > m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Ort(0).PLZ < m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortPLZDesc(LB, R)
        End If

        If L < UB Then
            QuickSortPLZDesc(L, UB)
        End If

    End Sub

    ''' <summary>
    ''' Sorts ascending by the Ort text of the first Ort entry; further Ort entries of an address
    ''' are ignored.
    ''' </summary>
    Private Sub QuickSortOrtAsc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Ort(0).Ort

        Do
            While (Me.Item(L).Ort(0).Ort < m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Ort(0).Ort > m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        ' Each recursive call sorts one part of the partition produced above; together the two
        ' parts cover LB..UB, apart from entries already equal to the pivot in between.
        If LB < R Then
            QuickSortOrtAsc(LB, R)
        End If

        If L < UB Then
            QuickSortOrtAsc(L, UB)
        End If

    End Sub
    ''' <summary>
    ''' Descending counterpart of QuickSortOrtAsc, with both comparisons reversed.
    ''' </summary>
    Private Sub QuickSortOrtDesc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_sCompSortString As String = Me.Item(CInt((L + R) / 2)).Ort(0).Ort

        Do
            While (Me.Item(L).Ort(0).Ort > m_sCompSortString)
                L = L + 1
            End While

            While (Me.Item(R).Ort(0).Ort < m_sCompSortString)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortOrtDesc(LB, R)
        End If

        If L < UB Then
            QuickSortOrtDesc(L, UB)
        End If

    End Sub
    ''' <summary>
    ''' Sorts ascending by DebitKreditNr, using an Integer pivot so the comparison is numeric: for
    ''' example 9 sorts before 10, which a text comparison would reverse.
    ''' </summary>
    Private Sub QuickSortDebitKreditNrAsc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_lCompSort As Integer = Me.Item(CInt((L + R) / 2)).DebitKreditNr

        Do
            While (Me.Item(L).DebitKreditNr < m_lCompSort)
                L = L + 1
            End While

            While (Me.Item(R).DebitKreditNr > m_lCompSort)
                R = R - 1
            End While

            ' After the swap L and R both move inward, so the partition loop always makes progress
            ' even when both entries equal the pivot.
            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortDebitKreditNrAsc(LB, R)
        End If

        If L < UB Then
            QuickSortDebitKreditNrAsc(L, UB)
        End If

    End Sub
    ''' <summary>
    ''' Descending counterpart of QuickSortDebitKreditNrAsc: the highest DebitKreditNr ends at index
    ''' LB.
    ''' </summary>
    Private Sub QuickSortDebitKreditNrDesc(ByVal LB As Integer, ByVal UB As Integer)
        Dim L As Integer = LB
        Dim R As Integer = UB
        Dim m_lCompSort As Integer = Me.Item(CInt((L + R) / 2)).DebitKreditNr

        Do
            While (Me.Item(L).DebitKreditNr > m_lCompSort)
                L = L + 1
            End While

            While (Me.Item(R).DebitKreditNr < m_lCompSort)
                R = R - 1
            End While

            If L <= R Then
                Dim Tmp As Adresse = Me.Item(L)
                Me.Item(L) = Me.Item(R)
                Me.Item(R) = Tmp
                L = L + 1
                R = R - 1
            End If

        Loop Until L > R

        If LB < R Then
            QuickSortDebitKreditNrDesc(LB, R)
        End If

        ' The right part L..UB is sorted last; like the left part, it is sorted only when it holds
        ' at least two entries.
        If L < UB Then
            QuickSortDebitKreditNrDesc(L, UB)
        End If

    End Sub

#End Region

#End Region

End Class
