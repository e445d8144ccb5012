' Reads, inserts, updates and deletes rows of the address database tables for letter salutations
' (adrBriefAnreden), places (adrOrte) and contacts (adrKontakte). Each query method creates its
' clsConnRS recordset field on first use, binds it to dbAdressen, builds a SQL string and leaves
' the result in that field for the caller to read. The insert and update methods write through the
' same recordset fields (rsOrt, rsKontakt), so those must already be open, and for an update
' positioned on the target row. The delete methods run one DELETE inside a transaction on
' dbAdressen. Every method reports failure by logging through ErrorLog and returning False instead
' of throwing.
Imports System.Windows.Forms
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

Partial Friend Class clsSQL

#Region "adrBriefAnreden"

    ''' <summary>
    ''' Fills rsBriefAnreden with active salutations only (status 1), sorted by text. The
    ''' BriefAnredeId &gt; -1 filter leaves out rows with negative ids. rsBriefAnreden is shared
    ''' with QueryBriefAnredenAll, so the rows it holds come from whichever of the two ran last.
    ''' </summary>
    Friend Function QueryBriefAnreden() As Boolean
        ' ******************************************************************
        ' Liest alle gültigen Briefanreden ein
        ' ******************************************************************

        Dim sSQL As String
        Dim nError As Short

        Try

            ' The recordset is created lazily and then reused, so repeated calls rerun the query
            ' on the same object.
            If rsBriefAnreden Is Nothing Then
                rsBriefAnreden = New clsConnRS
            End If

            rsBriefAnreden.Database = dbAdressen
            sSQL = "SELECT *  " &
                    "FROM adrBriefAnreden " &
                    "WHERE BriefAnredeStatus = 1 AND BriefAnredeId > -1 " &
                    "ORDER BY BriefAnrede "
            ' SQL reports problems through nError rather than by throwing. Any non-zero value is
            ' treated as failure below.
            rsBriefAnreden.SQL(sSQL, "GetBriefAnreden", nError, 1)
            If Not nError = 0 Then
                ' Err.GetException supplies whatever error the VB Err object holds at this point,
                ' because no .NET exception exists on this path.
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Briefanreden!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryBriefAnreden = False
                Exit Function
            End If

            QueryBriefAnreden = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Briefanreden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryBriefAnreden = False
        End Try

    End Function

    ''' <summary>
    ''' Same as QueryBriefAnreden but without the status filter, so inactive salutations are
    ''' included. It still excludes negative ids and writes into the same rsBriefAnreden.
    ''' </summary>
    Friend Function QueryBriefAnredenAll() As Boolean
        ' ******************************************************************
        ' Liest alle Briefanreden ein
        ' ******************************************************************

        Dim sSQL As String
        Dim nError As Short

        Try

            If rsBriefAnreden Is Nothing Then
                rsBriefAnreden = New clsConnRS
            End If

            rsBriefAnreden.Database = dbAdressen
            sSQL = "SELECT *  " &
                   "FROM adrBriefAnreden " &
                   "WHERE BriefAnredeId > -1 " &
                   "ORDER BY BriefAnrede "
            rsBriefAnreden.SQL(sSQL, "GetBriefAnredenAll", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen aller Briefanreden!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryBriefAnredenAll = False
                Exit Function
            End If

            QueryBriefAnredenAll = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen aller Briefanreden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryBriefAnredenAll = False
        End Try

    End Function

    ''' <summary>
    ''' Looks up BriefAnredeID values for a salutation text into rsBriefAnredeID. With opEquals the
    ''' match is exact. With opLike the text is wrapped in wildcards, so "Herr" becomes LIKE
    ''' '%Herr%' and also finds longer salutations containing it. Any other operator adds no WHERE
    ''' clause, and every id in the table is returned.
    ''' </summary>
    Friend Function QueryBriefAnredeID(ByVal sBriefAnrede As String, ByVal nOperator As enuOperator) As Boolean

        Dim sSQL As String
        Dim nError As Short

        Try

            If rsBriefAnredeID Is Nothing Then
                rsBriefAnredeID = New clsConnRS
            End If

            rsBriefAnredeID.Database = dbAdressen
            sSQL = "SELECT BriefAnredeID  " &
                   "FROM adrBriefAnreden "

            Select Case nOperator
                Case enuOperator.opEquals
                    ' SQLReplace is applied to the text before it is embedded in the quoted
                    ' literal; the numeric inputs in this file are appended via ToString without
                    ' it.
                    sSQL = sSQL & "WHERE BriefAnrede = '" & SQLReplace(sBriefAnrede) & "' "
                Case enuOperator.opLike
                    sSQL = sSQL & "WHERE BriefAnrede LIKE '%" & SQLReplace(sBriefAnrede) & "%' "
            End Select

            ' The result is ordered by id, so when the lookup matches several rows, the lowest id
            ' comes first.
            sSQL = sSQL & "ORDER BY BriefAnredeID "
            rsBriefAnredeID.SQL(sSQL, "GetBriefAnredeID", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der ID zur Briefanrede '" & sBriefAnrede & "'!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryBriefAnredeID = False
                Exit Function
            End If

            QueryBriefAnredeID = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der ID zur Briefanrede '" & sBriefAnrede & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryBriefAnredeID = False
        End Try

    End Function

    ''' <summary>
    ''' Computes the next salutation id as the current maximum plus one, in the NewBriefAnredeID
    ''' column of rsNewBriefAnredeID. On an empty table MAX returns NULL, so the column is NULL
    ''' rather than 1. The last SQL argument is 0 here, unlike the 1 used by the list queries.
    ''' </summary>
    Friend Function QueryBriefAnredeIdNext() As Boolean

        Dim nError As Short

        Try

            If rsNewBriefAnredeID Is Nothing Then
                rsNewBriefAnredeID = New clsConnRS
            End If

            rsNewBriefAnredeID.Database = dbAdressen
            rsNewBriefAnredeID.SQL("SELECT max(BriefAnredeID) + 1 AS NewBriefAnredeID " &
                                   "FROM adrBriefAnreden", "GetNewBriefAnredeID", nError, 0)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Neue Id zur Briefanrede konnte nicht ermittelt werden!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryBriefAnredeIdNext = False
                Exit Function
            End If

            QueryBriefAnredeIdNext = True
        Catch ex As Exception
            ErrorLog(ex, "Neue Id zur Briefanrede konnte nicht ermittelt werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryBriefAnredeIdNext = False
        End Try

    End Function

#End Region


#Region "adrOrte"

    ''' <summary>
    ''' Appends a new place through rsOrt, which must already be open on adrOrte (QueryOrt opens
    ''' it). The primary key is not generated here; OrtId is copied from the object, so the caller
    ''' must supply a value, such as the NewOrtID that QueryOrtIdNext yields.
    ''' </summary>
    Friend Function InsertOrt(ByRef oNewOrt As Location) As Boolean
        ' ******************************************************************
        ' Speichert den oNewOrt neu in die ORTE-Tabelle
        ' ******************************************************************

        Try

            With rsOrt

                .AddNew()
                ' Autom, erstellten Primärschlüssel übergeben
                .Field("OrtId") = oNewOrt.OrtId
                ' Field assignment is shared with UpdateOrt so that insert and update write the
                ' same columns and derive PLZN the same way.
                OrtDataToRecordset(oNewOrt, rsOrt)
                .Update()

            End With

            InsertOrt = True
        Catch ex As Exception
            ErrorLog(ex, "Ort '" & oNewOrt.Ort & "' konnte nicht gespeichert werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            InsertOrt = False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the row that rsOrt is currently positioned on, so the caller must first load the
    ''' target place, e.g. with QueryOrt(id). OrtId is not rewritten, so the key of an existing
    ''' place cannot change here. If rsOrt is Nothing, the With block throws and the method returns
    ''' False.
    ''' </summary>
    Friend Function UpdateOrt(ByRef oNewOrt As Location) As Boolean
        ' ******************************************************************
        ' Speichert die Änderungen an oNewOrt in die ORTE-Tabelle
        ' ******************************************************************

        Try

            With rsOrt

                .Edit()
                OrtDataToRecordset(oNewOrt, rsOrt)
                .Update()

            End With

            UpdateOrt = True
        Catch ex As Exception
            ErrorLog(ex, "Ort '" & oNewOrt.Ort & "' konnte nicht geändert werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            UpdateOrt = False
        End Try
    End Function

    ''' <summary>
    ''' Copies the place data into the current record. PLZN is recomputed from PLZ through GetNum on
    ''' every write and stored beside it, which keeps the column that QueryOrte sorts on and
    ''' QueryOrtID filters on in step with PLZ. It also assigns PLZN on oNewOrt, and an exception
    ''' from CInt here propagates to the calling insert or update, which then returns False.
    ''' </summary>
    Private Sub OrtDataToRecordset(ByVal oNewOrt As Location, ByRef RS As clsConnRS)
        With RS
            .Field("Land") = oNewOrt.Land
            .Field("PLZ") = oNewOrt.PLZ
            oNewOrt.PLZN = CInt(GetNum(oNewOrt.PLZ))
            .Field("PLZN") = oNewOrt.PLZN
            .Field("Ort") = oNewOrt.Ort
            .Field("OrtTyp") = oNewOrt.Typ
        End With

    End Sub

    ''' <summary>
    ''' Deletes one place by id inside a transaction. If ExecuteSQL throws, the transaction is
    ''' rolled back and False is returned. A missing id is not detected here.
    ''' </summary>
    Friend Function DeleteOrt(ByVal nOrtId As Integer) As Boolean

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()
            'Orte löschen
            sSQL = "DELETE FROM adrOrte " &
                   "WHERE OrtId = " & nOrtId.ToString
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteOrt = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Orts mit der Id '" & nOrtId.ToString & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteOrt = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the single place with the given id into rsOrt, which is also the recordset InsertOrt
    ''' and UpdateOrt write through. Calling it therefore repositions those methods on that row.
    ''' </summary>
    Friend Function QueryOrt(ByVal nOrtID As Integer) As Boolean

        Dim sSQL As String
        Dim nError As Short

        Try
            If rsOrt Is Nothing Then
                rsOrt = New clsConnRS
            End If

            rsOrt.Database = dbAdressen
            sSQL = "SELECT * " &
                    "FROM adrOrte " &
                    "WHERE OrtID = " & nOrtID.ToString & " " &
                    "ORDER BY Land, PLZ, Ort, OrtTyp "

            rsOrt.SQL(sSQL, "GetOrt", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen des Ortes zur ID '" & nOrtID.ToString & "'!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryOrt = False
                Exit Function
            End If

            QueryOrt = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen des Ortes zur ID '" & nOrtID.ToString & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryOrt = False
        End Try

    End Function


    ''' <summary>
    ''' Loads all places with non-negative ids into rsOrte, ordered by country, then PLZN, town and
    ''' type. Sorting on PLZN instead of PLZ orders by the value GetNum derived when the row was
    ''' written.
    ''' </summary>
    Friend Function QueryOrte() As Boolean

        Dim sSQL As String
        Dim nError As Short

        Try

            If rsOrte Is Nothing Then
                rsOrte = New clsConnRS
            End If

            rsOrte.Database = dbAdressen
            sSQL = "SELECT * " &
                   "FROM adrOrte " &
                   "WHERE OrtId > -1 " &
                   "ORDER BY Land, PLZN, Ort, OrtTyp "

            rsOrte.SQL(sSQL, "GetOrte", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Orte!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryOrte = False
                Exit Function
            End If

            QueryOrte = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Orte!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryOrte = False
        End Try

    End Function

    ''' <summary>
    ''' Loads into rsOrte the places of one type matching either a postcode or a town name. A "ort:"
    ''' prefix in sPLZ switches the filter from PLZ to Ort, so "ort:Berlin" gives WHERE Ort =
    ''' 'Berlin'. The check is case-sensitive (ordinal), so "Ort:Berlin" is compared against PLZ
    ''' instead. Replace removes every "ort:" in the string, not only the leading one.
    ''' </summary>
    Friend Function QueryOrte(ByVal sPLZ As String, ByVal sLand As String, ByVal lTyp As Location.LocationType) As Boolean

        Dim sSQL As String
        Dim nError As Short

        Try

            If rsOrte Is Nothing Then
                rsOrte = New clsConnRS
            End If

            rsOrte.Database = dbAdressen
            sSQL = "SELECT * FROM adrOrte "
            If Not sPLZ.IndexOf("ort:", StringComparison.Ordinal) = -1 Then
                sSQL = sSQL & "WHERE Ort = '" & SQLReplace(Replace(sPLZ, "ort:", "")) & "' "
            Else
                sSQL = sSQL & "WHERE PLZ = '" & SQLReplace(sPLZ) & "' "
            End If
            ' Type and the non-negative id filter are always added with AND, which works because
            ' the preceding branch always opens the WHERE clause.
            sSQL = sSQL & "AND OrtTyp = " & CInt(lTyp).ToString & " AND OrtId > -1 "
            ' An empty country leaves the country unrestricted, so the same postcode can match
            ' places in several countries.
            If Not sLand = "" Then
                sSQL = sSQL & "AND Land = '" & SQLReplace(sLand) & "' "
            End If
            sSQL = sSQL & "ORDER BY Ort "

            rsOrte.SQL(sSQL, "GetOrtePLZ", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Orte zur Postleitzahl '" & sPLZ & "'!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryOrte = False
                Exit Function
            End If

            QueryOrte = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Orte zur Postleitzahl '" & sPLZ & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryOrte = False
        End Try

    End Function

    ''' <summary>
    ''' Finds OrtIDs into rsOrtId from any combination of country, postcode and town. Empty
    ''' arguments are skipped, and the place type is always filtered. For opLike, bExact decides
    ''' whether wildcards are added. For example sLand "D", sPLZ "12345", sOrt "" with opEquals
    ''' gives WHERE Land = 'D' AND PLZN = '&lt;GetNum of 12345&gt;' AND OrtTyp = n ORDER BY OrtID.
    ''' </summary>
    Friend Function QueryOrtID(ByVal sLand As String, ByVal sPLZ As String, ByVal sOrt As String,
                               ByVal nType As Location.LocationType, ByVal nOperator As enuOperator, ByVal bExact As Boolean) As Boolean
        ' ******************************************************************
        ' Ermittelt die ID zu einem Ort
        ' ******************************************************************

        Dim sSQL As String
        Dim nError As Short
        Dim sWhere As String = ""

        Try

            If rsOrtId Is Nothing Then
                rsOrtId = New clsConnRS
            End If

            rsOrtId.Database = dbAdressen
            ' sConj is "WHERE " for the first condition and "AND " for each later one, keyed on
            ' whether sWhere is still empty, so conditions can be added in any combination.
            Dim sConj As String
            sSQL = "SELECT OrtID " &
                   " FROM adrOrte "

            'Fall "=" mit "="
            Select Case nOperator
                Case enuOperator.opEquals
                    If Not sLand = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere = sWhere & sConj & "Land = '" & SQLReplace(sLand) & "' "
                    End If
                    If Not sPLZ = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        ' Postcodes are compared through PLZN and GetNum, matching how
                        ' OrtDataToRecordset stores them, so different spellings of the same
                        ' number can match.
                        sWhere = sWhere & sConj & "PLZN = '" & GetNum(sPLZ) & "' "
                    End If
                    If Not sOrt = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere = sWhere & sConj & "Ort = '" & SQLReplace(sOrt) & "' "
                    End If
                Case enuOperator.opLike
                    If Not sLand = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        ' With bExact the value is used as a LIKE pattern as given, so only
                        ' wildcards the caller typed have effect. Without it the country must
                        ' merely contain the value.
                        If bExact Then
                            sWhere = sWhere & sConj & "Land LIKE '" & SQLReplace(sLand) & "' "
                        Else
                            sWhere = sWhere & sConj & "Land LIKE '%" & SQLReplace(sLand) & "%' "
                        End If
                    End If
                    If Not sPLZ = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        If bExact Then
                            ' The exact postcode case uses GetNumLike rather than GetNum. The
                            ' non-exact case turns the digits into a prefix match, so "123"
                            ' matches 12345 but not 41234.
                            sWhere = sWhere & sConj & "PLZN LIKE '" & GetNumLike(sPLZ) & "' "
                        Else
                            sWhere = sWhere & sConj & "PLZN LIKE '" & GetNum(sPLZ) & "%' "
                        End If
                    End If
                    If Not sOrt = "" Then
                        sConj = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        If bExact Then
                            sWhere = sWhere & sConj & "Ort LIKE '" & SQLReplace(sOrt) & "' "
                        Else
                            ' Non-exact town matching is a substring search, e.g. "burg" matches
                            ' any town containing it.
                            sWhere = sWhere & sConj & "Ort LIKE '%" & SQLReplace(sOrt) & "%' "
                        End If
                    End If
            End Select

            ' The type condition is appended last with the same WHERE/AND rule. If no other
            ' condition was added, or the operator is neither opEquals nor opLike, only OrtTyp is
            ' filtered and every place of that type is returned.
            sSQL = sSQL & sWhere & IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString & "OrtTyp = " & CInt(nType).ToString & " " &
                   "ORDER BY OrtID "
            rsOrtId.SQL(sSQL, "GetOrtID", nError, 1)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der ID zum Ort '" & sPLZ & " " & sOrt & "'!", enuLogType.Full,
                        AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryOrtID = False
                Exit Function
            End If

            QueryOrtID = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der ID zum Ort '" & sPLZ & " " & sOrt & "'!", enuLogType.Full,
                        AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryOrtID = False
        End Try

    End Function

    ''' <summary>
    ''' Computes the next place id as maximum plus one into the NewOrtID column of rsNewOrtId. As
    ''' with the salutation variant, an empty table yields NULL.
    ''' </summary>
    Friend Function QueryOrtIdNext() As Boolean

        Dim nError As Short

        Try

            If rsNewOrtId Is Nothing Then
                rsNewOrtId = New clsConnRS
            End If

            rsNewOrtId.Database = dbAdressen
            rsNewOrtId.SQL("SELECT max(OrtID) + 1 AS NewOrtID " &
                           "FROM adrOrte ", "GetNewOrtId", nError, 0)
            If Not nError = 0 Then
                ErrorLog(Err.GetException, "Id für Ort konnte nicht ermittelt werden!", enuLogType.Full,
                         AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryOrtIdNext = False
                Exit Function
            End If

            QueryOrtIdNext = True
        Catch ex As Exception
            ErrorLog(ex, "Id für Ort konnte nicht ermittelt werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryOrtIdNext = False
        End Try

    End Function

#End Region


#Region "adrKontakte"

    ''' <summary>
    ''' Appends a new contact through rsKontakt, which has to be open on adrKontakte before this is
    ''' called. KontaktId is taken from the object, not generated here.
    ''' </summary>
    Friend Function InsertKontakt(ByRef oNewKontakt As Contact) As Boolean
        ' ******************************************************************
        ' Speichert den oNewKontakt neu in die Kontakte-Tabelle
        ' ******************************************************************

        Try

            With rsKontakt

                .AddNew()
                ' Autom, erstellten Primärschlüssel übergeben
                .Field("KontaktId") = oNewKontakt.KontaktID
                KontaktDataToRecordset(oNewKontakt, rsKontakt)
                .Update()

            End With

            InsertKontakt = True
        Catch ex As Exception
            ErrorLog(ex, "Kontakt '" & oNewKontakt.Kontakt & "' konnte nicht gespeichert werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            InsertKontakt = False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the contact row rsKontakt is currently positioned on. KontaktId is not rewritten,
    ''' so only the data columns change.
    ''' </summary>
    Friend Function UpdateKontakt(ByRef oNewKontakt As Contact) As Boolean
        ' ******************************************************************
        ' Speichert die Änderungen an oNewKontakt in die Kontakte-Tabelle
        ' ******************************************************************

        Try

            With rsKontakt

                .Edit()
                KontaktDataToRecordset(oNewKontakt, rsKontakt)
                .Update()

            End With

            UpdateKontakt = True
        Catch ex As Exception
            ErrorLog(ex, "Kontakt '" & oNewKontakt.Kontakt & "' konnte nicht geändert werden!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            UpdateKontakt = False
        End Try
    End Function

    ''' <summary>
    ''' Shared by insert and update so both write the same columns with the same normalisation of
    ''' name and phone number.
    ''' </summary>
    Private Sub KontaktDataToRecordset(ByVal oNewKontakt As Contact, ByRef RS As clsConnRS)
        ' ******************************************************************
        ' Aktualisiert den Datensatz von RS mit den Daten von oNewKontakt
        ' ******************************************************************
        With RS
            .Field("AdrNrGes") = oNewKontakt.AdrNrGes
            .Field("KontaktArt") = oNewKontakt.KontaktArt
            .Field("KontaktArtTyp") = oNewKontakt.KontaktArtTyp
            .Field("Kontakt") = oNewKontakt.Kontakt
            ' An empty name is stored as "Ø" rather than as an empty string. The object itself is
            ' also changed, so its name is no longer empty after saving.
            If oNewKontakt.Name = "" Then oNewKontakt.Name = "Ø"
            .Field("KontaktName") = oNewKontakt.Name
            .Field("Bemerkung") = oNewKontakt.Bemerkung
            'TelNrN für schnellere Bearbeitung speichern
            If oNewKontakt.KontaktArt = Contact.enuKontaktArt.Telefon Or oNewKontakt.KontaktArt = Contact.enuKontaktArt.Fax _
                    Or oNewKontakt.KontaktArt = Contact.enuKontaktArt.Mobil Then

                ' Only phone, fax and mobile contacts get a value from GetNum of the contact text
                ' in TelNrN. Every other kind, e.g. e-mail, gets "-1".
                .Field("TelNrN") = GetNum(oNewKontakt.Kontakt)
            Else
                .Field("TelNrN") = "-1"
            End If
            ' AnsprechpartnerId links the contact to a contact person. DeleteKontakte(Integer)
            ' uses this column to remove all contacts of one person.
            .Field("AnsprechpartnerId") = oNewKontakt.AnsprechpartnerID
        End With
    End Sub

    ''' <summary>
    ''' Deletes one contact by id in its own transaction, and rolls back and returns False if the
    ''' statement throws.
    ''' </summary>
    Friend Function DeleteKontakt(ByVal nKontaktId As Integer) As Boolean
        ' ******************************************************************
        ' Löscht den Kontakt mit der KontaktId 'nKontaktId'
        ' -----------------------------------------------------------------
        ' Parameter: nKontaktId: Zu löschende KontaktId
        ' ******************************************************************

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()
            'Kontakte löschen
            sSQL = "DELETE FROM adrKontakte " &
                   "WHERE KontaktId = " & nKontaktId.ToString
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteKontakt = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Kontakts mit der Id '" & nKontaktId.ToString & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteKontakt = False
        End Try

    End Function

    ''' <summary>
    ''' Deletes every contact of an address in one statement. AdrNrGes is a string column, so the
    ''' value is escaped and quoted, unlike the integer ids in the other deletes. If no contact
    ''' matches, nothing is removed and the method still returns True.
    ''' </summary>
    Friend Function DeleteKontakte(ByVal sAdrNrGes As String) As Boolean
        ' ******************************************************************
        ' Löscht die Kontakte zur Adresse 'sAdrNrGes'
        ' -----------------------------------------------------------------
        ' Parameter: sAdrNrGes: Adresse, deren Kontakte gelöscht werden
        ' ******************************************************************

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()
            'Kontakte löschen
            sSQL = "DELETE FROM adrKontakte " &
                   "WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteKontakte = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen der Kontakte zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteKontakte = False
        End Try
    End Function

    ''' <summary>
    ''' Overload that deletes every contact linked to one contact person, selected by the integer
    ''' AnsprechpartnerId. Like the other deletes, it commits on success, and on an exception it
    ''' rolls back, logs and returns False.
    ''' </summary>
    Friend Function DeleteKontakte(ByVal AnsprechpartnerId As Integer) As Boolean
        ' ******************************************************************
        ' Löscht die Kontakte zum Ansprechpartner mit der Id 'AnsprechpartnerId'
        ' -----------------------------------------------------------------
        ' Parameter: AnsprechpartnerId: Zu löschender Ansprechpartner 
        ' ******************************************************************

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()
            'Kontakte löschen
            sSQL = "DELETE FROM adrKontakte " &
                   "WHERE AnsprechpartnerId = " & AnsprechpartnerId.ToString & " "
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteKontakte = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen der Kontakte zum Ansprechpartner mit der Id '" & AnsprechpartnerId.ToString & "'!", enuLogType.Full,
                     AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteKontakte = False
        End Try
    End Function

#End Region

End Class
