' Reads and writes contact persons, selections ("Selekte"), banks and the text search index of the
' address database held in dbAdressen. Each query creates its shared recordset field on first use,
' binds it to dbAdressen and runs one SELECT; callers then read the rows from that field, because
' the functions only return True or False. The insert and update methods write through rsSelekt or
' rsBank, so the matching query must have opened that recordset first. Deletes run plain SQL
' inside a transaction and roll back when it fails. Database failures are logged through ErrorLog
' and answered with False instead of being thrown.
Imports ALVEDOR.Basics.bnNETDbConn
Imports System.Globalization.CultureInfo
Imports System.Windows.Forms
Imports ALVEDOR.Common.bnNETBasis

Partial Friend Class clsSQL

    ' Datenbankverbindung

    ' Recordsets

#Region " Selekte"

#End Region

#Region " Ansprechpartner"

    ''' <summary>
    ''' Copies the contact person's columns into the current row of RS, so the caller must have
    ''' called AddNew or Edit before and must call Update after. Only the first Anrede entry is
    ''' stored, by its AnredeID; an empty Anrede collection throws here, and since this Sub has no
    ''' Try the exception goes to the caller.
    ''' </summary>
    Private Sub AnsprechpartnerDataToRecordset(ByVal oNewAnsprechpartner As Ansprechpartner, ByRef RS As clsConnRS)

        With RS

            .set_Field("AdrNrGes", oNewAnsprechpartner.AdrNrGes)
            .set_Field("Anrede", oNewAnsprechpartner.Anrede(0).AnredeID)
            .set_Field("Nachname", oNewAnsprechpartner.Nachname)
            .set_Field("Vorname", oNewAnsprechpartner.Vorname)
            .set_Field("Zusatz", oNewAnsprechpartner.Zusatz)
            .set_Field("Bemerkung", oNewAnsprechpartner.Bemerkung)
            .set_Field("BenutzerFeld1", oNewAnsprechpartner.BenutzerFeld1)
            .set_Field("BenutzerFeld2", oNewAnsprechpartner.BenutzerFeld2)
            .set_Field("BenutzerFeld3", oNewAnsprechpartner.BenutzerFeld3)
            .set_Field("BenutzerFeld4", oNewAnsprechpartner.BenutzerFeld4)
            .set_Field("BenutzerFeld5", oNewAnsprechpartner.BenutzerFeld5)

        End With
    End Sub

    ''' <summary>
    ''' The integer id is written straight into the DELETE text. Nothing here checks how many rows
    ''' were removed, so an id with no matching row still gives True as long as no exception is
    ''' raised.
    ''' </summary>
    Friend Function DeleteAnsprechpartner(ByVal AnsprechpartnerId As Integer) As Boolean

        Try

            ' The transaction is opened before the delete so that the Catch block has something to
            ' roll back.
            dbAdressen.Begintrans()

            ' Jetzt den Ansprechpartner löschen
            dbAdressen.ExecuteSQL("DELETE FROM adrAnsprechpartner WHERE AnsprechpartnerId = " & AnsprechpartnerId.ToString)
            dbAdressen.CommitTrans()

            Return True

        Catch ex As Exception

            dbAdressen.RollBack()
            ErrorLog(ex, "Fehler beim Löschen des Ansprechpartners mit der Id '" & AnsprechpartnerId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

#End Region

#Region " Selekte"

    ''' <summary>
    ''' Appends a row to rsSelekt, so QuerySelekt must have created and bound that recordset first;
    ''' if it is still Nothing the exception is logged and False is returned. SelektId is taken from
    ''' the object as it is; QuerySelektIdNext can supply a free value.
    ''' </summary>
    Friend Function InsertSelekt(ByRef oNewSelekt As Selection) As Boolean

        Try

            With rsSelekt

                .AddNew()
                ' The key is set only here and not in SelektDataToRecordset, so UpdateSelekt never
                ' changes an existing SelektId.
                .set_Field("SelektId", oNewSelekt.SelektId)
                SelektDataToRecordset(oNewSelekt, rsSelekt)
                .Update()

            End With

            Return True

        Catch ex As Exception

            ErrorLog(ex, "Selekt '" & oNewSelekt.Selekt & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Edits whatever row rsSelekt is positioned on, normally the one loaded by QuerySelekt, and
    ''' not the row named by oNewSelekt.SelektId.
    ''' </summary>
    Friend Function UpdateSelekt(ByRef oNewSelekt As Selection) As Boolean

        Try

            With rsSelekt
                .Edit()
                SelektDataToRecordset(oNewSelekt, rsSelekt)
                .Update()
            End With

            Return True

        Catch ex As Exception

            ErrorLog(ex, "Selekt '" & oNewSelekt.Selekt & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try


    End Function

    ''' <summary>
    ''' Writes the two non-key columns shared by InsertSelekt and UpdateSelekt.
    ''' </summary>
    Private Sub SelektDataToRecordset(ByVal oNewSelekt As Selection, ByRef RS As clsConnRS)

        With RS
            .set_Field("Selekt", oNewSelekt.Selekt)
            .set_Field("SelektIndex", oNewSelekt.SelektIndex)
        End With

    End Sub

    ''' <summary>
    ''' Removes the selection row by its integer id in its own transaction; a missing id is not
    ''' reported as an error.
    ''' </summary>
    Friend Function DeleteSelekt(ByVal nSelektId As Integer) As Boolean

        Try

            dbAdressen.Begintrans()

            ' Jetzt den Selekt löschen
            dbAdressen.ExecuteSQL("DELETE FROM adrSelekts WHERE SelektId = " & nSelektId.ToString)

            dbAdressen.CommitTrans()

            Return True
        Catch ex As Exception

            dbAdressen.RollBack()

            ErrorLog(ex, "Fehler beim Löschen des Selekts mit der Id '" & nSelektId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Loads the selection with the given id into rsSelekt, creating the recordset on first use.
    ''' InsertSelekt and UpdateSelekt later write through this same recordset.
    ''' </summary>
    Friend Function QuerySelekt(ByVal nSelektID As Integer) As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsSelekt Is Nothing Then rsSelekt = New clsConnRS

            rsSelekt.Database = dbAdressen

            sSQL = "SELECT * " & _
                   " FROM adrSelekts" & _
                   " WHERE SelektID = " & nSelektID.ToString & _
                   " ORDER BY Selekt "

            ' The SQL call reports failure through nDBState, and the error details are then taken
            ' from Err.GetException rather than from a caught exception.
            rsSelekt.SQL(sSQL, "GetSelekt", nDBState, 1)

            ' A Short in an If counts as True when it is nonzero. A state of 3 is logged and gives
            ' False, while 0 gives True.
            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Daten zum Selekt mit der Id '" & nSelektID.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Daten zum Selekt mit der Id '" & nSelektID.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills rsSelekts with every selection of one SelektIndex, sorted by name. Rows whose SelektId
    ''' is negative are left out.
    ''' </summary>
    Friend Function QuerySelekts(ByVal nSelektIndex As Integer) As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsSelekts Is Nothing Then rsSelekts = New clsConnRS

            rsSelekts.Database = dbAdressen

            sSQL = "SELECT * " & _
                   " FROM adrSelekts" & _
                   " WHERE SelektIndex = " & nSelektIndex.ToString & _
                   " AND SelektId > -1" & _
                   " ORDER BY Selekt"

            rsSelekts.SQL(sSQL, "GetSelekts", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Selekts!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Selekts!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills rsSelektId with the ids of the selections whose name matches sSelekt within one
    ''' SelektIndex. For example, "Kunde" with opLike, bExact False and index 2 gives WHERE Selekt
    ''' LIKE '%Kunde%' AND SelektIndex = 2 ORDER BY SelektID.
    ''' </summary>
    Friend Function QuerySelektID(ByVal sSelekt As String, ByVal nSelektIndex As Integer, ByVal nOperator As enuOperator, ByVal bExact As Boolean) As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsSelektId Is Nothing Then rsSelektId = New clsConnRS

            rsSelektId.Database = dbAdressen

            sSQL = "SELECT SelektId " & _
                   " FROM adrSelekts "

            Select Case nOperator

                Case enuOperator.opEquals
                    sSQL &= "WHERE Selekt = '" & SQLReplace(sSelekt) & "' "

                ' With bExact the text is used as the LIKE pattern unchanged, so only the caller's
                ' own wildcards apply. Without it the text is wrapped in % so that it matches
                ' anywhere in the name.
                Case enuOperator.opLike
                    If bExact Then
                        sSQL &= "WHERE Selekt LIKE '" & SQLReplace(sSelekt) & "' "
                    Else
                        sSQL &= "WHERE Selekt LIKE '%" & SQLReplace(sSelekt) & "%' "
                    End If

            End Select

            sSQL &= "AND SelektIndex = " & nSelektIndex.ToString & _
                   " ORDER BY SelektID "

            rsSelektId.SQL(sSQL, "GetSelektID", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der ID zum Selekt '" & sSelekt & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der ID zum Selekt '" & sSelekt & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Puts the highest SelektID plus one into column NewSelektID of rsNewSelektId; a highest id of
    ''' 41 yields 42. On an empty table, max() is NULL in SQL, and NULL + 1 stays NULL, so readers
    ''' of NewSelektID must allow for that.
    ''' </summary>
    Friend Function QuerySelektIdNext() As Boolean

        Dim nDBState As Short

        Try

            If rsNewSelektId Is Nothing Then rsNewSelektId = New clsConnRS

            rsNewSelektId.Database = dbAdressen
            rsNewSelektId.SQL("SELECT max(SelektID) + 1 AS NewSelektID FROM adrSelekts", "GetNewSelektID", nDBState, 0)
            If nDBState Then
                ErrorLog(Err.GetException, "Neue Id zum Selekt konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Neue Id zum Selekt konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

#End Region

#Region " Banken"

    ''' <summary>
    ''' Same pattern as InsertSelekt: rsBank must already be open through QueryBank, and BankId
    ''' comes from the object unchanged.
    ''' </summary>
    Friend Function InsertBank(ByRef oNewBank As Bank) As Boolean

        Try

            With rsBank

                .AddNew()
                .set_Field("BankId", oNewBank.BankID)
                BankDataToRecordset(oNewBank, rsBank)
                .Update()

            End With

            Return True

        Catch ex As Exception

            ErrorLog(ex, "Bank '" & oNewBank.Bank & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Edits the row rsBank is currently positioned on, usually the one loaded by QueryBank.
    ''' </summary>
    Friend Function UpdateBank(ByRef oNewBank As Bank) As Boolean

        Try

            With rsBank
                .Edit()
                BankDataToRecordset(oNewBank, rsBank)
                .Update()
            End With

            Return True

        Catch ex As Exception

            ErrorLog(ex, "Bank '" & oNewBank.Bank & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Besides filling the columns, this assigns BLZN on oNewBank from the digits of BLZ. For
    ''' example, "100 500 00" gives "10050000" and then 10050000. A BLZ of Nothing or with no digits
    ''' becomes -1. More than ten digits overflow CInt, and the exception reaches the caller's
    ''' Catch, which returns False.
    ''' </summary>
    Private Sub BankDataToRecordset(ByVal oNewBank As Bank, ByRef RS As clsConnRS)

        With RS

            .set_Field("BLZ", oNewBank.BLZ)
            oNewBank.BLZN = CInt(GetNum(oNewBank.BLZ))
            .set_Field("BLZN", oNewBank.BLZN)
            .set_Field("Bank", oNewBank.Bank)
            .set_Field("BIC", oNewBank.BIC)
        End With

    End Sub

    ''' <summary>
    ''' Deletes one bank by integer id in its own transaction, with a rollback and log entry on
    ''' failure.
    ''' </summary>
    Friend Function DeleteBank(ByVal nBankId As Integer) As Boolean

        Try

            dbAdressen.Begintrans()

            ' Jetzt eine Bank löschen
            dbAdressen.ExecuteSQL("DELETE FROM adrBanken WHERE BankId = " & nBankId.ToString)

            dbAdressen.CommitTrans()

            Return True
        Catch ex As Exception

            dbAdressen.RollBack()

            ErrorLog(ex, "Fehler beim Löschen der Bank mit der Id '" & nBankId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Loads the bank with the given id into rsBank, which InsertBank and UpdateBank then reuse.
    ''' </summary>
    Friend Function QueryBank(ByVal nBankId As Integer) As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsBank Is Nothing Then rsBank = New clsConnRS

            rsBank.Database = dbAdressen

            sSQL = "SELECT *" & _
                   " FROM adrBanken" & _
                   " WHERE BankId = " & nBankId.ToString & _
                   " ORDER BY Bank "

            rsBank.SQL(sSQL, "GetBank", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Bank zur Id '" & nBankId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Bank zur Id '" & nBankId.ToString & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills rsBanken with all banks whose BankId is not negative, sorted by bank name.
    ''' </summary>
    Friend Function QueryBanken() As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsBanken Is Nothing Then rsBanken = New clsConnRS

            rsBanken.Database = dbAdressen

            sSQL = "SELECT *" & _
                   " FROM adrBanken" & _
                   " WHERE BankId > -1" & _
                   " ORDER BY Bank "

            rsBanken.SQL(sSQL, "GetBanken", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Banken!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Banken!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Shares rsBanken with the parameterless overload, so each call replaces the rows of the
    ''' previous one. Single quotes in the BIC are doubled so that they stay inside the SQL string
    ''' literal.
    ''' </summary>
    Friend Function QueryBanken(ByVal sBIC As String) As Boolean

        Dim sSQL As String

        Dim nDBState As Short

        Try

            If rsBanken Is Nothing Then rsBanken = New clsConnRS

            rsBanken.Database = dbAdressen

            sSQL = "SELECT *" & _
                   " FROM adrBanken" & _
                   " WHERE BIC = '" & Replace(sBIC, "'", "''") & "'" & _
                   " AND BankId > -1" & _
                   " ORDER BY Bank "

            rsBanken.SQL(sSQL, "GetBankenBLZ", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der Bank(en) zur BIC '" & sBIC & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der Bank(en) zur BIC '" & sBIC & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the WHERE clause only from the non-empty arguments, joined with AND. For example, BIC
    ''' "" and bank "Spar" with opLike give WHERE Bank LIKE '%Spar%' ORDER BY BankId. If both are
    ''' empty there is no filter, and every BankId, negative ones included, is returned. A Nothing
    ''' argument fails on .Length and gives False.
    ''' </summary>
    Friend Function QueryBankID(ByVal sBIC As String, ByVal sBank As String, ByVal nOperator As enuOperator) As Boolean

        Dim sSQL As String
        Dim sWhere As String = ""
        Dim sCnd As String

        Dim nDBState As Short

        Try

            If rsBankId Is Nothing Then rsBankId = New clsConnRS

            rsBankId.Database = dbAdressen

            sSQL = "SELECT BankId " & _
                   " FROM adrBanken "

            Select Case nOperator

                Case enuOperator.opEquals
                    If sBIC.Length > 0 Then
                        ' The first condition gets "WHERE" and later ones "AND". IIf returns
                        ' Object, hence the ToString.
                        sCnd = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere &= sCnd & "BIC = '" & Replace(sBIC, "'", "''") & "' "
                    End If
                    If sBank.Length > 0 Then
                        sCnd = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere &= sCnd & "Bank = '" & Replace(sBank, "'", "''") & "' "
                    End If

                Case enuOperator.opLike
                    If sBIC.Length > 0 Then
                        sCnd = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere &= sCnd & "BIC LIKE '%" & Replace(sBIC, "'", "''") & "%' "
                    End If
                    If sBank.Length > 0 Then
                        sCnd = IIf(sWhere.Length = 0, "WHERE ", "AND ").ToString
                        sWhere &= sCnd & "Bank LIKE '%" & Replace(sBank, "'", "''") & "%' "
                    End If

            End Select

            ' sWhere ends with a space whenever it is not empty, so ORDER BY can follow directly.
            sSQL &= sWhere

            sSQL &= "ORDER BY BankId "


            rsBankId.SQL(sSQL, "GetBankId", nDBState, 1)

            If nDBState Then
                ErrorLog(Err.GetException, "Fehler beim Abfragen der ID zur Bank '" & sBank & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Abfragen der ID zur Bank '" & sBank & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Works like QuerySelektIdNext for banks: the highest BankID plus one is placed in NewBankID
    ''' of rsNewBankId, and an empty table gives NULL.
    ''' </summary>
    Friend Function QueryBankIdNext() As Boolean

        Dim nDBState As Short

        Try

            If rsNewBankId Is Nothing Then rsNewBankId = New clsConnRS

            rsNewBankId.Database = dbAdressen
            rsNewBankId.SQL("SELECT max(BankID) + 1 AS NewBankID FROM adrBanken", "GetNewBankID", nDBState, 0)
            If nDBState Then
                ErrorLog(Err.GetException, "Neue Id zur Bank konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
                Return False
            End If

            Return True

        Catch ex As Exception
            ErrorLog(ex, "Neue Id zur Bank konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False
        End Try

    End Function

#End Region

#Region " Recherche"

    ''' <summary>
    ''' Keeps only the characters that IsNumeric accepts one at a time, in their order. For example,
    ''' "DE 100-500" gives "100500". Nothing, an empty string or a string without digits returns
    ''' "-1", which BankDataToRecordset turns into a BLZN of -1.
    ''' </summary>
    Friend Function GetNum(ByVal sString As String) As String

        Dim nChar As Integer
        Dim sNum As String = ""

        ' String auf NULL checken
        If sString Is Nothing Then Return "-1"

        For nChar = 0 To sString.Length - 1
            If IsNumeric(sString.Substring(nChar, 1)) Then sNum &= sString.Substring(nChar, 1)
        Next nChar

        If sNum.Length > 0 Then Return sNum

        Return "-1"

    End Function

    ''' <summary>
    ''' Works like GetNum but also keeps the wildcard characters *, %, ? and _, so a pattern such as
    ''' "12*4?" comes back unchanged. Input without any kept character returns "-1".
    ''' </summary>
    Friend Function GetNumLike(ByVal sString As String) As String

        Dim nChar As Integer
        Dim sNum As String = ""

        ' String auf NULL checken
        If sString Is Nothing Then Return "-1"

        For nChar = 0 To sString.Length - 1
            If IsNumeric(sString.Substring(nChar, 1)) Then
                sNum &= sString.Substring(nChar, 1)
            Else
                If sString.Substring(nChar, 1) = "*" Or sString.Substring(nChar, 1) = "%" Or sString.Substring(nChar, 1) = "?" Or sString.Substring(nChar, 1) = "_" Then sNum &= sString.Substring(nChar, 1)
            End If
        Next nChar

        If sNum.Length > 0 Then Return sNum

        Return "-1"

    End Function

#End Region

#Region " Textrecherche"

    ''' <summary>
    ''' Removes every search word stored for one address; single quotes in the address number are
    ''' doubled before it is quoted.
    ''' </summary>
    Friend Function DeleteTextRech(ByVal sAdrNrGes As String) As Boolean

        Try

            dbAdressen.Begintrans()

            ' Jetzt die Textrecherche löschen
            dbAdressen.ExecuteSQL("DELETE FROM adrTextRecherche WHERE AdrNrGes = '" & Replace(sAdrNrGes, "'", "''") & "'")

            dbAdressen.CommitTrans()

            Return True
        Catch ex As Exception

            dbAdressen.RollBack()

            ErrorLog(ex, "Fehler beim Löschen der Textrecherche zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Adds one search word for one address through rsTextRechForInsert, which this method does not
    ''' open. It begins no transaction itself, so the RollBack in the Catch concerns whatever
    ''' transaction the caller opened on dbAdressen.
    ''' </summary>
    Friend Function InsertTextRech(ByVal sWord As String, ByVal sAdrNrGes As String) As Boolean

        Dim sStep As String = ""

        Try

            With rsTextRechForInsert

                ' sStep is updated before each step so that the log message names the step that
                ' threw.
                sStep = "Neuen Datensatz hinzufügen"
                .AddNew()

                sStep = "TextRechKey füllen"
                ' The key joins address and word with "|"; for example, address "A100" and word
                ' "Muster" give "A100|Muster". The same word stored twice for one address
                ' therefore produces the same key.
                .set_Field("TextRechKey", sAdrNrGes & "|" & sWord)
                sStep = "SuchWort füllen"
                .set_Field("SuchWort", sWord)
                sStep = "AdrNrGes füllen"
                .set_Field("AdrNrGes", sAdrNrGes)
                sStep = "Datensatz hinzufügen"
                .Update()

            End With

            Return True

        Catch ex As Exception

            dbAdressen.RollBack()

            ErrorLog(ex, "Der Ausdruck '" & sWord & "' konnte nicht in die Textrecherche zur Adresse '" & sAdrNrGes & "' gespeichert werden!" & vbCrLf & "Bei: '" & sStep & "' ", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, clsBnNETInit.LoginInfo, APP_NAME, AddressService.sLogFile)
            Return False

        End Try

    End Function

#End Region

End Class
