Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETDbConn
Imports System.Windows.Forms

Partial Friend Class clsSQL


    ''' <summary>
    ''' Looks up the adrTextRecherche rows for one search word under one full address number, so the
    ''' caller can check for an existing entry before inserting. The rows stay in
    ''' rsTextRechForInsert for the caller to read. True only means the query ran without error, not
    ''' that a row was found.
    ''' </summary>
    Friend Function QueryTextRechForInsert(ByVal sWord As String, ByVal sAdrNrGes As String) As Boolean

        Dim nError As Int16
        Dim sSQL As String

        Try
            ' The recordset object is created on first use and then reused by later calls. Each
            ' call replaces the previous result set in the same shared field.
            If rsTextRechForInsert Is Nothing Then
                rsTextRechForInsert = New clsConnRS
            End If
            ' The database is assigned again on every call, not only when the object is created,
            ' so a reused recordset always runs against the current dbAdressen.
            rsTextRechForInsert.Database = dbAdressen

            ' Both values pass through SQLReplace before they are placed inside the quoted
            ' literals. The raw values are used only in the log message.
            sSQL = "SELECT * FROM adrTextRecherche WHERE " & _
                        "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' AND " & _
                        "SuchWort = '" & SQLReplace(sWord) & "' "
            rsTextRechForInsert.SQL(sSQL, "QueryTextRechForInsert", nError, 1)

            ' A nonzero nError from the recordset wrapper counts as a failure even when no
            ' exception is thrown. Exit Function skips the True assignment below, so the result
            ' stays False.
            If nError Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen des Schlüssels zum Suchwort '" & sWord & "' in der Textrecherche zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryTextRechForInsert = False
                Exit Function
            End If

            QueryTextRechForInsert = True
        Catch ex As Exception
            ErrorLog(Err.GetException, "Fehler beim Abfragen des Schlüssels zum Suchwort '" & sWord & "' in der Textrecherche zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryTextRechForInsert = False
        End Try

    End Function

    ''' <summary>
    ''' Only the key of at most one matching row is fetched, which is enough to test whether the
    ''' word is already indexed for the address. The caller must check rsTextRechWordExists for a
    ''' row, because a True result only means the query ran.
    ''' </summary>
    Friend Function QueryTextRechWordExists(ByVal sWord As String, ByVal sAdrNrGes As String) As Boolean

        Dim nError As Int16
        Dim sSQL As String

        Try
            If rsTextRechWordExists Is Nothing Then
                rsTextRechWordExists = New clsConnRS
            End If
            rsTextRechWordExists.Database = dbAdressen

            sSQL = "SELECT TOP 1 TextRechKey FROM adrTextRecherche WHERE " & _
                        "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' AND " & _
                        "SuchWort = '" & SQLReplace(sWord) & "' "
            rsTextRechWordExists.SQL(sSQL, "QueryTextRechWordExists", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler beim Prüfen des Suchworts '" & sWord & "' in der Textrecherche zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryTextRechWordExists = False
                Exit Function
            End If

            ' Reaching this point means the query succeeded. An empty result set still returns
            ' True.
            QueryTextRechWordExists = True
        Catch ex As Exception
            ErrorLog(Err.GetException, "Fehler beim Prüfen des Suchworts '" & sWord & "' in der Textrecherche zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryTextRechWordExists = False
        End Try

    End Function

    ''' <summary>
    ''' Runs a complete SELECT statement built by the caller, unchanged, and leaves its rows in
    ''' rsTextRech. The caller is responsible for the whole statement text, including any quoting.
    ''' The procedure name passed to the wrapper is "GetTextRech", not this method's name.
    ''' </summary>
    Friend Function QueryTextRech(ByVal sSelect As String) As Boolean

        Dim nError As Int16
        Dim sSQL As String

        Try
            If rsTextRech Is Nothing Then
                rsTextRech = New clsConnRS
            End If
            rsTextRech.Database = dbAdressen

            sSQL = sSelect
            rsTextRech.SQL(sSQL, "GetTextRech", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen aus der Textrecherche!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QueryTextRech = False
                Exit Function
            End If

            QueryTextRech = True
        Catch ex As Exception
            ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen aus der Textrecherche!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QueryTextRech = False
        End Try

    End Function

    ''' <summary>
    ''' Removes the special price with the given key inside its own transaction on dbAdressen. Any
    ''' exception rolls the transaction back, logs the exception itself rather than
    ''' Err.GetException, and returns False.
    ''' </summary>
    Friend Function DeleteSonderPreis(ByVal sSonderPreisKey As String) As Boolean

        Try
            Dim sSQL As String

            ' The transaction is opened before the statement runs so that the RollBack in the
            ' Catch block has something to undo. The same Begin / Execute / Commit pattern is used
            ' by every insert, update and delete in this class.
            dbAdressen.Begintrans()

            sSQL = "DELETE FROM adrSonderPreise WHERE SonderPreisKey = '" & SQLReplace(sSonderPreisKey) & "'"
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteSonderPreis = True
        Catch ex As Exception
            ' RollBack runs before logging so the connection is left without an open transaction
            ' even if logging throws.
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Sonderpreises mit dem Schlüssel '" & sSonderPreisKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteSonderPreis = False
        End Try
    End Function


    ''' <summary>
    ''' Derives the key for a new special price, stores it on the passed object, and inserts the row
    ''' in one transaction. Because the object is passed ByRef and its key is assigned here, the
    ''' caller sees the generated SonderPreisKey after the call, even if the insert fails.
    ''' </summary>
    Friend Function InsertSonderPreis(ByRef oNewSonderPreis As SpecialPrice) As Boolean


        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            With oNewSonderPreis
                ' The key is the full address number followed directly by the article number, with
                ' no separator. For example, AdrNrGes "100" and ArtikelNr "25" give the key
                ' "10025", which QuerySonderPreis and DeleteSonderPreis later use to find the row.
                .SonderPreisKey = .AdrNrGes & .ArtikelNr
                ' SonderPreis is written without surrounding quotes, so its text must already form
                ' a valid numeric literal for the database. The other three values are written as
                ' quoted strings.
                sSQL = "INSERT INTO adrSonderPreise " & _
                        "(AdrNrGes, SonderPreisKey, SonderPreis, ArtikelNr, GueltigBis) " & _
                            "VALUES(" & _
                                    "'" & SQLReplace(.AdrNrGes) & "','" & _
                                            SQLReplace(.SonderPreisKey) & "'," & _
                                            SQLReplace(.SonderPreis) & ",'" & _
                                            SQLReplace(.ArtikelNr) & "','" & _
                                            SQLReplace(.GueltigBis) & "')"

            End With

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            InsertSonderPreis = True
        Catch ex As Exception

            dbAdressen.RollBack()
            ErrorLog(ex, "Sonderpreis mit Schlüssel '" & oNewSonderPreis.SonderPreisKey & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            InsertSonderPreis = False

        End Try
    End Function

    ''' <summary>
    ''' Changes only the price and the valid-until value of an existing special price, found by its
    ''' key. AdrNrGes and ArtikelNr stay untouched, so the key built from them at insert time still
    ''' matches the row. If the key matches no row, the statement changes nothing.
    ''' </summary>
    Friend Function UpdateSonderPreis(ByRef oNewSonderPreis As SpecialPrice) As Boolean

        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            With oNewSonderPreis
                sSQL = "UPDATE adrSonderPreise " & _
                            "SET SonderPreis = " & SQLReplace(.SonderPreis) & _
                                ", GueltigBis = '" & SQLReplace(.GueltigBis) & "' " & _
                                "WHERE SonderPreisKey = '" & SQLReplace(.SonderPreisKey) & "'"
            End With

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            UpdateSonderPreis = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Sonderpreis mit Schlüssel '" & oNewSonderPreis.SonderPreisKey & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            UpdateSonderPreis = False
        End Try
    End Function

    ''' <summary>
    ''' Loads the single special price with the given key into rsSonderPreis. The row is read from
    ''' the recordset by the caller.
    ''' </summary>
    Friend Function QuerySonderPreis(ByVal sSonderPreisKey As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderPreis Is Nothing Then
                rsSonderPreis = New clsConnRS
            End If
            rsSonderPreis.Database = dbAdressen

            ' The column list is given explicitly, so callers can rely on these five fields being
            ' present in rsSonderPreis.
            Dim sSQL As String = "SELECT AdrNrGes, SonderPreisKey, SonderPreis, ArtikelNr, GueltigBis FROM adrSonderPreise " & _
                                        "WHERE " & _
                                            "SonderPreisKey = '" & SQLReplace(sSonderPreisKey) & "' " & _
                                            "ORDER BY SonderPreisKey "
            rsSonderPreis.SQL(sSQL, "GetSonderPreis", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen des Sonderpreises zum Schlüssel '" & sSonderPreisKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderPreis = False
                Exit Function
            End If

            QuerySonderPreis = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen des Sonderpreises zum Schlüssel '" & sSonderPreisKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
        End Try
    End Function

    ''' <summary>
    ''' Loads every special price for one full address number into rsSonderPreise, sorted by key.
    ''' Because each key starts with the address number, this sorts the rows by article number text
    ''' within the address.
    ''' </summary>
    Friend Function QuerySonderPreise(ByVal sAdrNrGes As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderPreise Is Nothing Then
                rsSonderPreise = New clsConnRS
            End If
            rsSonderPreise.Database = dbAdressen

            ' With the example key scheme, an address "100" with articles "25" and "3" yields the
            ' keys "10025" and "1003". A text sort therefore places "10025" first.
            Dim sSQL As String = "SELECT AdrNrGes, SonderPreisKey, SonderPreis, " & _
                                        " ArtikelNr, GueltigBis FROM adrSonderPreise " & _
                                        "WHERE " & _
                                            "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' " & _
                                            "ORDER BY SonderPreisKey "
            rsSonderPreise.SQL(sSQL, "GetSonderPreise", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler bei Abfragen der Sonderpreise zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderPreise = False
                Exit Function
            End If

            QuerySonderPreise = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler bei Abfragen der Sonderpreise zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
        End Try
    End Function

    ''' <summary>
    ''' Finds the key of the special price for an address and article combination, leaving the
    ''' result in rsSonderPreisKey. A caller can use it to decide between UpdateSonderPreis and
    ''' InsertSonderPreis.
    ''' </summary>
    Friend Function QuerySonderPreisKey(ByVal sAdrNrGes As String, ByVal sArtikelNr As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderPreisKey Is Nothing Then
                rsSonderPreisKey = New clsConnRS
            End If
            rsSonderPreisKey.Database = dbAdressen

            Dim sSQL As String = "SELECT SonderPreisKey FROM adrSonderPreise " & _
                                        "WHERE " & _
                                            "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' AND " &
                                            "ArtikelNr = '" & SQLReplace(sArtikelNr) & "' " & _
                                            "ORDER BY SonderPreisKey "
            rsSonderPreisKey.SQL(sSQL, "GetSonderPreisKey", nError, 1)

            If nError Then
                ' The log text joins address and article number, which matches the key format that
                ' InsertSonderPreis produces.
                ErrorLog(Err.GetException, "Fehler bei Abfragen des Schlüssels zum Sonderpreis '" & sAdrNrGes & sArtikelNr & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderPreisKey = False
                Exit Function
            End If

            QuerySonderPreisKey = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler bei Abfragen des Schlüssels zum Sonderpreis '" & sAdrNrGes & sArtikelNr & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QuerySonderPreisKey = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one special factor by its key in its own transaction. Any exception rolls back,
    ''' logs, and returns False.
    ''' </summary>
    Friend Function DeleteSonderFaktor(ByVal sSonderFaktorKey As String) As Boolean

        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            sSQL = "DELETE FROM adrSonderFaktoren WHERE SonderFaktorKey = '" & SQLReplace(sSonderFaktorKey) & "'"
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteSonderFaktor = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des SonderFaktors mit dem Schlüssel '" & sSonderFaktorKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteSonderFaktor = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes all special factors of one address with a single statement. Because it runs in one
    ''' transaction, a failure leaves every factor of that address in place.
    ''' </summary>
    Friend Function DeleteSonderFaktorAdress(ByVal sAdrNrGes As String) As Boolean

        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            sSQL = "DELETE FROM adrSonderFaktoren WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteSonderFaktorAdress = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen der Sonderfaktoren zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteSonderFaktorAdress = False
        End Try
    End Function


    ''' <summary>
    ''' Builds the key for a new special factor, stores it on the passed object, and inserts the row
    ''' in one transaction. As with InsertSonderPreis, the ByRef object carries the generated key
    ''' back to the caller.
    ''' </summary>
    Friend Function InsertSonderFaktor(ByRef oNewSonderFaktor As SpecialFactor) As Boolean


        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            With oNewSonderFaktor
                ' Unlike special price keys, this key puts an underscore between address number
                ' and cost type. For example, AdrNrGes "100" and KostenArt 3 give "100_3".
                .SonderFaktorKey = .AdrNrGes & "_" & .KostenArt
                ' KostenArt, Material and Lohn are written unquoted through ToString, and
                ' SonderFaktor is written unquoted after SQLReplace. All four must therefore
                ' render as literals the database accepts for their columns.
                sSQL = "INSERT INTO adrSonderFaktoren " & _
                        "(AdrNrGes, SonderFaktorKey, SonderFaktor, KostenArt, Material, Lohn) " & _
                            "VALUES(" & _
                                    "'" & SQLReplace(.AdrNrGes) & "','" & _
                                            SQLReplace(.SonderFaktorKey) & "'," & _
                                            SQLReplace(.SonderFaktor) & "," & _
                                            .KostenArt.ToString & "," & _
                                            .Material.ToString & "," & _
                                            .Lohn.ToString & ")"

            End With

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            InsertSonderFaktor = True
        Catch ex As Exception

            dbAdressen.RollBack()
            ErrorLog(ex, "SonderFaktor mit Schlüssel '" & oNewSonderFaktor.SonderFaktorKey & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            InsertSonderFaktor = False

        End Try
    End Function

    ''' <summary>
    ''' Updates factor, Material and Lohn of an existing special factor by key. AdrNrGes and
    ''' KostenArt are not changed, so the key derived from them at insert time remains consistent
    ''' with the row.
    ''' </summary>
    Friend Function UpdateSonderFaktor(ByRef oNewSonderFaktor As SpecialFactor) As Boolean

        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            With oNewSonderFaktor
                sSQL = "UPDATE adrSonderFaktoren " & _
                            "SET SonderFaktor = " & SQLReplace(.SonderFaktor) & _
                                ", Material = " & _
                                        .Material.ToString & ", Lohn = " & _
                                        .Lohn.ToString & " WHERE " & _
                                        "SonderFaktorKey = '" & SQLReplace(.SonderFaktorKey) & "'"
            End With

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            UpdateSonderFaktor = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "SonderFaktor mit Schlüssel '" & oNewSonderFaktor.SonderFaktorKey & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            UpdateSonderFaktor = False
        End Try
    End Function

    ''' <summary>
    ''' Loads one special factor by key into rsSonderFaktor with all six columns. Callers read the
    ''' row from the recordset.
    ''' </summary>
    Friend Function QuerySonderFaktor(ByVal sSonderFaktorKey As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderFaktor Is Nothing Then
                rsSonderFaktor = New clsConnRS
            End If
            rsSonderFaktor.Database = dbAdressen

            Dim sSQL As String = "SELECT AdrNrGes, SonderFaktorKey, SonderFaktor, " &
                                        " KostenArt, Material, Lohn FROM adrSonderFaktoren " & _
                                        "WHERE " & _
                                            "SonderFaktorKey = '" & SQLReplace(sSonderFaktorKey) & "' " & _
                                            "ORDER BY SonderFaktorKey "
            rsSonderFaktor.SQL(sSQL, "GetSonderFaktor", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen des SonderFaktors zum Schlüssel '" & sSonderFaktorKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderFaktor = False
                Exit Function
            End If

            QuerySonderFaktor = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen des SonderFaktors zum Schlüssel '" & sSonderFaktorKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QuerySonderFaktor = False
        End Try
    End Function

    ''' <summary>
    ''' Loads all special factors of one address into rsSonderFaktoren, ordered by key. Since the
    ''' key is "address_costtype", this orders the rows by the cost type text within the address.
    ''' </summary>
    Friend Function QuerySonderFaktoren(ByVal sAdrNrGes As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderFaktoren Is Nothing Then
                rsSonderFaktoren = New clsConnRS
            End If
            rsSonderFaktoren.Database = dbAdressen

            Dim sSQL As String = "SELECT AdrNrGes, SonderFaktorKey, SonderFaktor, " &
                                        " KostenArt, Material, Lohn FROM adrSonderFaktoren " & _
                                        "WHERE " & _
                                            "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' " & _
                                            "ORDER BY SonderFaktorKey "
            rsSonderFaktoren.SQL(sSQL, "GetSonderFaktoren", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler bei Abfragen der SonderFaktoren zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderFaktoren = False
                Exit Function
            End If

            QuerySonderFaktoren = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler bei Abfragen der SonderFaktoren zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QuerySonderFaktoren = False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the key of the factor for an address and cost type, leaving the result in
    ''' rsSonderFaktorKey. It returns True on a successful query even when no row matches, so the
    ''' caller must check the recordset.
    ''' </summary>
    Friend Function QuerySonderFaktorKey(ByVal sAdrNrGes As String, ByVal sKostenArt As String) As Boolean

        Dim nError As Int16

        Try

            If rsSonderFaktorKey Is Nothing Then
                rsSonderFaktorKey = New clsConnRS
            End If
            rsSonderFaktorKey.Database = dbAdressen

            Dim sSQL As String = "SELECT SonderFaktorKey FROM adrSonderFaktoren " & _
                                        "WHERE " & _
                                            "AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' AND " &
                                            "KostenArt = '" & SQLReplace(sKostenArt) & "' " & _
                                            "ORDER BY SonderFaktorKey "
            rsSonderFaktorKey.SQL(sSQL, "GetSonderFaktorKey", nError, 1)

            If nError Then
                ErrorLog(Err.GetException, "Fehler bei Abfragen des Schlüssels zum SonderFaktor '" & sAdrNrGes & sKostenArt & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                QuerySonderFaktorKey = False
                Exit Function
            End If

            QuerySonderFaktorKey = True
        Catch ex As Exception
            ErrorLog(ex, "Fehler bei Abfragen des Schlüssels zum SonderFaktor '" & sAdrNrGes & sKostenArt & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            QuerySonderFaktorKey = False
        End Try
    End Function

    ''' <summary>
    ''' Deletes one discount row from adrRabatte by its key in a single transaction. On error it
    ''' rolls back, logs, and returns False.
    ''' </summary>
    Friend Function DeleteRabatt(ByVal sRabattKey As String) As Boolean

        Try
            Dim sSQL As String

            dbAdressen.Begintrans()

            sSQL = "DELETE FROM adrRabatte WHERE RabattKey = '" & SQLReplace(sRabattKey) & "'"
            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            DeleteRabatt = True
        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Rabatts mit dem Schlüssel '" & sRabattKey & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Warning, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            DeleteRabatt = False
        End Try
    End Function


End Class
