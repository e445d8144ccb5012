' Reads and writes contact rows (adrKontakte) and Ansprechpartner rows (adrAnsprechpartner) in the
' address database dbAdressen, leaving each query's rows in a recordset field of clsSQL for the
' caller to read afterwards. Each query method creates its recordset on first use, binds it to
' dbAdressen, builds a SELECT by string concatenation, runs it through the recordset's SQL method
' and returns a Boolean, logging through ErrorLog on a nonzero status or an exception. Some
' recordsets are shared: rsKontakte serves two QueryKontakte overloads, and rsAnsprechpartner
' serves both QueryAnsprechpartner overloads as well as InsertAnsprechpartner and
' UpdateAnsprechpartner, so a later call replaces what an earlier one loaded. The insert and
' update methods write through rsAnsprechpartner and do not create it, so one of the
' QueryAnsprechpartner overloads has to run before them. UpdateKontaktAnsprechpartner is the one
' write here that runs plain SQL inside an explicit transaction.
Imports ALVEDOR.Common.bnNETNeutral
Imports ALVEDOR.Common.Scripts
Imports ALVEDOR.Common.Scripts.clsDbSchemaScript

Partial Friend Class clsSQL

#Region "Kontakt"

#Region "Query"
    ''' <summary>
    ''' Loads the adrKontakte rows with the given KontaktId into rsKontakt. The Integer id goes into
    ''' the SQL unquoted, so no escaping is needed. True only means the SQL call reported a status
    ''' of zero, not that a row was found, so callers still have to check the recordset for data.
    ''' </summary>
    Friend Function QueryKontakt(nKontaktId As Integer) As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            ' The recordset is created once and then reused by later calls, but its Database is
            ' set again on every call, so it always points at the current dbAdressen.
            If rsKontakt Is Nothing Then rsKontakt = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakt.Database = dbAdressen

            sSQL = "SELECT * FROM adrKontakte " &
                    "WHERE KontaktId = " & nKontaktId.ToString & " " &
                    "ORDER BY KontaktArt, KontaktArtTyp, KontaktName, Kontakt "

            ' The value written back into lRecordsAffected is treated as a status code. Zero
            ' counts as success, and any other value is logged and turned into False.
            Call rsKontakt.SQL(sSQL, "GetKontakt", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                ' No exception is caught on this path, so Err.GetException passes whatever the
                ' Visual Basic Err object currently holds.
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Daten zum Kontakt mit der Id '" & nKontaktId.ToString & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ' Any exception during setup or the query is logged with the same message as the
            ' status failure, so both failures look alike in the log.
            ErrorLog(ex,
                     "Fehler beim Abfragen der Daten zum Kontakt mit der Id '" & nKontaktId.ToString & "'!",
                     enuLogType.Full,
                     AddressServer.nErrorMessageType,
                     MessageBoxIcon.Exclamation,
                     ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                     APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads every contact of one address, matched by AdrNrGes, into rsKontakte. The
    ''' AnsprechpartnerId overload further down fills the same recordset, so whichever of the two
    ''' runs last decides what rsKontakte holds.
    ''' </summary>
    Friend Function QueryKontakte(sAdrNrGes As String) As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsKontakte Is Nothing Then rsKontakte = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakte.Database = dbAdressen

            ' The address key is a string, so it is passed through SQLReplace before it is placed
            ' between single quotes.
            sSQL = "SELECT * FROM adrKontakte " &
                    "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' " &
                    "ORDER BY KontaktArt, KontaktArtTyp, KontaktName, Kontakt "

            Call rsKontakte.SQL(sSQL, "GetKontakte", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Kontakte zur Adresse '" & sAdrNrGes & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                       "Fehler beim Abfragen der Kontakte zur Adresse '" & sAdrNrGes & "'!",
                                         enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Searches contacts by up to three filters (contact name, Kontakt value, normalised phone
    ''' number TelNrN) and leaves the matches in rsKontaktAdrNrGes, ordered by AdrNrGes. Empty
    ''' filters are skipped. If all three are empty, or nOperator is neither opEquals nor opLike,
    ''' there is no WHERE clause and the whole table is returned. Passing Nothing for any filter
    ''' throws on .Length, which the Catch turns into False.
    ''' </summary>
    Friend Function QueryKontakte(sName As String, sKontakt As String, sTelNrN As String, nOperator As clsSQL.enuOperator) As Boolean
        Dim lRecordsAffected As Short
        Dim sSQL As String
        ' sWhere starts empty so that each term can test its length and decide whether it opens
        ' the clause with WHERE or joins it with AND.
        Dim sWhere As String = ""
        Try
            If rsKontaktAdrNrGes Is Nothing Then rsKontaktAdrNrGes = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontaktAdrNrGes.Database = dbAdressen

            sSQL = "SELECT * FROM adrKontakte "

            Select Case nOperator
                Case enuOperator.opEquals
                    If sName.Length > 0 Then
                        ' IIf returns Object, so ToString turns the chosen keyword back into a
                        ' String.
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "KontaktName = '" & sName.Replace("'", "''") & "' "
                    End If
                    If sKontakt.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        ' The bracket opened here is left open on purpose so that the phone term
                        ' can join it with OR. It is closed further down, after the phone term.
                        sWhere = sWhere & sCase & "(Kontakt = '" & sKontakt.Replace("'", "''") & "' "
                    End If
                    If sTelNrN.Length > 0 Then
                        ' The phone term is an alternative to the Kontakt term and shares its
                        ' brackets, while the name term joins with AND. With all three filled, for
                        ' example name 'A', Kontakt 'B' and number '123', the clause reads
                        ' KontaktName = 'A' AND (Kontakt = 'B' OR TelNrN = '123').
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", IIf(sKontakt.Length > 0, "OR ", "AND ")).ToString()
                        ' A comma anywhere after the first character turns the input into a list.
                        ' For example '123,456' becomes TelNrN IN ('123','456'). Quotes are
                        ' doubled before the commas are replaced, so quotes inside an item stay
                        ' escaped. A comma at position 0 does not count, so ',5' falls through to
                        ' the equality branch.
                        If sTelNrN.IndexOf(",", StringComparison.Ordinal) > 0 Then
                            sWhere = sWhere & sCase & "TelNrN IN ('" & Replace(sTelNrN.Replace("'", "''"), ",", "','") & "') "
                        Else
                            sWhere = sWhere & sCase & "TelNrN = '" & sTelNrN.Replace("'", "''") & "' "
                        End If
                    End If
                    ' This closes the bracket only when the Kontakt term opened it. Without the
                    ' Kontakt term no bracket was written, and the phone term joined with AND.
                    If sKontakt.Length > 0 Then sWhere = sWhere & ") "

                ' In the LIKE mode the name and Kontakt filters become substring matches wrapped
                ' in %. The phone filter stays an exact equality and gets no comma-list handling.
                Case enuOperator.opLike
                    If sName.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        ' Only single quotes are escaped, so % or _ typed by the user keep their
                        ' LIKE wildcard meaning.
                        sWhere = sWhere & sCase & "KontaktName LIKE '%" & sName.Replace("'", "''") & "%' "
                    End If
                    If sKontakt.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "(Kontakt LIKE '%" & sKontakt.Replace("'", "''") & "%' "
                    End If
                    If sTelNrN.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", IIf(sKontakt.Length > 0, "OR ", "AND ")).ToString()
                        sWhere = sWhere & sCase & "TelNrN = '" & sTelNrN.Replace("'", "''") & "' "
                    End If
                    If sKontakt.Length > 0 Then sWhere = sWhere & ") "
            End Select

            ' The WHERE part, which may be empty, goes between the SELECT and the ORDER BY, and
            ' every term ends with a space so the pieces join cleanly.
            sSQL = sSQL & sWhere & "ORDER BY AdrNrGes "

            Call rsKontaktAdrNrGes.SQL(sSQL, "GetKontaktAdrNrGes", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                ' The message puts all three filters into the text, for example "Name
                ' Kontakt(123)", so the failing search can be traced from the log.
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Adresskürzel zum Kontakt '" & sName & " " & sKontakt & "(" & sTelNrN & ")" & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "Fehler beim Abfragen der Adresskürzel zum Kontakt '" & sName & " " & sKontakt & "(" & sTelNrN & ")" & "'!",
                     enuLogType.Full,
                     AddressServer.nErrorMessageType,
                     MessageBoxIcon.Exclamation,
                     ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                     APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the contacts assigned to one Ansprechpartner into rsKontakte, the same recordset the
    ''' AdrNrGes overload fills. Results of the two overloads therefore replace each other.
    ''' </summary>
    Friend Function QueryKontakte(AnsprechpartnerId As Integer) As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsKontakte Is Nothing Then rsKontakte = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakte.Database = dbAdressen

            sSQL = "SELECT * FROM adrKontakte " &
                    "WHERE AnsprechpartnerId = " & AnsprechpartnerId.ToString & " " &
                    "ORDER BY KontaktArt, KontaktArtTyp, KontaktName, Kontakt "

            ' Apart from the WHERE column and the statement tag passed to SQL, this runs exactly
            ' like the address overload.
            Call rsKontakte.SQL(sSQL, "GetKontakteZuAnsprechpartner", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Kontakte zum Ansprechpartner mit der Id '" & AnsprechpartnerId.ToString & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                               "Fehler beim Abfragen der Kontakte zum Ansprechpartner mit der Id '" & AnsprechpartnerId.ToString & "'!",
                                                 enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the KontaktIds whose Kontakt or TelNrN matches the input, where TelNrN is compared
    ''' with the GetNum result when the input holds a digit. The ids go into rsKontakt1Id, ordered
    ''' by KontaktId.
    ''' </summary>
    Friend Function QueryKontakt1ID(sKontakt1 As String, nOperator As clsSQL.enuOperator) As Boolean
        ' The three KontaktNID methods share this pattern and differ only in their recordset and
        ' statement tag. Each keeps its own result, so the three lookups can be held at the same
        ' time.
        Dim lRecordsAffected As Short
        Dim sSQL As String
        Dim sWhere As String = ""
        Try
            If rsKontakt1Id Is Nothing Then rsKontakt1Id = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakt1Id.Database = dbAdressen

            ' Only KontaktId is selected, because callers need just the matching ids.
            sSQL = "SELECT KontaktId  FROM adrKontakte "

            Select Case nOperator
                Case enuOperator.opEquals
                    If sKontakt1.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt = '" & sKontakt1.Replace("'", "''") & "' "
                        ' GetNum derives the phone form of the input. A result of "-1" leaves the
                        ' TelNrN term out, and any other result adds it.
                        Dim sTelNrN As String = GetNum(sKontakt1)
                        If sTelNrN <> "-1" Then
                            ' At this point sWhere already holds the Kontakt term, so the join
                            ' word is Or and the condition reads Kontakt = input Or TelNrN =
                            ' number.
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            sWhere = sWhere & sCase & "TelNrN = '" & sTelNrN & "' "
                        End If
                    End If

                Case enuOperator.opLike
                    If sKontakt1.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt LIKE '%" & sKontakt1.Replace("'", "''") & "%' "
                        Dim sTelNrN As String = GetNum(sKontakt1)
                        If sTelNrN <> "-1" Then
                            ' Both terms are substring matches here. For example 'abc 1' gives
                            ' Kontakt LIKE '%abc 1%', joined with Or to TelNrN LIKE '%1%'.
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            sWhere = sWhere & sCase & "TelNrN LIKE '%" & sTelNrN & "%' "
                        End If
                    End If
            End Select

            ' With an empty input or an unknown operator no WHERE is added, and every KontaktId in
            ' the table is returned in ascending order.
            sSQL = sSQL & sWhere & "ORDER BY KontaktId "

            Call rsKontakt1Id.SQL(sSQL, "GetKontakt1Id", lRecordsAffected, 1)
            ' As in the other queries, a nonzero status from SQL is logged and reported as False,
            ' while zero gives True even when no id matched.
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der ID zum Kontakt1 '" & sKontakt1 & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "Fehler beim Abfragen der ID zum Kontakt1 '" & sKontakt1 & "'!",
                     enuLogType.Full,
                     AddressServer.nErrorMessageType,
                     MessageBoxIcon.Exclamation,
                     ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                     APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as QueryKontakt1ID for a second search value, with the result in rsKontakt2Id.
    ''' </summary>
    Friend Function QueryKontakt2ID(sKontakt2 As String, nOperator As clsSQL.enuOperator) As Boolean
        Dim lRecordsAffected As Short
        Dim sSQL As String
        Dim sWhere As String = ""
        Try
            If rsKontakt2Id Is Nothing Then rsKontakt2Id = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakt2Id.Database = dbAdressen

            sSQL = "SELECT KontaktId  FROM adrKontakte "

            Select Case nOperator
                Case enuOperator.opEquals
                    If sKontakt2.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt = '" & sKontakt2.Replace("'", "''") & "' "
                        ' Like the first variant, this adds the Or TelNrN term only when GetNum
                        ' does not return "-1".
                        Dim sTelNrN As String = GetNum(sKontakt2)
                        If sTelNrN <> "-1" Then
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            sWhere = sWhere & sCase & "TelNrN = '" & sTelNrN & "' "
                        End If
                    End If

                Case enuOperator.opLike
                    If sKontakt2.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt LIKE '%" & sKontakt2.Replace("'", "''") & "%' "
                        Dim sTelNrN As String = GetNum(sKontakt2)
                        If sTelNrN <> "-1" Then
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            ' In LIKE mode the phone number is also matched as a substring, so a
                            ' short number matches every TelNrN that contains it.
                            sWhere = sWhere & sCase & "TelNrN LIKE '%" & sTelNrN & "%' "
                        End If
                    End If
            End Select

            sSQL = sSQL & sWhere & "ORDER BY KontaktId "

            Call rsKontakt2Id.SQL(sSQL, "GetKontakt2Id", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der ID zum Kontakt2 '" & sKontakt2 & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "Fehler beim Abfragen der ID zum Kontakt2 '" & sKontakt2 & "'!",
                     enuLogType.Full,
                     AddressServer.nErrorMessageType,
                     MessageBoxIcon.Exclamation,
                     ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                     APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same lookup for a third search value, with the result in rsKontakt3Id.
    ''' </summary>
    Friend Function QueryKontakt3ID(sKontakt3 As String, nOperator As clsSQL.enuOperator) As Boolean
        Dim lRecordsAffected As Short
        Dim sSQL As String
        Dim sWhere As String = ""
        Try
            If rsKontakt3Id Is Nothing Then rsKontakt3Id = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsKontakt3Id.Database = dbAdressen

            sSQL = "SELECT KontaktId  FROM adrKontakte "

            Select Case nOperator
                Case enuOperator.opEquals
                    If sKontakt3.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt = '" & sKontakt3.Replace("'", "''") & "' "
                        ' The GetNum result decides the TelNrN term here exactly as it does in the
                        ' other two variants.
                        Dim sTelNrN As String = GetNum(sKontakt3)
                        If sTelNrN <> "-1" Then
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            sWhere = sWhere & sCase & "TelNrN = '" & sTelNrN & "' "
                        End If
                    End If

                Case enuOperator.opLike
                    If sKontakt3.Length > 0 Then
                        Dim sCase As String = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString()
                        sWhere = sWhere & sCase & "Kontakt LIKE '%" & sKontakt3.Replace("'", "''") & "%' "
                        Dim sTelNrN As String = GetNum(sKontakt3)
                        If sTelNrN <> "-1" Then
                            sCase = IIf(sWhere.Length = 0, "WHERE ", "Or ").ToString()
                            sWhere = sWhere & sCase & "TelNrN LIKE '%" & sTelNrN & "%' "
                        End If
                    End If
            End Select

            ' Ordering by KontaktId gives all three recordsets the same order.
            sSQL = sSQL & sWhere & "ORDER BY KontaktId "

            Call rsKontakt3Id.SQL(sSQL, "GetKontakt3Id", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der ID zum Kontakt3 '" & sKontakt3 & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "Fehler beim Abfragen der ID zum Kontakt3 '" & sKontakt3 & "'!",
                     enuLogType.Full,
                     AddressServer.nErrorMessageType,
                     MessageBoxIcon.Exclamation,
                     ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                     APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works out the next free KontaktId as the highest existing id plus one, for example 41 gives
    ''' 42, and leaves it in rsNewKontaktId as column NewKontaktID. On an empty table MAX returns
    ''' NULL, so NewKontaktID is NULL rather than 1.
    ''' </summary>
    Friend Function QueryKontaktIdNext() As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsNewKontaktId Is Nothing Then rsNewKontaktId = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsNewKontaktId.Database = dbAdressen

            ' The id comes from the data at the time of the call, and nothing in this method
            ' reserves it.
            sSQL = "SELECT max(KontaktId) + 1 AS NewKontaktID FROM adrKontakte "

            ' Unlike the row queries, this call passes 0 as the last argument to SQL.
            Call rsNewKontaktId.SQL(sSQL, "GetNewKontakteId", lRecordsAffected, 0)

            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "ID für neuen Kontakt konnte nicht ermittelt werden!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "ID für neuen Kontakt konnte nicht ermittelt werden!",
                     enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

#End Region

#Region "Transaktion / Update"

    ''' <summary>
    ''' Assigns a contact to an Ansprechpartner and sets its KontaktArtTyp and KontaktName in one
    ''' UPDATE, keyed by KontaktId.
    ''' </summary>
    Friend Function UpdateKontaktAnsprechpartner(KontaktId As Integer,
                                                 AnsprechpartnerId As Integer,
                                                 KontaktArtTyp As Contact.enuKontaktArtTyp,
                                                 sBezeichnung As String) As Boolean
        Try
            ' The transaction starts before the statement is built, so an exception anywhere in
            ' the Try, including while building the SQL text, leads to the RollBack in the Catch.
            dbAdressen.Begintrans()
            ' The enum is stored as its numeric value through CInt. The name has its single quotes
            ' doubled, and both ids are concatenated unquoted as numbers.
            Dim sSQL As String = "UPDATE adrKontakte " &
                                 "SET AnsprechpartnerId = " & AnsprechpartnerId.ToString & ", KontaktArtTyp = " & CInt(KontaktArtTyp) & ", KontaktName = '" & sBezeichnung.Replace("'", "''") & "' " &
                                 "WHERE KontaktId = " & KontaktId & " "
            Call dbAdressen.ExecuteSQL(sSQL, Nothing)
            ' Nothing here checks how many rows changed, so a KontaktId that matches no row still
            ' commits and returns True.
            dbAdressen.CommitTrans()

            Return True
        Catch ex As Exception
            ' The rollback runs before logging, so the transaction is closed even if logging takes
            ' time.
            dbAdressen.RollBack()
            ErrorLog(ex,
                     "Der Ansprechpartner zum Kontakt mit der Id " & KontaktId.ToString & " konnte nicht gesetzt werden!",
                     enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

#End Region

#End Region

#Region "Ansprechpartner"

    ''' <summary>
    ''' Loads all Ansprechpartner of one address into rsAnsprechpartner, sorted by last and first
    ''' name. InsertAnsprechpartner and UpdateAnsprechpartner later write through this same
    ''' recordset.
    ''' </summary>
    Friend Function QueryAnsprechpartner(sAdrNrGes As String) As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsAnsprechpartner Is Nothing Then rsAnsprechpartner = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsAnsprechpartner.Database = dbAdressen

            ' The address key is escaped through SQLReplace, as in QueryKontakte.
            sSQL = "SELECT * FROM adrAnsprechpartner " &
                    "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' " &
                    "ORDER BY Nachname, Vorname "

            Call rsAnsprechpartner.SQL(sSQL, "GetAnsprechpartner", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Ansprechpartner zur Adresse '" & sAdrNrGes & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                       "Fehler beim Abfragen der Ansprechpartner zur Adresse '" & sAdrNrGes & "'!",
                                         enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the Ansprechpartner with the given id into rsAnsprechpartner. Because it shares that
    ''' recordset with the address overload, this is the way to position rsAnsprechpartner on one
    ''' record before UpdateAnsprechpartner.
    ''' </summary>
    Friend Function QueryAnsprechpartner(nAnsprechpartnerId As Integer) As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsAnsprechpartner Is Nothing Then rsAnsprechpartner = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsAnsprechpartner.Database = dbAdressen

            sSQL = "SELECT * FROM adrAnsprechpartner " &
                    "WHERE AnsprechpartnerId = " & nAnsprechpartnerId.ToString & " " &
                    "ORDER BY Nachname, Vorname "

            ' The statement tag here differs from the address overload, while the recordset stays
            ' the same.
            Call rsAnsprechpartner.SQL(sSQL, "GetAnsprechpartnerById", lRecordsAffected, 1)
            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "Fehler beim Abfragen der Ansprechpartner zur Id '" & nAnsprechpartnerId.ToString & "'!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                       "Fehler beim Abfragen der Ansprechpartner zur Id '" & nAnsprechpartnerId.ToString & "'!",
                                         enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Next AnsprechpartnerId as the highest id plus one, for example 7 gives 8, stored in
    ''' rsNewAnsprechpartnerId as NewAnsprechpartnerID. An empty table gives NULL.
    ''' </summary>
    Friend Function QueryAnsprechpartnerIdNext() As Boolean
        Try
            Dim lRecordsAffected As Short
            Dim sSQL As String

            If rsNewAnsprechpartnerId Is Nothing Then rsNewAnsprechpartnerId = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
            rsNewAnsprechpartnerId.Database = dbAdressen

            sSQL = "SELECT max(AnsprechpartnerId) + 1 AS NewAnsprechpartnerID FROM adrAnsprechpartner "

            ' Like QueryKontaktIdNext, this passes 0 as the last argument to SQL.
            Call rsNewAnsprechpartnerId.SQL(sSQL, "GetNewAnsprechpartnereId", lRecordsAffected, 0)

            If lRecordsAffected <> 0 Then
                Call ErrorLog(Err.GetException,
                              "ID für neuen Ansprechpartner konnte nicht ermittelt werden!",
                              enuLogType.Full,
                              AddressServer.nErrorMessageType,
                              MessageBoxIcon.Exclamation,
                              ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                              APP_NAME, AddressService.sLogFile)
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            ErrorLog(ex,
                     "ID für neuen Ansprechpartner konnte nicht ermittelt werden!",
                     enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a new row through rsAnsprechpartner, copies the object's data into it with
    ''' AnsprechpartnerDataToRecordset, saves it, and then stores the recordset's AnsprechpartnerId
    ''' back on the object. If no QueryAnsprechpartner call has created rsAnsprechpartner yet,
    ''' .AddNew throws and the method returns False.
    ''' </summary>
    Friend Function InsertAnsprechpartner(ByRef oNewAnsprechpartner As Ansprechpartner) As Boolean
        Try
            With rsAnsprechpartner
                .AddNew()
                Call AnsprechpartnerDataToRecordset(oNewAnsprechpartner, rsAnsprechpartner)
                ' The id is read only after Update, once the row has been saved. Reading it
                ' earlier would take the value from the unsaved row.
                .Update()
                ' The caller sees the id on the object it passed in, so the object is the carrier
                ' for the id after the insert.
                oNewAnsprechpartner.AnsprechpartnerID = CInt(rsAnsprechpartner.Field("AnsprechpartnerId"))
            End With

            Return True
        Catch ex As Exception
            ErrorLog(ex, "Der Ansprechpartner konnte nicht angelegt werden!",
                             enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the row that is current in rsAnsprechpartner with the object's data. The row is
    ''' not looked up by the object's AnsprechpartnerID, so the recordset has to be on the matching
    ''' record first, for example through QueryAnsprechpartner with that id.
    ''' </summary>
    Friend Function UpdateAnsprechpartner(ByRef oNewAnsprechpartner As Ansprechpartner) As Boolean
        Try
            With rsAnsprechpartner
                ' Edit puts the current row into edit mode. The field values are copied in next,
                ' and Update saves them.
                .Edit()
                Call AnsprechpartnerDataToRecordset(oNewAnsprechpartner, rsAnsprechpartner)
                .Update()
            End With

            Return True
        Catch ex As Exception
            ' A failure in Edit, in the data copy or in Update lands here and is reported as False
            ' with one message for all three.
            ErrorLog(ex, "Der Ansprechpartner konnte nicht geändert werden!",
                             enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

#End Region

End Class
