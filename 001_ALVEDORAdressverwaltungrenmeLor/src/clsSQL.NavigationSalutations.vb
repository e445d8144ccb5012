' Wraps the address database's SQL access for three areas: address records, salutations
' (adrAnreden) and letter salutations (adrBriefAnreden). Each Query method creates its class-level
' recordset on first use, binds it to dbAdressen and fills it with the rows it selects, and
' callers then read the results from that recordset. Insert and Update methods write to the row
' that rsAnrede, rsBriefAnrede or rsAdresse currently holds, so the matching Query call has to
' come first. Every method logs failures through ErrorLog and returns False instead of throwing,
' so callers must check the Boolean result.
Option Strict Off
Option Explicit On

Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit
Imports System.Windows.Forms

Partial Friend Class clsSQL

#Region "$Regionen/Adresse"

#Region "$Regionen/Adresse/Select"

  ''' <summary>
  ''' Loads the ZahlungsKondition column of the address whose AdrNrGes matches into
  ''' rsZahlungsKondition, creating that recordset on the first call. Returns True when the query
  ''' ran, even if no row matched; callers read the value from the recordset.
  ''' </summary>
  Friend Function QueryZahlungsKondition(ByVal sAdrNrGes As String) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsZahlungsKondition Is Nothing Then rsZahlungsKondition = New clsConnRS()
      rsZahlungsKondition.Database = dbAdressen

      sSQL = "SELECT ZahlungsKondition FROM adrAdressen WHERE AdrNrGes = '" & SQLReplace(sAdrNrGes) & "' ORDER BY ZahlungsKondition"
      ' A nonzero RowsAffected after this call counts as a failure in the next check, and the code
      ' logs the error and returns False. Every Query method in this class follows the same
      ' pattern.
      rsZahlungsKondition.SQL(sSQL, "GetZahlungsKondition", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler bim Abfragen der Zahlungskondition zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler bim Abfragen der Zahlungskondition zur Adresse '" & sAdrNrGes & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/Adresse/Update"

  ''' <summary>
  ''' Writes a new info text into the current row of rsAdresse and sets both the change stamp and
  ''' the last-access stamp to the same user and date. The recordset must already hold the address
  ''' row, because nothing here selects or positions it; sAdrNrGes appears only in the error
  ''' message.
  ''' </summary>
  Friend Function UpdateInfoText(ByVal sAdrNrGes As String, ByVal sInfoText As String, ByVal sUser As String, ByVal dtDate As Date) As Boolean

    Try

      ' The edit runs inside a transaction on dbAdressen, so a failure in Edit or Update is rolled
      ' back in the Catch block before the error is logged.
      dbAdressen.Begintrans()
      With rsAdresse
        .Edit()
        .Field("InfoText") = sInfoText
        .Field("UserAenderung") = sUser
        .Field("DatumAenderung") = dtDate
        .Field("UserLetzterZugriff") = sUser
        .Field("DatumLetzterZugriff") = dtDate
        rsAdresse.Update()
      End With
      dbAdressen.CommitTrans()

      Return True

    Catch ex As Exception

      dbAdressen.RollBack()
      ErrorLog(ex, "Der Infotext zur Adresse '" & sAdrNrGes & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/Adresse/Navigation"

  ''' <summary>
  ''' Selects the first address in key order into rsAdressMin. The subquery picks the smallest
  ''' AdrNrA, and the ORDER BY with TOP 1 then takes the lowest AdrNrN within that group, exposed as
  ''' Adresskuerzel.
  ''' </summary>
  Friend Function QueryAdresseMin() As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAdressMin Is Nothing Then rsAdressMin = New clsConnRS()
      rsAdressMin.Database = dbAdressen

      sSQL = "SELECT TOP 1 AdrNrGes AS Adresskuerzel FROM adrAdressen WHERE AdrNrA = (SELECT MIN(AdrNrA) FROM adrAdressen) ORDER BY AdrNrA ASC, AdrNrN ASC"
      rsAdressMin.SQL(sSQL, "GetAdresseMin", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen des ersten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen des ersten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Mirror of QueryAdresseMin: selects the group with the largest AdrNrA and takes its highest
  ''' AdrNrN, so the result is the last address in (AdrNrA, AdrNrN) order, stored in rsAdressMax.
  ''' </summary>
  Friend Function QueryAdresseMax() As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAdressMax Is Nothing Then rsAdressMax = New clsConnRS()
      rsAdressMax.Database = dbAdressen

      sSQL = "SELECT TOP 1 AdrNrGes AS Adresskuerzel FROM adrAdressen WHERE AdrNrA = (SELECT MAX(AdrNrA) FROM adrAdressen) ORDER BY AdrNrA DESC, AdrNrN DESC"
      rsAdressMax.SQL(sSQL, "GetAdresseMax", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen des letzten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen des letzten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Finds the address that follows (sAdrNrA, nAdrNrN) in ascending order of AdrNrA, then AdrNrN.
  ''' For example, from ("B", 3) it returns B/4 if such a row exists, otherwise the first row whose
  ''' AdrNrA sorts after "B". At the last address the recordset stays empty and the method still
  ''' returns True.
  ''' </summary>
  Friend Function QueryAdresseNext(ByVal sAdrNrA As String,
                                   ByVal nAdrNrN As Integer) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAdressNext Is Nothing Then rsAdressNext = New clsConnRS()
      rsAdressNext.Database = dbAdressen

      ' Apostrophes in sAdrNrA are doubled so the value stays inside the quoted SQL literal.
      ' AdrNrA is compared as a string, so "greater" follows the database collation, while AdrNrN
      ' is inserted as a number.
      sSQL = "SELECT TOP 1 AdrNrGes AS Adresskuerzel" & _
             " FROM adrAdressen" & _
             " WHERE (AdrNrA = '" & Replace(sAdrNrA, "'", "''") & "' AND AdrNrN > " & nAdrNrN & ") OR" & _
             " AdrNrA > '" & Replace(sAdrNrA, "'", "''") & "'" & _
             " ORDER BY AdrNrA ASC, AdrNrN ASC"

      rsAdressNext.SQL(sSQL, "GetAdresseNext", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen des nächsten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen des nächsten Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Finds the address that precedes (sAdrNrA, nAdrNrN): a lower AdrNrN within the same AdrNrA,
  ''' otherwise the highest entry of an earlier AdrNrA. The descending ORDER BY is what makes TOP 1
  ''' the nearest predecessor and not the very first row.
  ''' </summary>
  Friend Function QueryAdressePrev(ByVal sAdrNrA As String,
                                   ByVal nAdrNrN As Integer) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAdressPrev Is Nothing Then rsAdressPrev = New clsConnRS()
      rsAdressPrev.Database = dbAdressen

      sSQL = "SELECT TOP 1 AdrNrGes AS Adresskuerzel" & _
             " FROM adrAdressen" & _
             " WHERE (AdrNrA = '" & Replace(sAdrNrA, "'", "''") & "' AND AdrNrN < " & nAdrNrN & ") OR" & _
             " AdrNrA < '" & Replace(sAdrNrA, "'", "''") & "'" & _
             " ORDER BY AdrNrA DESC, AdrNrN DESC"

      rsAdressPrev.SQL(sSQL, "GetAdressePrev", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen des vorhergehenden Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen des vorhergehenden Adresskürzels!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#End Region

#Region "$Regionen/Anrede"

#Region "$Regionen/Anrede/Delete"

  ''' <summary>
  ''' Deletes the salutation row with the given id inside a transaction; the transaction is rolled
  ''' back if ExecuteSQL fails. An id that matches no row still returns True.
  ''' </summary>
  Friend Function DeleteAnrede(ByVal nAnredeId As Integer) As Boolean

    Dim sSQL As String

    Try

      dbAdressen.Begintrans()
      sSQL = "DELETE FROM adrAnreden WHERE AnredeId = " & nAnredeId.ToString()
      dbAdressen.ExecuteSQL(sSQL, Nothing)
      dbAdressen.CommitTrans()

      Return True

    Catch ex As Exception

      dbAdressen.RollBack()
      ErrorLog(ex, "Fehler beim Löschen der Anrede mit der Id '" & nAnredeId.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/Anrede/Insert"

  ''' <summary>
  ''' Appends a new salutation row through rsAnrede, which must already exist (QueryAnrede creates
  ''' it). The key AnredeId is set here because AnredeDataToRecordset writes only the non-key
  ''' columns. Unlike the delete and reset methods, no transaction is opened.
  ''' </summary>
  Friend Function InsertAnrede(ByRef oNewAnrede As Salutation) As Boolean

    Try

      With rsAnrede
        .AddNew()
        .Field("AnredeId") = oNewAnrede.AnredeID
        ' The helper writes Anrede, AnredeStatus and BriefAnredeId; this step must come after
        ' AddNew and before Update so the values reach the new row.
        AnredeDataToRecordset(oNewAnrede, rsAnrede)
        .Update()
      End With

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Anrede '" & oNewAnrede.Anrede & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/Anrede/Update"

  ''' <summary>
  ''' Overwrites the non-key columns of the row rsAnrede currently points at, normally the row
  ''' loaded by QueryAnrede. AnredeId is left alone, so the key never changes through this path.
  ''' </summary>
  Friend Function UpdateAnrede(ByRef oNewAnrede As Salutation) As Boolean

    Try

      With rsAnrede
        .Edit()
        AnredeDataToRecordset(oNewAnrede, rsAnrede)
        .Update()
      End With

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Anrede '" & oNewAnrede.Anrede & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Copies the salutation's text, status and linked letter-salutation id into the current
  ''' recordset row. It is shared by the insert and update methods so both write the same column
  ''' set; the caller must already have called AddNew or Edit.
  ''' </summary>
  Private Sub AnredeDataToRecordset(ByVal oNewAnrede As Salutation,
                                    ByRef rs As ALVEDOR.Basics.bnNETDbConn.clsConnRS)

    With rs
      .Field("Anrede") = oNewAnrede.Anrede
      .Field("AnredeStatus") = oNewAnrede.Status
      .Field("BriefAnredeId") = oNewAnrede.BriefAnredeID
    End With

  End Sub

#End Region

#Region "$Regionen/Anrede/Reset"

  ''' <summary>
  ''' Sets BriefAnredeId to -1 on every salutation that references the given letter-salutation id,
  ''' inside one transaction, so that no row in adrAnreden still carries that id. If no rows match,
  ''' the method still returns True.
  ''' </summary>
  Friend Function ResetBriefAnredeId(ByVal nBriefAnredeId As Integer) As Boolean

    Dim sSQL As String

    Try

      dbAdressen.Begintrans()

      sSQL = "UPDATE adrAnreden" & _
             " SET BriefAnredeId = -1" & _
             " WHERE BriefAnredeId = " & nBriefAnredeId.ToString()
      dbAdressen.ExecuteSQL(sSQL, Nothing)

      dbAdressen.CommitTrans()

      Return True

    Catch ex As Exception

      dbAdressen.RollBack()
      ErrorLog(ex, "BriefAnredeId '" & nBriefAnredeId.ToString() & "' konnte nicht zurückgesetzt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/Anrede/Select"

  ''' <summary>
  ''' Loads the salutation with the given id, all columns, into rsAnrede. This recordset is also the
  ''' one that InsertAnrede and UpdateAnrede write through, so this call prepares them.
  ''' </summary>
  Friend Function QueryAnrede(ByVal nAnredeID As Integer) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAnrede Is Nothing Then rsAnrede = New clsConnRS()
      rsAnrede.Database = dbAdressen

      sSQL = "SELECT * " & _
             " FROM adrAnreden" & _
             " WHERE AnredeID = " & nAnredeID.ToString() & _
             " ORDER BY Anrede "

      rsAnrede.SQL(sSQL, "GetAnrede", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen der Anrede zur Id '" & nAnredeID.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen der Anrede zur Id '" & nAnredeID.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Loads salutations with AnredeStatus 1 into rsAnreden, sorted by text. The AnredeId &gt; -1
  ''' filter excludes rows with negative ids.
  ''' </summary>
  Friend Function QueryAnreden() As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAnreden Is Nothing Then rsAnreden = New clsConnRS()
      rsAnreden.Database = dbAdressen

      sSQL = "SELECT * " & _
             " FROM adrAnreden" & _
             " WHERE AnredeStatus = " & (1).ToString() & " AND AnredeId > -1" & _
             " ORDER BY Anrede "

      ' QueryAnredenAll fills the same rsAnreden recordset, so whichever of the two methods runs
      ' last decides the contents.
      rsAnreden.SQL(sSQL, "GetAnreden", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler bei Abfragen der Anreden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler bei Abfragen der Anreden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Like QueryAnreden but without the status filter, so inactive salutations are included; rows
  ''' with negative ids are still excluded.
  ''' </summary>
  Friend Function QueryAnredenAll() As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAnreden Is Nothing Then rsAnreden = New clsConnRS()
      rsAnreden.Database = dbAdressen

      sSQL = "SELECT * " & _
             " FROM adrAnreden" & _
             " WHERE AnredeId > -1" & _
             " ORDER BY Anrede "

      rsAnreden.SQL(sSQL, "GetAnredenAll", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler bei Abfragen aller Anreden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler bei Abfragen aller Anreden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Looks up salutation ids by text, either by exact match (opEquals) or by substring (opLike,
  ''' wrapped in % wildcards). For any other operator value no WHERE clause is added, and the query
  ''' returns every AnredeID.
  ''' </summary>
  Friend Function QueryAnredeID(ByVal sAnrede As String,
                                ByVal nOperator As enuOperator) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsAnredeID Is Nothing Then rsAnredeID = New clsConnRS()
      rsAnredeID.Database = dbAdressen

      ' The trailing spaces in each fragment keep the pieces apart when the optional WHERE clause
      ' and the ORDER BY are appended.
      sSQL = "SELECT AnredeID " & _
             " FROM adrAnreden "
      Select Case nOperator
        Case enuOperator.opEquals
          sSQL &= "WHERE Anrede = '" & SQLReplace(sAnrede) & "' "
        Case enuOperator.opLike
          sSQL &= "WHERE Anrede LIKE '%" & SQLReplace(sAnrede) & "%' "
      End Select
      sSQL &= "ORDER BY AnredeID "

      rsAnredeID.SQL(sSQL, "GetAnredeID", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen der ID zur Anrede '" & sAnrede & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen der ID zur Anrede '" & sAnrede & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Computes MAX(AnredeID) + 1 as the next id for a new salutation, placed in rsNewAnredeID for
  ''' InsertAnrede's caller to use. On an empty table, MAX yields NULL in SQL, so NewAnredeID is
  ''' NULL rather than 1.
  ''' </summary>
  Friend Function QueryAnredeIdNext() As Boolean

    Dim RowsAffected As Short

    Try

      If rsNewAnredeID Is Nothing Then rsNewAnredeID = New clsConnRS()
      rsNewAnredeID.Database = dbAdressen

      rsNewAnredeID.SQL("SELECT max(AnredeID) + 1 AS NewAnredeID FROM adrAnreden", "GetNewAnredeID", RowsAffected, 0)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Neue Id zur Anrede konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Neue Id zur Anrede konnte nicht ermittelt werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#End Region

#Region "$Regionen/BriefAnrede"

#Region "$Regionen/BriefAnrede/Insert"

  ''' <summary>
  ''' Appends a new letter salutation through rsBriefAnrede, which QueryBriefAnrede must have
  ''' created. The key BriefAnredeId is set explicitly before the shared helper fills the other
  ''' columns. No transaction is opened.
  ''' </summary>
  Friend Function InsertBriefAnrede(ByRef oNewBriefAnrede As LetterSalutation) As Boolean

    Try

      With rsBriefAnrede
        .AddNew()
        .Field("BriefAnredeId") = oNewBriefAnrede.BriefAnredeID
        BriefAnredeDataToRecordset(oNewBriefAnrede, rsBriefAnrede)
        .Update()
      End With

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Briefanrede '" & oNewBriefAnrede.BriefAnrede & "' konnte nicht gespeichert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/BriefAnrede/Update"

  ''' <summary>
  ''' Rewrites the text and status of the letter salutation that rsBriefAnrede currently holds; the
  ''' key column is not touched.
  ''' </summary>
  Friend Function UpdateBriefAnrede(ByRef oNewBriefAnrede As LetterSalutation) As Boolean

    Try

      With rsBriefAnrede
        .Edit()
        BriefAnredeDataToRecordset(oNewBriefAnrede, rsBriefAnrede)
        .Update()
      End With

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Briefanrede '" & oNewBriefAnrede.BriefAnrede & "' konnte nicht geändert werden!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

  ''' <summary>
  ''' Writes the BriefAnredeRaw property, not BriefAnrede, into the BriefAnrede column, together
  ''' with the status. Both the insert and the update path use it after AddNew or Edit.
  ''' </summary>
  Private Sub BriefAnredeDataToRecordset(ByVal oNewBriefAnrede As LetterSalutation,
                                         ByRef RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS)

    With RS
      .Field("BriefAnrede") = oNewBriefAnrede.BriefAnredeRaw
      .Field("BriefAnredeStatus") = oNewBriefAnrede.Status
    End With

  End Sub

#End Region

#Region "$Regionen/BriefAnrede/Delete"

  ''' <summary>
  ''' Deletes the letter salutation with the given id in a transaction. Salutations that referenced
  ''' it are not changed here; ResetBriefAnredeId clears those references separately.
  ''' </summary>
  Friend Function DeleteBriefAnrede(ByVal nBriefAnredeId As Integer) As Boolean

    Dim sSQL As String

    Try

      dbAdressen.Begintrans()
      sSQL = "DELETE FROM adrBriefAnreden WHERE BriefAnredeId = " & nBriefAnredeId.ToString()
      dbAdressen.ExecuteSQL(sSQL, Nothing)
      dbAdressen.CommitTrans()

      Return True

    Catch ex As Exception

      dbAdressen.RollBack()
      ErrorLog(ex, "Fehler beim Löschen der Briefanrede mit der Id '" & nBriefAnredeId.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#Region "$Regionen/BriefAnrede/Select"

  ''' <summary>
  ''' Loads the letter salutation with the given id into rsBriefAnrede. That recordset is the one
  ''' InsertBriefAnrede and UpdateBriefAnrede write through afterward.
  ''' </summary>
  Friend Function QueryBriefAnrede(ByVal nBriefAnredeID As Integer) As Boolean

    Dim sSQL As String
    Dim RowsAffected As Short

    Try

      If rsBriefAnrede Is Nothing Then rsBriefAnrede = New clsConnRS()
      rsBriefAnrede.Database = dbAdressen

      sSQL = "SELECT *" & _
             " FROM adrBriefAnreden" & _
             " WHERE BriefAnredeID = " & nBriefAnredeID.ToString() & _
             " ORDER BY BriefAnrede "

      rsBriefAnrede.SQL(sSQL, "GetBriefAnrede", RowsAffected, 1)
      If RowsAffected Then
        ErrorLog(Err.GetException(), "Fehler beim Abfragen der Briefanrede zur ID '" & nBriefAnredeID.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
        Return False
      End If

      Return True

    Catch ex As Exception

      ErrorLog(ex, "Fehler beim Abfragen der Briefanrede zur ID '" & nBriefAnredeID.ToString() & "'!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Exclamation, LoginInfo, APP_NAME, AddressService.sLogFile)
      Return False

    End Try

  End Function

#End Region

#End Region

End Class
