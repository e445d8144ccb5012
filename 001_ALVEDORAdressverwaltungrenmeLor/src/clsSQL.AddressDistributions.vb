' Reads, inserts and deletes the rows of table adrAdressVerteiler, each of which links an address
' number (AdrNrGes) to a distributor id (VerteilerId). Every method runs against the shared
' connection dbAdressen. The other methods use that connection without creating it, so it has to
' be set first, for example by dbOpenGrunddaten. Delete and insert wrap their single statement in
' a transaction and roll it back on any exception. The query overloads load their result into the
' shared recordset rsAdressVerteiler, where the caller reads it after a True return. Every failure
' is logged through ErrorLog and reported as False rather than rethrown.
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETBasics
Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit

Partial Friend Class clsSQL

    Friend Enum enuOperator
        opEquals
        opLike
    End Enum

#Region "Generic Section"

#Region "Delete"

    ''' <summary>
    ''' Only the row matching both the address and the distributor is removed. Success means only
    ''' that no exception was thrown, because the number of affected rows is not checked.
    ''' </summary>
    Friend Function DeleteAdressVerteiler(ByVal sAdrNrGes As String, ByVal nVerteilerId As Integer) As Boolean
        Dim sSQL As String

        Try

            dbAdressen.Begintrans()

            ' The string key goes through SQLReplace inside quotes. The integer id is appended
            ' unquoted, since ToString of an Integer yields only digits and an optional minus
            ' sign.
            sSQL = "DELETE FROM adrAdressVerteiler" & " WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"
            sSQL &= " AND VerteilerId = " & nVerteilerId.ToString

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            Return True

        Catch ex As Exception
            ' This undoes the transaction opened above, so a failed statement leaves no partial
            ' change behind.
            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Adressverteilers zur Adresse '" & sAdrNrGes & "' mit der Id '" & nVerteilerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

#End Region

#Region "Insert"

    ''' <summary>
    ''' Only the first entry of Verteiler is written. For example, with two entries only
    ''' Verteiler(0).VerteilerID ends up in the row. An empty Verteiler collection throws at the
    ''' indexing, which is caught, rolled back and logged.
    ''' </summary>
    Friend Function InsertAdressVerteiler(ByRef oNewAdressVerteiler As AdressVerteiler) As Boolean
        Dim sSQL As String
        Dim sVerteiler As String = ""

        Try
            dbAdressen.Begintrans()

            With oNewAdressVerteiler
                ' sVerteiler is filled before the SQL is built so the error message can name the
                ' distributor. If reading Verteiler(0) itself fails, the message shows an empty
                ' name.
                sVerteiler = .Verteiler(0).Verteiler
                sSQL = _
                "INSERT INTO adrAdressVerteiler ( " & _
                "AdressVerteilerKey, VerteilerId, AdrNrGes)" & _
                " VALUES(" & _
                "'" & SQLReplace(.AdressVerteilerKey) & "'," & _
                .Verteiler(0).VerteilerID.ToString & ",'" & SQLReplace(.AdrNrGes) & "')"
            End With

            dbAdressen.ExecuteSQL(sSQL, Nothing)

            dbAdressen.CommitTrans()

            Return True

        Catch ex As Exception
            dbAdressen.RollBack()
            ErrorLog(ex, "Der AdressVerteiler '" & sVerteiler & " konnte nicht zur Adresse '" & oNewAdressVerteiler.AdrNrGes & "' gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' This overload returns every distributor link of one address. The rows are left in
    ''' rsAdressVerteiler and not returned directly.
    ''' </summary>
    Friend Function QueryAdressVerteiler(ByVal sAdrNrGes As String) As Boolean
        Dim nErl As Short
        Dim sSQL As String

        Try
            ' The recordset is created once and then reused by all three query overloads.
            ' Rebinding it to dbAdressen on every call keeps it pointed at the current connection
            ' object.
            If rsAdressVerteiler Is Nothing Then
                rsAdressVerteiler = New clsConnRS
            End If
            rsAdressVerteiler.Database = dbAdressen

            sSQL = "SELECT AdressVerteilerKey, VerteilerId, AdrNrGes FROM adrAdressVerteiler WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"

            rsAdressVerteiler.SQL(sSQL, "GetAdressVerteiler", nErl, 1)

            ' nErl is set by clsConnRS.SQL instead of an exception being thrown, so any nonzero
            ' value counts as failure. Err.GetException supplies whatever error information is
            ' current.
            If nErl Then
                ErrorLog(Err.GetException(), "Fehler beim Abfragen der Adressverteiler zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Adressverteiler zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Filtering by distributor alone can return rows for many addresses, up to all addresses
    ''' linked to that distributor.
    ''' </summary>
    Friend Function QueryAdressVerteiler(ByVal nVerteilerId As Integer) As Boolean
        Dim nErl As Short
        Dim sSQL As String

        Try
            If rsAdressVerteiler Is Nothing Then
                rsAdressVerteiler = New clsConnRS
            End If

            rsAdressVerteiler.Database = dbAdressen

            sSQL = "SELECT AdressVerteilerKey, VerteilerID, AdrNrGes FROM adrAdressVerteiler WHERE VerteilerId = " & nVerteilerId.ToString

            rsAdressVerteiler.SQL(sSQL, "GetAdressVerteilerById", nErl, 1)

            If nErl Then
                ErrorLog(Err.GetException(), "Fehler beim Abfragen des Adressverteilers zum Verteiler mit der Id '" & nVerteilerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen des Adressverteilers zum Verteiler mit der Id '" & nVerteilerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Filtering by both keys narrows the result to a single address–distributor pairing. A caller
    ''' can use this to check whether that link already exists.
    ''' </summary>
    Friend Function QueryAdressVerteiler(ByVal sAdrNrGes As String, ByVal nVerteilerId As Integer) As Boolean
        Dim nErl As Short
        Dim sSQL As String

        Try
            If rsAdressVerteiler Is Nothing Then
                rsAdressVerteiler = New clsConnRS
            End If
            rsAdressVerteiler.Database = dbAdressen

            sSQL = "SELECT AdressVerteilerKey, VerteilerID, AdrNrGes FROM adrAdressVerteiler WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' " & _
                                           " AND VerteilerId = " & nVerteilerId.ToString

            rsAdressVerteiler.SQL(sSQL, "GetAdressVerteilerByIdAndAdrNrGes", nErl, 1)

            If nErl Then
                ErrorLog(Err.GetException(), "Fehler beim Abfragen des Adressverteilers zur Adresse '" & sAdrNrGes & "' und zum Verteiler mit der Id '" & nVerteilerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen des Adressverteilers zur Adresse '" & sAdrNrGes & "' und zum Verteiler mit der Id '" & nVerteilerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The connection object is created only if missing, so repeated calls reopen the same object.
    ''' The path comes from GetDBPfad for the Grunddaten database kind.
    ''' </summary>
    Friend Function dbOpenGrunddaten() As Boolean
        Dim nDBState As Short

        Try
            If dbAdressen Is Nothing Then
                dbAdressen = New clsConnDB
            End If

            dbAdressen.OpenDatabase(AddressService.oFilePath.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.Grunddaten), nDBState, False, "", "")

            ' A nonzero nDBState from OpenDatabase means the open failed, and it is treated as an
            ' error even though no exception was raised.
            If nDBState Then
                ErrorLog(Err.GetException(), "Fehler beim Öffnen der Grunddatenbank!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Öffnen der Grunddatenbank!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try
    End Function

#End Region

#End Region

End Class
