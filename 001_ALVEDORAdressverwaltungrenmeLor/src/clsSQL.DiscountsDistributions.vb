' Gives the address database read and write access to discounts, a per-address general allowance,
' payment conditions and distributors. Each write opens a transaction on dbAdressen, runs one SQL
' statement, and commits; any exception rolls it back, is logged through modErrorLog.ErrorLog and
' returns False. Each query creates its clsConnRS field on first use, binds it to dbAdressen and
' runs a SELECT, so callers read the rows from that field after a True result. A non-zero return
' code from the recordset is logged and also returns False, as is any exception.
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis
Imports System.Windows.Forms

Partial Friend Class clsSQL

#Region "Rabatte"

    ''' <summary>
    ''' Stores a new discount row and returns True on commit. The key is computed here and written
    ''' back into the ByRef object, so the caller holds the stored RabattKey afterwards and can pass
    ''' it to UpdateRabatt or QueryRabatt.
    ''' </summary>
    Friend Function InsertRabatt(ByRef oNewRabatt As Discount) As Boolean

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()

            With oNewRabatt

                ' The key is the plain concatenation of address, catalogue and group with no
                ' separator, for example "100" & "K1" & "A" gives "100K1A".
                .RabattKey = .AdrNrGes & .Katalog & .RabattGruppe

                ' Rabatt goes in without quotes, so it lands in the column as a numeric literal,
                ' while the four text values are quoted and passed through SQLReplace.
                sSQL = "INSERT INTO adrRabatte (AdrNrGes, RabattKey, Rabatt, RabattGruppe, Katalog)" & _
                    " VALUES('" & SQLReplace(.AdrNrGes) & _
                            "','" & SQLReplace(.RabattKey) & _
                            "'," & SQLReplace(.Rabatt) & _
                              ",'" & SQLReplace(.RabattGruppe) & _
                            "','" & SQLReplace(.Katalog) & "')"

            End With

            ' The statement runs inside the transaction opened above, so a failure here reaches
            ' the Catch while the transaction is still open and can be rolled back.
            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()

            InsertRabatt = True

        Catch ex As Exception

            ' Undoes the open transaction, so a failed insert leaves adrRabatte unchanged.
            dbAdressen.RollBack()

            ' The message carries the key computed above, so the log names the row that could not
            ' be saved.
            modErrorLog.ErrorLog(ex, "Rabatt mit Schlüssel '" & oNewRabatt.RabattKey & "' konnte nicht gespeichert werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

            InsertRabatt = False

        End Try

    End Function

    ''' <summary>
    ''' Changes only the Rabatt value of the row whose RabattKey matches. Address, catalogue and
    ''' group in the object are ignored, so the key must already be set, as InsertRabatt does.
    ''' </summary>
    Friend Function UpdateRabatt(ByRef oNewRabatt As Discount) As Boolean

        Dim sSQL As String

        Try

            dbAdressen.Begintrans()

            With oNewRabatt

                ' The key is matched exactly, and it is the only condition on the row.
                sSQL = "UPDATE adrRabatte SET Rabatt = " & SQLReplace(.Rabatt) & " WHERE RabattKey = '" & SQLReplace(.RabattKey) & "'"

            End With

            dbAdressen.ExecuteSQL(sSQL)

            dbAdressen.CommitTrans()

            UpdateRabatt = True

        Catch ex As Exception

            dbAdressen.RollBack()

            modErrorLog.ErrorLog(ex, "Rabatt mit Schlüssel '" & oNewRabatt.RabattKey & "' konnte nicht geändert werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

            UpdateRabatt = False

        End Try

    End Function

    ''' <summary>
    ''' Loads the discount row for one exact RabattKey into rsRabatt. The overload below fills the
    ''' same rsRabatt field, selected by address and group instead.
    ''' </summary>
    Friend Function QueryRabatt(ByVal sRabattKey As String) As Boolean

        Dim sSQL As String
        Dim nRet As Short

        Try

            ' The recordset is created only once and then reused, but Database is assigned again
            ' on every call.
            If rsRabatt Is Nothing Then rsRabatt = New clsConnRS
            rsRabatt.Database = dbAdressen

            sSQL = "SELECT AdrNrGes, RabattKey, Rabatt, " & _
                    " RabattGruppe, Katalog FROM adrRabatte WHERE RabattKey = '" & SQLReplace(sRabattKey) & "' ORDER BY RabattKey "

            ' nRet receives the recordset's return code, and a non-zero value is treated as
            ' failure in the check below.
            rsRabatt.SQL(sSQL, "GetRabatt", nRet, 1)

            If nRet Then

                ' No exception was thrown on this path, so the logged exception comes from the Err
                ' object rather than from a Catch.
                modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen des Rabatts zum Schlüssel '" & sRabattKey & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

                QueryRabatt = False
                Exit Function

            End If

            QueryRabatt = True

        Catch ex As Exception

            modErrorLog.ErrorLog(ex, "Fehler beim Abfragen des Rabatts zum Schlüssel '" & sRabattKey & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

            QueryRabatt = False

        End Try

    End Function

    ''' <summary>
    ''' Loads the discounts of one address and discount group, of every catalogue, into rsRabatt.
    ''' </summary>
    Friend Function QueryRabatt(ByVal sAdrNrGes As String, ByVal sRabattGruppe As String) As Boolean

        Dim nRet As Short

        Try

            If rsRabatt Is Nothing Then rsRabatt = New clsConnRS
            rsRabatt.Database = dbAdressen

            ' Unlike the other queries here, the two values are passed as extra arguments that
            ' fill the ? placeholders in order, address first, then group. They are not
            ' concatenated into the SQL text.
            rsRabatt.SQL("SELECT AdrNrGes, RabattKey, Rabatt, RabattGruppe, Katalog FROM adrRabatte" & _
                         " WHERE AdrNrGes = ? AND RabattGruppe = ? ORDER BY RabattKey ", "GetRabattGruppe", nRet, 1, sAdrNrGes, sRabattGruppe)

            If nRet Then

                modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen der Rabatte zur Adresse '" & sAdrNrGes & "' und Rabattgruppe '" & sRabattGruppe & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

                QueryRabatt = False
                Exit Function

            End If

            QueryRabatt = True

        Catch ex As Exception

            modErrorLog.ErrorLog(ex, "Fehler beim Abfragen der Rabatte zur Adresse '" & sAdrNrGes & "' und Rabattgruppe '" & sRabattGruppe & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

            QueryRabatt = False

        End Try

    End Function

	''' <summary>
	''' Loads every discount of one address, across all catalogues and groups, into rsRabatte,
	''' sorted by RabattKey.
	''' </summary>
	Friend Function QueryRabatte(ByVal sAdrNrGes As String) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsRabatte Is Nothing Then rsRabatte = New clsConnRS
			rsRabatte.Database = dbAdressen

			sSQL = "SELECT AdrNrGes, RabattKey, Rabatt, " & _
					" RabattGruppe, Katalog FROM adrRabatte WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' ORDER BY RabattKey "

			' Results stay in rsRabatte for the caller, and the function itself reports only
			' success or failure.
			rsRabatte.SQL(sSQL, "GetRabatte", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler bei Abfragen der Rabatte zur Adresse '" & sAdrNrGes & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryRabatte = False
				Exit Function

			End If

			QueryRabatte = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler bei Abfragen der Rabatte zur Adresse '" & sAdrNrGes & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryRabatte = False

		End Try

	End Function

    ''' <summary>
    ''' Looks up the RabattKey for one combination of address, discount group and catalogue and
    ''' leaves it in rsRabattKey. With the key built by InsertRabatt, this lets a caller check
    ''' whether a combination is already stored.
    ''' </summary>
    Friend Function QueryRabattKey(ByVal sAdrNrGes As String, ByVal sRabattGruppe As String, ByVal sKatalog As String) As Boolean

        Dim sSQL As String
        Dim nRet As Short

        Try

            If rsRabattKey Is Nothing Then rsRabattKey = New clsConnRS
            rsRabattKey.Database = dbAdressen

            ' All three conditions must match, so at most the rows for that exact combination come
            ' back, ordered by key.
            sSQL = "SELECT RabattKey FROM adrRabatte WHERE " & _
                    "AdrNrGes = '" & SQLReplace(sAdrNrGes) & _
                    "' AND RabattGruppe = '" & SQLReplace(sRabattGruppe) & _
                    "' AND Katalog = '" & SQLReplace(sKatalog) & "' ORDER BY RabattKey "

            rsRabattKey.SQL(sSQL, "GetRabattKey", nRet, 1)

            If nRet Then

                ' The message joins address, catalogue and group in the same order InsertRabatt
                ' uses to build the key.
                modErrorLog.ErrorLog(Err.GetException(), "Fehler bei Abfragen des Schlüssels zum Rabatt '" & sAdrNrGes & sKatalog & sRabattGruppe & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

                QueryRabattKey = False
                Exit Function

            End If

            QueryRabattKey = True

        Catch ex As Exception

            modErrorLog.ErrorLog(ex, "Fehler bei Abfragen des Schlüssels zum Rabatt '" & sAdrNrGes & sKatalog & sRabattGruppe & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

            QueryRabattKey = False

        End Try

    End Function

	''' <summary>
	''' Reads the general allowance and the excluded cost types of one address. It uses the address
	''' table adrAdressen, not adrRabatte, and the result goes into rsGenerellerNachlASs.
	''' </summary>
	Friend Function QueryGenerellerNachlASs(ByVal sAdrNrGes As String) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsGenerellerNachlASs Is Nothing Then rsGenerellerNachlASs = New clsConnRS
			rsGenerellerNachlASs.Database = dbAdressen

			' Both columns come from the single address row selected by AdrNrGes.
			sSQL = "SELECT GenerellerNachlASs, AusgenommeneKostenarten" & _
						" FROM adrAdressen WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' ORDER BY GenerellerNachlASs "

			rsGenerellerNachlASs.SQL(sSQL, "GetGenerellerNachlASs", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen des generellen NachlASses zur Adresse '" & sAdrNrGes & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryGenerellerNachlASs = False
				Exit Function

			End If

			QueryGenerellerNachlASs = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler beim Abfragen des generellen NachlASses zur Adresse '" & sAdrNrGes & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryGenerellerNachlASs = False

		End Try

	End Function

#End Region

#Region "Konditionen"

	''' <summary>
	''' Overwrites every editable column of one payment condition, identified by KonditionsNr, with
	''' the values of the ByRef object. No row is inserted here, so the condition must already
	''' exist.
	''' </summary>
	Friend Function UpdateKondition(ByRef oNewKondition As Kondition) As Boolean

		Dim sSQL As String

		Try

			dbAdressen.Begintrans()

			With oNewKondition

				' Skonto, SkontoTage, NettoTage and SkontoArt are written unquoted as numbers, and
				' MahnSperre goes in through CInt. The text fields are quoted and passed through
				' SQLReplace, except SkontoUmfang, which is quoted straight from ToString.
				sSQL = "UPDATE adrKonditionen SET Skonto = " & SQLReplace(.Skonto) & _
							", SkontoTage = " & .SkontoTage.ToString & _
							", NettoTage = " & .NettoTage.ToString & _
							", SkontoText = '" & SQLReplace(.SkontoText) & _
							"', SkontoTextAngebot = '" & SQLReplace(.SkontoTextAngebot) & _
							"', SkontoKurzText = '" & SQLReplace(.SkontoKurzText) & _
							"', SkontoArt = " & .SkontoArt.ToString & _
							", SkontoUmfang = '" & .SkontoUmfang.ToString & _
							"', NichtSkontoFaehigeKostenArten = '" & SQLReplace(.NichtSkontoFaehigeKostenArten) & _
							"', MahnSperre = " & CInt(oNewKondition.MahnSperre).ToString & _
							" WHERE KonditionsNr = " & .KonditionsNr.ToString

			End With

			' Runs the single UPDATE inside the open transaction, so a failure is rolled back
			' below.
			dbAdressen.ExecuteSQL(sSQL)

			dbAdressen.CommitTrans()

			UpdateKondition = True

		Catch ex As Exception

			dbAdressen.RollBack()

			modErrorLog.ErrorLog(ex, "Kondition Nummer '" & CStr(oNewKondition.KonditionsNr) & "' konnte nicht geändert werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			UpdateKondition = False

		End Try

	End Function

	''' <summary>
	''' Loads all columns of one payment condition into rsKondition, selected by its number.
	''' </summary>
	Friend Function QueryKondition(ByVal nKonditionsNr As Integer) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsKondition Is Nothing Then rsKondition = New clsConnRS
			rsKondition.Database = dbAdressen

			' SELECT * returns every column, so readers of rsKondition take fields by name and are
			' not bound to a column list here.
			sSQL = "SELECT * FROM adrKonditionen WHERE KonditionsNr = " & nKonditionsNr.ToString & " ORDER BY KonditionsNr "

			rsKondition.SQL(sSQL, "GetKondition", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen der Kondition Nummer '" & nKonditionsNr & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryKondition = False
				Exit Function

			End If

			QueryKondition = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler beim Abfragen der Kondition Nummer '" & nKonditionsNr & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryKondition = False

		End Try

	End Function

	''' <summary>
	''' Loads the list of payment conditions into rsKonditionen.
	''' </summary>
	Friend Function QueryKonditionen() As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsKonditionen Is Nothing Then rsKonditionen = New clsConnRS
			rsKonditionen.Database = dbAdressen

            ' BETWEEN is inclusive, so numbers 0 through 99 are returned, for example 0, 14 and
            ' 99, while 100 or a negative number is left out.
            sSQL = "SELECT *  FROM adrKonditionen WHERE KonditionsNr BETWEEN 0 AND 99 ORDER BY KonditionsNr "

            rsKonditionen.SQL(sSQL, "GetKonditionen", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen der Konditionen!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryKonditionen = False
				Exit Function

			End If

			QueryKonditionen = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler beim Abfragen der Konditionen!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryKonditionen = False

		End Try

	End Function

#End Region

#Region "Verteiler"

	''' <summary>
	''' Deletes one distributor by its Id in its own transaction. Address links in
	''' adrAdressVerteiler are left alone; DeleteAdressVerteiler removes those per address.
	''' </summary>
	Friend Function DeleteVerteiler(ByVal nVerteilerId As Integer) As Boolean

		Dim sSQL As String

		Try

			dbAdressen.Begintrans()

			sSQL = "DELETE FROM adrVerteiler WHERE VerteilerId = " & nVerteilerId.ToString

			dbAdressen.ExecuteSQL(sSQL)

			dbAdressen.CommitTrans()

			DeleteVerteiler = True

		Catch ex As Exception

			dbAdressen.RollBack()

			modErrorLog.ErrorLog(ex, "Fehler beim Löschen des Verteilern mit der Id '" & nVerteilerId.ToString & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			DeleteVerteiler = False

		End Try

	End Function

	''' <summary>
	''' Creates a distributor in two steps. It first computes the next ID outside any transaction,
	''' then inserts the row in a transaction. The chosen ID is written back into the ByRef object.
	''' </summary>
	Friend Function InsertVerteiler(ByRef oNewVerteiler As AddressDistributor) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsNewID Is Nothing Then rsNewID = New clsConnRS
			rsNewID.Database = dbAdressen

			' The next ID is the current maximum plus one, for example existing IDs 1 to 5 give 6.
			rsNewID.SQL("SELECT max(VerteilerID)+1 AS NewID FROM adrVerteiler", "GetNewVerteilerID", nRet, 0)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "ID zum Verteiler '" & oNewVerteiler.Verteiler & "' konnte nicht ermittelt werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				InsertVerteiler = False
				Exit Function

			Else

				' The computed value is stored on the object before the insert, so the caller sees
				' the ID even if the insert below fails.
				oNewVerteiler.VerteilerID = CInt(rsNewID.Field("NewID"))
				' A computed ID of 0 is replaced by 1.
				If oNewVerteiler.VerteilerID = 0 Then oNewVerteiler.VerteilerID = 1

			End If

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "ID zum Verteiler '" & oNewVerteiler.Verteiler & "' konnte nicht ermittelt werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			InsertVerteiler = False
			Exit Function

		End Try

		' Reached only after the ID step succeeded, because every failure path above leaves with
		' Exit Function before any transaction is opened.
		Try

			dbAdressen.Begintrans()

			With oNewVerteiler
				sSQL = "INSERT INTO adrVerteiler (VerteilerID, Verteiler)" & _
				" VALUES(" & .VerteilerID.ToString & _
						",'" & SQLReplace(.Verteiler) & "')"
			End With

			dbAdressen.ExecuteSQL(sSQL)

			dbAdressen.CommitTrans()

			InsertVerteiler = True

		Catch ex As Exception

			dbAdressen.RollBack()

			modErrorLog.ErrorLog(ex, "Verteiler '" & oNewVerteiler.Verteiler & "' konnte nicht gespeichert werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			InsertVerteiler = False

		End Try

	End Function

	''' <summary>
	''' Renames the distributor with the given VerteilerID; the ID itself is not changed.
	''' </summary>
	Friend Function UpdateVerteiler(ByRef oNewVerteiler As AddressDistributor) As Boolean

		Dim sSQL As String

		Try

			dbAdressen.Begintrans()

			With oNewVerteiler
				sSQL = "UPDATE adrVerteiler SET Verteiler = '" & SQLReplace(.Verteiler) & "'" & _
				" WHERE VerteilerId = " & .VerteilerID.ToString
			End With

			dbAdressen.ExecuteSQL(sSQL)

			dbAdressen.CommitTrans()

			UpdateVerteiler = True

		Catch ex As Exception

			dbAdressen.RollBack()

			modErrorLog.ErrorLog(ex, "Verteiler '" & oNewVerteiler.Verteiler & "' konnte nicht geändert werden!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			UpdateVerteiler = False

		End Try

	End Function

	''' <summary>
	''' Loads one distributor, selected by ID, into rsVerteiler.
	''' </summary>
	Friend Function QueryVerteiler(ByVal nVerteilerID As Integer) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsVerteiler Is Nothing Then rsVerteiler = New clsConnRS
			rsVerteiler.Database = dbAdressen

			sSQL = "SELECT VerteilerID, Verteiler FROM adrVerteiler WHERE VerteilerID = " & nVerteilerID.ToString & " ORDER BY Verteiler "

			rsVerteiler.SQL(sSQL, "GetVerteiler", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen der Verteiler zur Id '" & nVerteilerID.ToString & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryVerteiler = False
				Exit Function

			End If

			QueryVerteiler = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler beim Abfragen der Verteiler zur Id '" & nVerteilerID.ToString & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryVerteiler = False

		End Try

	End Function

	''' <summary>
	''' Loads every distributor into rsVerteilern, sorted by name, for example to fill a selection
	''' list.
	''' </summary>
	Friend Function QueryVerteilern() As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsVerteilern Is Nothing Then rsVerteilern = New clsConnRS
			rsVerteilern.Database = dbAdressen

			sSQL = "SELECT VerteilerID, Verteiler FROM adrVerteiler ORDER BY Verteiler "

			rsVerteilern.SQL(sSQL, "GetVerteiler", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler bei Abfragen der Verteiler!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryVerteilern = False
				Exit Function

			End If

			QueryVerteilern = True

		Catch ex As Exception

			' This Catch does not assign the result, so the function still returns False, the
			' default value of a Boolean function.
			modErrorLog.ErrorLog(ex, "Fehler bei Abfragen der Verteiler!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

		End Try

	End Function

	''' <summary>
	''' Finds the ID of a distributor by its exact name and leaves it in rsVerteilerID.
	''' </summary>
	Friend Function QueryVerteilerID(ByVal sVerteiler As String) As Boolean

		Dim sSQL As String
		Dim nRet As Short

		Try

			If rsVerteilerID Is Nothing Then rsVerteilerID = New clsConnRS
			rsVerteilerID.Database = dbAdressen

			' If several distributors share a name, all of their IDs come back in ascending order,
			' so the first row holds the lowest one. For example, IDs 7 and 3 come back as 3 then
			' 7.
			sSQL = "SELECT VerteilerID  FROM adrVerteiler WHERE Verteiler = '" & SQLReplace(sVerteiler) & "' ORDER BY VerteilerID "

			rsVerteilerID.SQL(sSQL, "GetVerteilerID", nRet, 1)

			If nRet Then

				modErrorLog.ErrorLog(Err.GetException(), "Fehler beim Abfragen der ID zum Verteiler '" & sVerteiler & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

				QueryVerteilerID = False
				Exit Function

			End If

			QueryVerteilerID = True

		Catch ex As Exception

			modErrorLog.ErrorLog(ex, "Fehler beim Abfragen der ID zum Verteiler '" & sVerteiler & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			QueryVerteilerID = False

		End Try

	End Function

	''' <summary>
	''' Deletes all distributor links of one address in one transaction. The distributors themselves
	''' stay in adrVerteiler.
	''' </summary>
	Friend Function DeleteAdressVerteiler(ByVal sAdrNrGes As String) As Boolean

		Dim sSQL As String

		Try

			dbAdressen.Begintrans()

			' Every link row for the address is removed, and an address with no links simply
			' deletes nothing.
			sSQL = "DELETE FROM adrAdressVerteiler WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "'"

			dbAdressen.ExecuteSQL(sSQL)

			dbAdressen.CommitTrans()

			DeleteAdressVerteiler = True

		Catch ex As Exception

			dbAdressen.RollBack()

			modErrorLog.ErrorLog(ex, "Fehler beim Löschen der Adressverteiler zur Adresse '" & sAdrNrGes & "'!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, modMain.APP_NAME, AddressService.sLogFile)

			DeleteAdressVerteiler = False

		End Try

	End Function

#End Region


End Class
