Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETDbConn

Partial Friend Class clsSQL

#Region " Klassenvariablen (Objekte)"

#End Region

    ''' <summary>
    ''' Reads, changes and deletes rows of adrAdressen through the shared connection dbAdressen,
    ''' which dbOpenGrunddaten must have opened first. Each write method wraps a single statement in
    ''' a transaction, rolls it back on any exception, logs, and returns False. Each query method
    ''' builds a SELECT, runs it into one of three reused recordsets (rsAdresse for a single
    ''' address, rsAdressen for lists, rsAdressenCount for counts), and leaves the rows there for
    ''' the caller. The next query on the same recordset replaces them. Failures arrive either as a
    ''' nonzero error flag or as an exception, and both are logged and give False.
    ''' </summary>
    Friend Function UpdateAdressHauptKontakte(ByVal sAdrNrGes As String, ByVal nKontakt1Id As Integer, ByVal nKontakt2Id As Integer, ByVal nKontakt3Id As Integer) As Boolean

        Try
            ' The three contact ids are written together in one UPDATE, so either all three change
            ' or none. True also comes back when no row has this AdrNrGes.
            dbAdressen.Begintrans()
            dbAdressen.ExecuteSQL("UPDATE adrAdressen SET Kontakt1 = " & nKontakt1Id.ToString & ", Kontakt2 = " & nKontakt2Id.ToString & ", Kontakt3 = " & nKontakt3Id.ToString & " WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'", Nothing)
            dbAdressen.CommitTrans()

            UpdateAdressHauptKontakte = True

        Catch ex As Exception
            dbAdressen.RollBack()

            ErrorLog(ex, "Die Hauptkontakte zur Adresse '" & sAdrNrGes & "' konnten nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            UpdateAdressHauptKontakte = False
        End Try

    End Function

    ''' <summary>
    ''' Removes only the adrAdressen row. Rows in adrAdressVerteiler for the same address are not
    ''' touched here and are removed through DeleteAdressVerteiler. The result is True even if no
    ''' row matched.
    ''' </summary>
    Friend Function DeleteAdresse(ByVal sAdrNrGes As String) As Boolean

        Try
            dbAdressen.Begintrans()
            dbAdressen.ExecuteSQL("DELETE FROM adrAdressen WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'", Nothing)
            dbAdressen.CommitTrans()

            DeleteAdresse = True

        Catch ex As Exception
            dbAdressen.RollBack()

            ErrorLog(ex, "Fehler beim Löschen der Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            DeleteAdresse = False
        End Try

    End Function

    ''' <summary>
    ''' Loads one address into rsAdresse, with the columns and joined tables chosen by AdressRange
    ''' through GetFields and GetTables.
    ''' </summary>
    Friend Function QueryAdresse(ByVal sAdrNrGes As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdresse Is Nothing Then rsAdresse = New clsConnRS
            rsAdresse.Database = dbAdressen

            ' No space is added between the field list and FROM, or between the table list and the
            ' WHERE appended below. The separating blanks must therefore come from the text that
            ' GetFields and GetTables return.
            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange)
            ' The key column depends on both the service setting and the range. With
            ' AllgemeineAdressFelderVerwenden on and, for example, AddressFull, the filter is on
            ' grdAdressen.AdrNrGes. With AddressInsertUpdate, or with the setting off, it is
            ' always adrAdressen.AdrNrGes.
            If AddressService.AllgemeineAdressFelderVerwenden And AdressRange <> Adressen.enuAddressRange.AddressInsertUpdate Then
                sSQL &= "WHERE grdAdressen.AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            Else
                sSQL &= "WHERE adrAdressen.AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            End If
            ' The finished text goes through FormatiereAbfrageDatenbankübergreifend together with
            ' the target recordset before it runs. The print and distribution-list queries below
            ' skip this step and run their text as built.
            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdresse, sSQL)

            rsAdresse.SQL(sSQL, "GetAdresse", nError, 1)
            ' As with every query here, the flag is tested before the result is used. rsAdresse
            ' may still hold a partial or earlier result after a failure, so callers should act
            ' only on True.
            If nError Then

                ErrorLog(Err.GetException, "Fehler bim Abfragen der Adressdaten zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdresse = False
                Exit Function
            End If

            QueryAdresse = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler bim Abfragen der Adressdaten zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdresse = False
        End Try

    End Function

    ''' <summary>
    ''' Like QueryAdresse, but it always reads from grdAdressen, whatever the service setting or
    ''' range.
    ''' </summary>
    Friend Function QueryAdresseAllgemeineAdressfelder(ByVal sAdrNrGes As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdresse Is Nothing Then rsAdresse = New clsConnRS
            rsAdresse.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange)
            sSQL &= "WHERE grdAdressen.AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            ' Every occurrence of adrAdressen in the whole statement is rewritten, including the
            ' field list and the table list from GetTables. For example, adrAdressen.AdrNrA
            ' becomes grdAdressen.AdrNrA. String.Replace here is case-sensitive, so only that
            ' exact spelling is changed.
            sSQL = sSQL.Replace("adrAdressen", "grdAdressen")

            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdresse, sSQL)
            ' Uses the same recordset and the same name, GetAdresse, as QueryAdresse. Whichever of
            ' the two ran last determines what rsAdresse holds.
            rsAdresse.SQL(sSQL, "GetAdresse", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler bim Abfragen der Adressdaten zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdresseAllgemeineAdressfelder = False
                Exit Function
            End If

            QueryAdresseAllgemeineAdressfelder = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler bim Abfragen der Adressdaten zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdresseAllgemeineAdressfelder = False
        End Try

    End Function

    ''' <summary>
    ''' Loads every address with no filter, sorted by AdrNrA and then AdrNrN. These sort columns are
    ''' not qualified by a table, so they must be unambiguous across the tables that GetTables joins
    ''' for this range.
    ''' </summary>
    Friend Function QueryAdressen(ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange)
            sSQL &= "ORDER BY AdrNrA, AdrNrN"

            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdressen, sSQL)
            rsAdressen.SQL(sSQL, "GetAdressenAll", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen aller Adressen!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressen = False
                Exit Function
            End If

            QueryAdressen = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen aller Adressen!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressen = False
        End Try

    End Function

    ''' <summary>
    ''' Prefix search on the full address number: a value of AB loads every address whose AdrNrGes
    ''' starts with AB. An empty value leaves only the % wildcard and loads every row with a
    ''' non-null AdrNrGes.
    ''' </summary>
    Friend Function QueryAdressen(ByVal sAdrNrA As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange)
            sSQL &= "WHERE adrAdressen.AdrNrGes LIKE '" & sAdrNrA & "%' ORDER BY adrAdressen.AdrNrA, adrAdressen.AdrNrN"

            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdressen, sSQL)
            rsAdressen.SQL(sSQL, "GetAdressen", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adresse(n) zum Adresskürzel '" & sAdrNrA & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressen = False
                Exit Function
            End If

            QueryAdressen = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adresse(n) zum Adresskürzel '" & sAdrNrA & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressen = False
        End Try

    End Function

    ''' <summary>
    ''' Both bounds are inclusive and are compared as strings, not as numbers. With start A and end
    ''' B, an AdrNrGes of exactly B is included, but B1 sorts after B and is left out. To get every
    ''' number that begins with B, the end value has to sort above all of them.
    ''' </summary>
    Friend Function QueryAdressen(ByVal sAdrNrAStart As String, ByVal sAdrNrAEnd As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange)
            sSQL &= "WHERE adrAdressen.AdrNrGes >= '" & SQLReplace(sAdrNrAStart) & "' AND adrAdressen.AdrNrGes <= '" & SQLReplace(sAdrNrAEnd) & "' ORDER BY adrAdressen.AdrNrA, adrAdressen.AdrNrN"

            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdressen, sSQL)
            rsAdressen.SQL(sSQL, "GetAdressenFromTo", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen von Adresskürzel '" & sAdrNrAStart & "' bis '" & sAdrNrAEnd & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressen = False
                Exit Function
            End If

            QueryAdressen = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adressen von Adresskürzel '" & sAdrNrAStart & "' bis '" & sAdrNrAEnd & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressen = False
        End Try

    End Function

    ''' <summary>
    ''' sWhere is placed directly after the table list, so it must bring its own WHERE keyword and
    ''' leading blank. An empty string loads all addresses in the fixed sort order.
    ''' </summary>
    Friend Function QueryAdressenWhere(ByVal sWhere As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(AdressRange) & sWhere & " ORDER BY adrAdressen.AdrNrA, adrAdressen.AdrNrN "

            sSQL = FormatiereAbfrageDatenbankübergreifend(rsAdressen, sSQL)
            rsAdressen.SQL(sSQL, "GetAdressenWhere", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen zu den Suchkriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenWhere = False
                Exit Function
            End If

            QueryAdressenWhere = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adressen zu den Suchkriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenWhere = False
        End Try

    End Function

    ''' <summary>
    ''' The columns follow AdressRange, but the tables are always those of AddressFull. The field
    ''' list therefore has to be one that the full join can satisfy. Filter and sort come entirely
    ''' from the caller, and an empty sOrderBy leaves the row order to the database.
    ''' </summary>
    Friend Function QueryAdressen2Print(ByVal sWhere As String, ByVal sOrderBy As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(Adressen.enuAddressRange.AddressFull) & sWhere & " " & sOrderBy
            rsAdressen.SQL(sSQL, "GetAdressen2Print", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen zu den Kriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressen2Print = False
                Exit Function
            End If

            QueryAdressen2Print = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adressen zu den Kriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressen2Print = False
        End Try

    End Function

    ''' <summary>
    ''' The inner RIGHT JOIN keeps every adrAdressVerteiler row even when its list id has no
    ''' adrVerteiler row. The outer LEFT JOIN then keeps addresses that are in no list. An address
    ''' in three lists comes back as three rows, and an address in none comes back once, with null
    ''' list columns.
    ''' </summary>
    Friend Function QueryAdressen2PrintVerteiler(ByVal sWhere As String, ByVal sOrderBy As String, ByVal AdressRange As Adressen.enuAddressRange) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            Dim sSQL As String = "SELECT " & GetFields(AdressRange) & "FROM " & GetTables(Adressen.enuAddressRange.AddressFull) & _
                                 "LEFT JOIN (adrVerteiler RIGHT JOIN adrAdressVerteiler ON adrVerteiler.VerteilerId = adrAdressVerteiler.VerteilerId) " & _
                                 "ON adrAdressen.AdrNrGes = adrAdressVerteiler.AdrNrGes " & sWhere & " " & sOrderBy
            rsAdressen.SQL(sSQL, "GetAdressen2PrintVerteiler", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen zu den Kriterien (incl. Verteiler)!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressen2PrintVerteiler = False
                Exit Function
            End If

            QueryAdressen2PrintVerteiler = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adressen zu den Kriterien (incl. Verteiler)!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressen2PrintVerteiler = False
        End Try

    End Function

    ''' <summary>
    ''' The join condition already occupies WHERE, so sWhere must start with AND (or be empty). The
    ''' text gets no space before the sort column. sOrderField is prefixed with the alias adr, so it
    ''' must name a column of adrAdressen. As with the print query above, an address appears once
    ''' for each distribution list it is in.
    ''' </summary>
    Friend Function QueryAdressenVerteilerWhere(ByVal sWhere As String, ByVal sOrderField As String) As Boolean

        Dim nError As Short

        Try
            If rsAdressen Is Nothing Then rsAdressen = New clsConnRS
            rsAdressen.Database = dbAdressen

            ' The field list comes from GetFields(AddressFull), while the FROM clause names only
            ' the aliases adr and vert. The field names it returns must therefore resolve against
            ' these two tables.
            Dim sSQL As String = "SELECT " & GetFields(Adressen.enuAddressRange.AddressFull) & " FROM adrAdressen adr, adrAdressVerteiler vert " & _
                                 "WHERE adr.AdrNrGes = vert.AdrNrGes " & sWhere & " " & _
                                 "ORDER BY adr." & sOrderField
            rsAdressen.SQL(sSQL, "GetAdressenVerteilerWhere", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Adressen zu den Auswahlkriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenVerteilerWhere = False
                Exit Function
            End If

            QueryAdressenVerteilerWhere = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Adressen zu den Auswahlkriterien!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenVerteilerWhere = False
        End Try

    End Function

    ''' <summary>
    ''' Each count query leaves exactly one row in rsAdressenCount, with the number in column Anz.
    ''' Every count method overwrites the previous one, so a caller must read Anz before issuing the
    ''' next count.
    ''' </summary>
    Friend Function QueryAdressenCountAnrede(ByVal nAnredeId As Integer) As Boolean

        Dim nError As Short

        Try
            If rsAdressenCount Is Nothing Then rsAdressenCount = New clsConnRS
            rsAdressenCount.Database = dbAdressen

            ' The id is turned into text by implicit conversion under Option Strict Off. For an
            ' integer this gives the same digits as ToString.
            Dim sSQL As String = "SELECT COUNT(AdrNrGes) AS Anz FROM adrAdressen WHERE Anrede = " & nAnredeId
            rsAdressenCount.SQL(sSQL, "GetAdressenCountAnrede", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Anzahl der Adressen zur AnredeId '" & nAnredeId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenCountAnrede = False
                Exit Function
            End If

            QueryAdressenCountAnrede = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Anzahl der Adressen zur AnredeId '" & nAnredeId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenCountAnrede = False
        End Try

    End Function

    Friend Function QueryAdressenCountBriefAnrede(ByVal nBriefAnredeId As Integer) As Boolean

        Dim nError As Short

        Try
            If rsAdressenCount Is Nothing Then rsAdressenCount = New clsConnRS
            rsAdressenCount.Database = dbAdressen

            Dim sSQL As String = "SELECT COUNT(AdrNrGes) AS Anz FROM adrAdressen WHERE BriefAnrede = " & nBriefAnredeId
            rsAdressenCount.SQL(sSQL, "GetAdressenCountBriefAnrede", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Anzahl der Adressen zur BriefanredeId '" & nBriefAnredeId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenCountBriefAnrede = False
                Exit Function
            End If

            QueryAdressenCountBriefAnrede = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Anzahl der Adressen zur BriefanredeId '" & nBriefAnredeId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenCountBriefAnrede = False
        End Try

    End Function

    Friend Function QueryAdressenCountOrt(ByVal nOrtId As Integer) As Boolean

        Dim nError As Short

        Try
            If rsAdressenCount Is Nothing Then rsAdressenCount = New clsConnRS
            rsAdressenCount.Database = dbAdressen

            ' An address is counted once if either its Ort or its postbox Ort uses the id. A row
            ' where both columns hold the same id still counts as one, because COUNT works per
            ' row.
            Dim sSQL As String = "SELECT COUNT(AdrNrGes) AS Anz FROM adrAdressen WHERE Ort = " & nOrtId.ToString & " OR OrtPstf = " & nOrtId.ToString
            rsAdressenCount.SQL(sSQL, "GetAdressenCountOrt", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Anzahl der Adressen zur OrtId '" & nOrtId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenCountOrt = False
                Exit Function
            End If

            QueryAdressenCountOrt = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Anzahl der Adressen zur OrtId '" & nOrtId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenCountOrt = False
        End Try

    End Function

    Friend Function QueryAdressenCountSelekt(ByVal nSelektId As Integer, ByVal nSelektIndex As Integer) As Boolean

        Dim nError As Short

        Try
            If rsAdressenCount Is Nothing Then rsAdressenCount = New clsConnRS
            rsAdressenCount.Database = dbAdressen

            Dim sSQL As String = "SELECT COUNT(AdrNrGes) AS Anz FROM adrAdressen "
            ' Only index 1 or 2 adds a filter. Any other value, for example 3, leaves the
            ' statement without a WHERE, so it counts every address and nSelektId is ignored.
            If nSelektIndex = 1 Then
                sSQL &= "WHERE Selekt1 = " & nSelektId.ToString
            ElseIf nSelektIndex = 2 Then
                sSQL &= "WHERE Selekt2 = " & nSelektId.ToString
            End If

            rsAdressenCount.SQL(sSQL, "GetAdressenCountSelekt", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Anzahl der Adressen zur SelektId '" & nSelektId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenCountSelekt = False
                Exit Function
            End If

            QueryAdressenCountSelekt = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Anzahl der Adressen zur SelektId '" & nSelektId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenCountSelekt = False
        End Try

    End Function

    ''' <summary>
    ''' Counts the addresses whose Bank column holds this id, using the same one-row Anz result as
    ''' the other count methods.
    ''' </summary>
    Friend Function QueryAdressenCountBank(ByVal nBankId As Integer) As Boolean

        Dim nError As Short

        Try
            If rsAdressenCount Is Nothing Then rsAdressenCount = New clsConnRS
            rsAdressenCount.Database = dbAdressen

            Dim sSQL As String = "SELECT COUNT(AdrNrGes) AS Anz FROM adrAdressen WHERE Bank = " & nBankId.ToString
            rsAdressenCount.SQL(sSQL, "GetAdressenCountBank", nError, 1)
            If nError Then

                ErrorLog(Err.GetException, "Fehler beim Abfragen der Anzahl der Adressen zur BankId '" & nBankId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                         MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

                QueryAdressenCountBank = False
                Exit Function
            End If

            QueryAdressenCountBank = True

        Catch ex As Exception

            ErrorLog(ex, "Fehler beim Abfragen der Anzahl der Adressen zur BankId '" & nBankId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, _
                     MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)

            QueryAdressenCountBank = False
        End Try

    End Function

End Class
