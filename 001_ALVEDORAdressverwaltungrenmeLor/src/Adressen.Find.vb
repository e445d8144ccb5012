' Implements the lookup and maintenance half of the address list: each method changes or reads the
' database through _addressService.SQL and then mirrors the result in the in-memory array
' m_Adressen, with m_nCount holding the number of valid entries. Every database method uses the
' same connection rule: if dbAdressen is Nothing it opens the connection itself and closes it
' again before returning; if a caller already holds it open, the method leaves it open. The
' finders first empty the list and then fill it from rsAdressen through AdressDataFromRecordset.
' Callers can hold the connection open across several calls and close it once afterwards.
Option Strict Off
Option Explicit On

Partial Public Class Adressen

    ''' <summary>
    ''' Writes the general discount and the excluded cost types for the entry at nIndex to the
    ''' database first. The in-memory entry is updated only after the write succeeds, so a failed
    ''' update leaves the list matching the stored data.
    ''' </summary>
    Public Function UpdateGenerellerNachlass(ByVal nIndex As Integer, ByVal dNachlass As Double, ByVal sAusgenommeneKostenarten As String, ByVal sUserAenderung As String, ByVal sDatumAenderung As String, ByVal sUserLetzterZugriff As String, ByVal sDatumLetzterZugriff As String) As Boolean

        ' True means the caller had already opened dbAdressen, so this method must not close it.
        ' False means the method opened the connection itself and is responsible for closing it on
        ' every exit path.
        Dim bOpenRecordset As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        ' The row is located by the entry's combined address number, not by its position in the
        ' array.
        If Not _addressService.SQL.UpdateAdressGenerellerNachlass(m_Adressen(nIndex).AddressNumberCombined, dNachlass, sAusgenommeneKostenarten, sUserAenderung, sDatumAenderung, sUserLetzterZugriff, sDatumLetzterZugriff) Then

            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        Else

            ' Reached only after a successful database write, so memory and database stay in step.
            m_Adressen(nIndex).GenerellerNachlass = dNachlass
            m_Adressen(nIndex).AusgenommeneKostenarten = sAusgenommeneKostenarten

            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Stores the IDs of up to three main contacts for the entry at nIndex, then keeps the three
    ''' Kontakte objects on the in-memory entry.
    ''' </summary>
    Public Function UpdateHauptKontakte(ByVal nIndex As Integer, ByVal oKontakt1 As Kontakte, ByVal oKontakt2 As Kontakte, ByVal oKontakt3 As Kontakte) As Boolean

        Dim bOpenRecordset As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        ' Only the KontaktID of element 0 of each Kontakte argument is written to the database.
        ' Each argument therefore needs at least one element, or this line fails before any update
        ' is made.
        If Not _addressService.SQL.UpdateAdressHauptKontakte(m_Adressen(nIndex).AddressNumberCombined, oKontakt1(0).KontaktID, oKontakt2(0).KontaktID, oKontakt3(0).KontaktID) Then

            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        Else

            ' The whole Kontakte objects are kept in memory, while the database holds only their
            ' first IDs.
            m_Adressen(nIndex).Kontakt1 = oKontakt1
            m_Adressen(nIndex).Kontakt2 = oKontakt2
            m_Adressen(nIndex).Kontakt3 = oKontakt3

            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Removes the entry at nIndex both from the database and from the in-memory list.
    ''' </summary>
    Public Function Delete(ByVal nIndex As Integer) As Boolean
        Return Delete(nIndex, False)
    End Function

    ''' <summary>
    ''' With bArrayOnly True the database is not touched and the connection is not opened. Only the
    ''' in-memory list shrinks, which fits entries that were never stored or were already deleted.
    ''' </summary>
    Public Function Delete(ByVal nIndex As Integer, ByVal bArrayOnly As Boolean) As Boolean

        Dim bOpenRecordset As Boolean
        Dim n As Integer

        ' The database delete must succeed before the array is changed. A failed delete returns
        ' False and leaves the list as it was.
        If bArrayOnly = False Then


            ' ### DB-Statement ############################################################################
            ' Vorhandene Adresse löschen
            ' ##############################################################################################

            If _addressService.SQL.dbAdressen Is Nothing Then
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bOpenRecordset = True
            End If

            ' The row is deleted by its combined address number, taken from the entry before it is
            ' removed from the array.
            If Not _addressService.SQL.DeleteAdresse(m_Adressen(nIndex).AddressNumberCombined) Then

                If Not bOpenRecordset Then
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If

                Return False

            End If

        End If

        ' Closes the gap by moving every later entry one slot down. Example: with m_nCount = 4 and
        ' nIndex = 1, entries 2 and 3 move to slots 1 and 2, the count becomes 3, and the array is
        ' trimmed to upper bound 2.
        For n = nIndex To m_nCount - 2
            m_Adressen(n) = m_Adressen(n + 1)
        Next n
        m_nCount -= 1
        ' When the last entry is removed, m_nCount becomes 0 and the array is redimensioned to
        ' upper bound -1, which gives an empty array.
        ReDim Preserve m_Adressen(m_nCount - 1)

        ' The connection is closed only when this call opened it. In array-only mode it was never
        ' opened here.
        If bArrayOnly = False Then
            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Deletes by combined address number in the database only. The in-memory list is not searched
    ''' or changed, so a matching loaded entry stays in m_Adressen until it is removed with the
    ''' index-based overload.
    ''' </summary>
    Public Function Delete(ByVal sAdrNrGes As String) As Boolean

        Dim bOpenRecordset As Boolean

        ' ### DB-Statement ########################################################################################################
        ' Vorhandene Adresse löschen
        ' #########################################################################################################################

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        If Not _addressService.SQL.DeleteAdresse(sAdrNrGes) Then

            If Not bOpenRecordset Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        ' ### Standard #############################################################################################################

        If Not bOpenRecordset Then
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Empties the list by setting the count to 0. The finders start with the same two steps.
    ''' </summary>
    Public Sub Clear()
        NewAdresse()
        m_nCount = 0
    End Sub

    Public Function Find(ByVal sAdrNrGes As String, ByVal nAddressRange As enuAddressRange) As Boolean
        ' An empty number clears the list and returns False without touching the database.
        If sAdrNrGes = "" Then
            NewAdresse()
            m_nCount = 0
            Return False
        Else
            ' A single number is wrapped in a one-element array, which takes the equality branch
            ' of the array overload.
            Return Find(New String() {sAdrNrGes}, nAddressRange)
        End If
    End Function

    ''' <summary>
    ''' Loads every address whose combined number appears in sAdrNrGes, replacing the current list
    ''' contents. It returns True when the query ran, even if nothing matched, and False when the
    ''' query or the loading step fails.
    ''' </summary>
    Public Function Find(ByVal sAdrNrGes() As String, ByVal nAddressRange As enuAddressRange) As Boolean

        Dim i As Integer
        Dim bOpenRecordset As Boolean
        Dim sSearchExpression As String

        ' Init #############################################################################################################################################
        NewAdresse()
        m_nCount = 0

        ' DB-Statement #####################################################################################################################################

        If sAdrNrGes.GetUpperBound(0) = 0 Then
            ' Upper bound 0 means exactly one number, which gives an equality test. Every value
            ' goes through SQLReplace before it is placed inside the quoted SQL literal.
            sSearchExpression = ("WHERE adrAdressen.AdrNrGes = '" & _addressService.SQL.SQLReplace(sAdrNrGes(0)) & "' ")
        Else
            ' Several numbers give an IN list. Example: {"A1", "B2", "C3"} becomes WHERE
            ' AdrAdressen.AdrNrGes IN ('A1','B2','C3'). Elements after the first are also trimmed.
            sSearchExpression = ("WHERE AdrAdressen.AdrNrGes IN ('" & _addressService.SQL.SQLReplace(sAdrNrGes(0)) & "'")
            For i = 1 To sAdrNrGes.GetUpperBound(0)
                sSearchExpression = (sSearchExpression & ",'" & _addressService.SQL.SQLReplace(sAdrNrGes(i).Trim) & "'")
            Next i
            sSearchExpression = (sSearchExpression & ")")
        End If

        ' The WHERE clause is built before the connection is opened, so the text is the same
        ' whether or not the caller supplied the connection.
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        ' After a successful query the result is left in rsAdressen. The cleanup paths below
        ' dispose both the recordset and the connection.
        If Not _addressService.SQL.QueryAdressenWhere(sSearchExpression, nAddressRange) Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        ' Abbruchkriterien ###############################################################################################################################

        If _addressService.SQL.rsAdressen.RecordCount = 0 Then

            ' No match is not an error: the list stays empty with m_nCount = 0, and True tells the
            ' caller the query itself succeeded.
            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

        ' ### Standard #######################################################################################################################

        If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, nAddressRange) Then

            ' AdressDataFromRecordset fills m_Adressen from the open recordset, so the recordset
            ' must still be open here and is disposed only afterwards.
            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        If Not bOpenRecordset Then
            _addressService.SQL.rsAdressen.Dispose()
            _addressService.SQL.dbAdressen.Dispose()
            _addressService.SQL.rsAdressen = Nothing
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads all addresses whose number lies between sAdrNrAStart and sAdrNrAEnd, replacing the
    ''' current list. A "*" in the end bound turns that bound into a pattern that is resolved first.
    ''' </summary>
    Public Function Find(ByVal sAdrNrAStart As String, ByVal sAdrNrAEnd As String, ByVal nAddressRange As enuAddressRange) As Boolean

        Dim bOpenRecordset As Boolean

        ' Init ############################################################################################################################

        NewAdresse()
        m_nCount = 0

        ' DB-Statement #####################################################################################################################

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        ' Each "*" becomes the SQL wildcard "%". QueryAdrNrAMax then looks up the AdrNrAMax value
        ' for that pattern, and a non-empty result replaces the end bound. If no value is found,
        ' the end bound stays as the "%" pattern.
        If sAdrNrAEnd.IndexOf("*") > -1 Then
            sAdrNrAEnd = sAdrNrAEnd.Replace("*", "%")
            If _addressService.SQL.QueryAdrNrAMax(sAdrNrAEnd) Then
                If _addressService.SQL.AddressANumberRecordset.RecordCount > 0 Then
                    If CStr(_addressService.SQL.AddressANumberRecordset.Field("AdrNrAMax")) <> "" Then
                        sAdrNrAEnd = CStr(_addressService.SQL.AddressANumberRecordset.Field("AdrNrAMax"))
                    End If
                End If
            End If

            ' The helper recordset is disposed whether or not the maximum lookup succeeded, and
            ' before the main query runs.
            _addressService.SQL.AddressANumberRecordset.Dispose()
            _addressService.SQL.AddressANumberRecordset = Nothing
        End If

        ' The start bound is passed unchanged. Only the end bound can have been rewritten above.
        If Not _addressService.SQL.QueryAdressen(sAdrNrAStart, sAdrNrAEnd, nAddressRange) Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        ' Abbruchkriterien #######################################################################################################################

        If _addressService.SQL.rsAdressen.RecordCount = 0 Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            ' An empty range is not an error: the list stays empty and True is returned.
            Return True

        End If

        ' ### Standard ##############################################################################################################

        If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, nAddressRange) Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        If Not bOpenRecordset Then
            _addressService.SQL.rsAdressen.Dispose()
            _addressService.SQL.dbAdressen.Dispose()
            _addressService.SQL.rsAdressen = Nothing
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads addresses that match one or more comma-separated number fragments, replacing the
    ''' current list. Without a comma the escaped text is passed to QueryAdressen as one fragment.
    ''' </summary>
    Public Function FindLike(ByVal sAdrNrA As String, ByVal nAddressRange As enuAddressRange) As Boolean

        Dim sSearchExpression As String
        Dim bOpenRecordset As Boolean

        ' Init ############################################################################################################################
        NewAdresse()
        m_nCount = 0

        ' DB-Statement #####################################################################################################################
        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bOpenRecordset = True
        End If

        ' The text is escaped with SQLReplace before the commas are replaced, so the quotes
        ' inserted by the replacement are not escaped and become part of the SQL.
        If InStr(sAdrNrA, ",") > 0 Then
            sSearchExpression = _addressService.SQL.SQLReplace(sAdrNrA)
            ' Each comma is turned into a closing pattern plus a new OR LIKE term. Example:
            ' "A1,B2" becomes A1%' OR adrAdressen.AdrNrGes LIKE 'B2, so QueryAdressen receives an
            ' SQL fragment rather than one value.
            sSearchExpression = (sSearchExpression.Replace(",", "%' OR adrAdressen.AdrNrGes LIKE '"))
        Else
            sSearchExpression = _addressService.SQL.SQLReplace(sAdrNrA)
        End If

        If Not _addressService.SQL.QueryAdressen(sSearchExpression, nAddressRange) Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        ' Abbruchkriterien ###############################################################################################
        If _addressService.SQL.rsAdressen.RecordCount = 0 Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return True
        End If

        ' ### Standard ###############################################################################################################
        If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, nAddressRange) Then

            If Not bOpenRecordset Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
                _addressService.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        If Not bOpenRecordset Then
            _addressService.SQL.rsAdressen.Dispose()
            _addressService.SQL.dbAdressen.Dispose()
            _addressService.SQL.rsAdressen = Nothing
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Loads addresses found either through their number or through their search-word entries in
    ''' adrTextRecherche, replacing the current list. The search text is split on spaces and each
    ''' word must match as a prefix.
    ''' </summary>
    Public Function FindAdrNraAndInTextRech(ByVal sSearchExpression As String, ByVal nAddressRange As enuAddressRange) As Boolean

        Dim bOpenRecordset As Boolean
        Dim sAdrNrA() As String
        Dim sTextRech() As String
        Dim sSQL As String
        Dim i As Integer

        ' Init ############################################################################################################################
        NewAdresse()
        m_nCount = 0

        ' All exits, including the early Returns, pass through the Finally block below, which does
        ' the cleanup. The Try body therefore has no cleanup code of its own.
        Try

            ' DB-Statement #####################################################################################################################
            If _addressService.SQL.dbAdressen Is Nothing Then
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bOpenRecordset = True
            End If

            ' Splitting on single spaces means that two spaces in a row give an empty token, which
            ' becomes LIKE '%' and matches every value.
            sAdrNrA = sSearchExpression.Trim.Split(" ".ToCharArray)
            ' The search-word tokens come from TextRechReplace applied to the same input, so they
            ' can differ from the raw number tokens.
            sTextRech = TextRechReplace(sSearchExpression).Trim.Split(" ".ToCharArray)

            ' Builds WHERE (number matches all tokens) OR number IN (subquery over search words).
            ' Example: "AB 12" gives AdrNrGes LIKE 'AB%' AND AdrNrGes LIKE '12%' for the first
            ' part.
            sSQL = "WHERE ("
            For i = 0 To sAdrNrA.Length - 1
                If i > 0 Then
                    sSQL = String.Concat(sSQL, "AND ")
                End If
                sSQL = String.Concat(sSQL, "adrAdressen.AdrNrGes LIKE '" & _addressService.SQL.SQLReplace(sAdrNrA(i)) & "%' ")
            Next i
            ' The subquery joins each address to its adrTextRecherche rows. Its conditions are
            ' joined with AND and refer to the SuchWort of a single row.
            sSQL = String.Concat(sSQL, ") OR adrAdressen.AdrNrGes IN (SELECT adrAdressen.AdrNrGes FROM adrAdressen INNER JOIN adrTextRecherche ON adrAdressen.AdrNrGes = adrTextRecherche.AdrNrGes WHERE ")
            For i = 0 To sTextRech.Length - 1
                If i > 0 Then
                    sSQL = String.Concat(sSQL, "AND ")
                End If
                sSQL = String.Concat(sSQL, "adrTextRecherche.SuchWort LIKE '" & _addressService.SQL.SQLReplace(sTextRech(i)) & "%' ")
            Next
            sSQL = String.Concat(sSQL, ") ")

            If Not _addressService.SQL.QueryAdressenWhere(sSQL, nAddressRange) Then
                Return False
            End If

            ' Abbruchkriterien ################################################################################################################
            If _addressService.SQL.rsAdressen.RecordCount = 0 Then
                ' No match returns True with an empty list, the same convention the other finders
                ' use.
                Return True
            End If

            ' ### Standard ##############################################################################################################
            If Not AdressDataFromRecordset(_addressService.SQL.rsAdressen, -1, nAddressRange) Then
                Return False
            End If

            Return True


        Finally

            ' Unlike the other finders, rsAdressen is disposed here even when the caller had
            ' opened the connection. Only dbAdressen follows the bOpenRecordset rule.
            If _addressService.SQL.rsAdressen IsNot Nothing Then
                _addressService.SQL.rsAdressen.Dispose()
                _addressService.SQL.rsAdressen = Nothing
            End If

            ' This runs as well when opening the connection failed, so dbAdressen is checked for
            ' Nothing before it is disposed.
            If Not bOpenRecordset And _addressService.SQL.dbAdressen IsNot Nothing Then
                _addressService.SQL.dbAdressen.Dispose()
                _addressService.SQL.dbAdressen = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Checks whether a combined address number exists, either in the loaded list or in the
    ''' database. Any other search type falls through the Select and returns the default False.
    ''' </summary>
    Public Function Exists(ByVal sAdrNrGes As String, ByVal nSearchType As enuSearchType) As Boolean

        Dim i As Integer
        Dim bExists As Boolean
        Dim bOpenRecordset As Boolean


        Select Case nSearchType
            Case enuSearchType.SearchArray
                bExists = False
                For i = 0 To m_nCount - 1
                    ' The array search ignores case by comparing upper-case copies, and it stops
                    ' at the first match.
                    If m_Adressen(i).AddressNumberCombined.ToUpper = sAdrNrGes.ToUpper Then
                        bExists = True
                        Exit For
                    End If
                Next i
                Exists = bExists

            Case enuSearchType.SearchDatabase
                If _addressService.SQL.dbAdressen Is Nothing Then
                    If Not _addressService.SQL.dbOpenAdress() Then
                        Exists = False
                        Exit Function
                    End If
                Else
                    bOpenRecordset = True
                End If
                ' Queries with enuAddressRange.AdrNrGesOnly and reads rsAdresse, the
                ' single-address recordset, not rsAdressen. Cleanup here uses CloseDatabase
                ' instead of Dispose.
                If Not _addressService.SQL.QueryAdresse(sAdrNrGes, enuAddressRange.AdrNrGesOnly) Then

                    If Not bOpenRecordset Then
                        _addressService.SQL.rsAdresse = Nothing
                        _addressService.SQL.dbAdressen.CloseDatabase()
                        _addressService.SQL.dbAdressen = Nothing
                    End If

                    Exists = False
                    Exit Function

                End If

                ' Any row at all counts as existing. The number of rows is not checked further.
                If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                    Exists = False
                Else
                    Exists = True
                End If

                ' rsAdresse is released only together with a connection this method opened itself.
                ' If the caller had opened it, the recordset is left as it is.
                If Not bOpenRecordset Then
                    _addressService.SQL.rsAdresse = Nothing
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
        End Select

    End Function

    ''' <summary>
    ''' Returns the array position of the first loaded entry whose combined number matches, ignoring
    ''' case, or -1. It reads only memory, never the database.
    ''' </summary>
    Public Function IndexFromAdrNrGes(ByVal sAdrNrGes As String) As Integer

        Dim i As Integer

        ' An empty number returns -1 immediately, without scanning the list.
        If sAdrNrGes = "" Then
            IndexFromAdrNrGes = -1
            Exit Function
        End If

        For i = 0 To m_nCount - 1
            If m_Adressen(i).AddressNumberCombined.ToUpper = sAdrNrGes.ToUpper Then
                IndexFromAdrNrGes = i
                Exit Function
            End If
        Next i

        ' Adresse not found ?
        IndexFromAdrNrGes = -1

    End Function

    ''' <summary>
    ''' Passes False for the middle parameter of the three-argument Search overload, with the same
    ''' address range.
    ''' </summary>
    Public Function Search(ByVal oSearchData As Adresse, ByVal nAddressRange As enuAddressRange) As Boolean
        Return Search(oSearchData, False, nAddressRange)
    End Function

End Class
