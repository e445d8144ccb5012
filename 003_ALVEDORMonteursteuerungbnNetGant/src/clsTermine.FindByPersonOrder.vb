' Queries the appointment table MontStrgTermine, alone or joined with the staff assignment table
' MontStrgPers, in the database whose path DBConnect resolves for DBArten.ConnInfoCenter, and
' loads each matching row into the shared array m_ArrTermine with the count in m_Zaehler. Every
' search method follows the same order: build the SQL text with dates as #MM/dd/yyyy# literals and
' single quotes doubled, resolve the path and dispose the helper, open the database, run the
' query, then fill one clsTermin per row through FillTermin. A query failure reported through
' retVal returns False before the fill starts, which leaves m_ArrTermine and m_Zaehler as they
' were. When nothing matches, only m_Zaehler is reset to 0 and the array keeps its old entries, so
' m_Zaehler is the count to trust.
Imports System.Windows.Forms
Imports ALVEDOR.Basics

Partial Public Class clsTermine

    ''' <summary>
    ''' Searches follow-up appointments whose WVDatum is on or after Wiedervorlagedatum. With an
    ''' empty Benutzerkuerzel all such rows are read. Otherwise the short name is first mapped to a
    ''' staff number in the Personal table of a separate database, and rows whose PersNr equals
    ''' either value are read. Every Exit Function path leaves the Boolean result at its default
    ''' False, and any exception reaching the outer Catch also yields False.
    ''' </summary>
    Public Function FindInfocenter(ByVal Benutzerkuerzel As String, ByVal Wiedervorlagedatum As Date) As Boolean
        Dim Personalnummer As String
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        Try
            rs = New bnNETDbConn.clsConnRS
            retVal = 0

            ' Month, day and year are joined in a fixed order with literal slashes, so the literal
            ' reads month first whatever the culture: 5 March becomes #03/05/ plus the four-digit
            ' year and a closing #. The time of day is dropped, so WVDatum >= compares from
            ' midnight.
            Dim StrDatum As String = "#" & Format(Wiedervorlagedatum, "MM") & "/" & Format(Wiedervorlagedatum, "dd") & "/" & Format(Wiedervorlagedatum, "yyyy") & "#"

            ' Stays empty when the short name is empty or the lookup finds no row; that selects
            ' the query variant that compares PersNr with the short name alone.
            Personalnummer = ""
            If Not Benutzerkuerzel = "" Then
                Dim fnobjlist As New bnNETDbConn.clsConnDB
                Dim fnRs As New bnNETDbConn.clsConnRS
                Dim fnconnectionImmDBPath As New bnNETDBConnect.DBConnect
                ' This helper only resolves the path of the ConnEigeneGrund database, which holds
                ' the Personal table. It is disposed on both the success path and the exception
                ' path.
                fnconnectionImmDBPath.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                Try
                    fnobjlist.OpenDatabase(fnconnectionImmDBPath.GetDBPfad(bnNETDBConnect.DBArten.ConnEigeneGrund), retVal, True)
                    fnconnectionImmDBPath.Dispose()
                    fnconnectionImmDBPath = Nothing
                Catch Ex As Exception
                    Call ErrorLog(Ex, "Fehler beim öffnen der Datenbank (addnew) [clsUsers]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                    fnconnectionImmDBPath.Dispose()
                    fnconnectionImmDBPath = Nothing
                    ' Leaves with False once ErrorLog has been called.
                    Exit Function
                End Try
                ' A nonzero retVal from OpenDatabase marks a failed open that raised no exception;
                ' the user sees a message box and the method returns False.
                If retVal <> 0 Then
                    MsgBox("Datenbank öffnen - - Fehler")
                    Exit Function
                End If
                fnRs = New bnNETDbConn.clsConnRS
                fnRs.Database = fnobjlist
                'Get PersonalId
                Try
                    ' Replace doubles each single quote so the short name stays one SQL string
                    ' literal; ab'c is sent as 'ab''c'.
                    fnRs.SQL("SELECT Personal.BenutzerID,Personal.PersonalNr FROM Personal where Personal.BenutzerID = '" & Replace(Benutzerkuerzel, "'", "''") & "'", "Getper", retVal)
                Catch Ex As Exception
                    Call ErrorLog(Ex, "Fehler beim erstellen des Pernalscts (addnew) [clsusers]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                    Exit Function
                End Try
                If retVal <> 0 Then
                    MsgBox("Daten abfragen - - Fehler")
                    Exit Function
                End If
                ' Only the first matching row is used; if several staff rows share the BenutzerID,
                ' the others are ignored.
                If fnRs.RecordCount > 0 Then
                    Personalnummer = fnRs.Field("PersonalNr")
                    fnRs.MoveNext()
                End If
                fnRs = Nothing
                ' The lookup database is released here, before the ConnInfoCenter database is
                ' opened below.
                fnobjlist.Dispose()
                fnRs = Nothing
            End If
            ' Three query shapes follow: no person filter, the short name alone, or the short name
            ' or the staff number. Each uses INNER JOIN with MontStrgPers, so an appointment
            ' without a person row never appears, and an appointment with several matching person
            ' rows appears once per row. Results are sorted by start, then by end.
            If Benutzerkuerzel = "" Then
                SQL1 = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where WVDatum >= " & StrDatum & " ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
            Else
                If Personalnummer = "" Then
                    SQL1 = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr = '" & Replace(Benutzerkuerzel, "'", "''") & "' and WVDatum >= " & StrDatum & " ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
                Else
                    SQL1 = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where (MontStrgPers.PersNr = '" & Replace(Benutzerkuerzel, "'", "''") & "' or MontStrgPers.PersNr = '" & Replace(Personalnummer, "'", "''") & "') and (WVDatum >= " & StrDatum & ") ORDER BY MontStrgTermine.TerminVon, MontstrgTermine.TerminBis;"
                End If
            End If
            objList = New bnNETDbConn.clsConnDB
            Dim connection As New bnNETDBConnect.DBConnect
            connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

            DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
            ' The appointment tables live in the ConnInfoCenter database, not in the one used for
            ' the staff lookup above.
            DbPath = connection.GetDBPfad(CShort(DBArt))

            connection.Dispose()
            connection = Nothing
            objList.OpenDatabase(DbPath, retVal, False)

            rs.Database = objList
            Try
                ' This call is wrapped so that a throwing query returns False after disposing the
                ' connection; the other search methods let such exceptions reach their caller.
                rs.SQL(SQL1, "findTermineNeu", retVal)
            Catch ex As Exception
                objList.Dispose()
                Exit Function
            End Try
            If retVal <> 0 Then
                objList.Dispose()
                Exit Function
            End If

            ' RecordCount sizes the array: for 3 rows ReDim gives upper bound 2, so slots 0 to 2
            ' are filled in record order. With 0 rows the array is not touched and only the
            ' counter is reset.
            If rs.RecordCount = 0 Then
                m_Zaehler = 0
            Else
                m_Zaehler = rs.RecordCount
                ReDim m_ArrTermine(rs.RecordCount - 1)
                Dim i As Integer = 0
                ' The loop runs until EOF rather than counting to RecordCount, so the index stays
                ' in range only while the two agree.
                Do While rs.EOF = False
                    objTermin = New clsTermin
                    FillTermin(objTermin, rs)
                    m_ArrTermine(i) = objTermin
                    i = i + 1
                    rs.MoveNext()
                Loop
            End If
            retVal = 0
            rs = Nothing
            SQL1 = Nothing
            objList.Dispose()
        Catch
            FindInfocenter = False
            Exit Function
        End Try
        FindInfocenter = True
    End Function

    ''' <summary>
    ''' Loads appointment objterminID.TerminID if its Typ equals Filter and it overlaps the date
    ''' range. It returns False when the query fails.
    ''' </summary>
    Public Function FindFilter(ByRef objterminID As clsTermin, ByRef Filter As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS

        Dim StrDatumErsterTag As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        Dim StrDatumLetzterTag As String = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"

        ' The four Or branches cover an appointment lying inside the range, spanning it, running
        ' across its start and running across its end. Together they match every appointment that
        ' touches Firstdate to LastDate, edges included. The time of day is dropped: the first bound is
        ' midnight at the start of Firstdate, the last one the end of LastDate (23:59:59).
        SQL1 = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and Typ = '" & Replace(Filter, "'", "''") & "' and ((TerminVon >= " & StrDatumErsterTag & " and TerminBis <= " & StrDatumLetzterTag & ") or (TerminVon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumLetzterTag & ") or (Terminvon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumErsterTag & ") or (Terminvon <= " & StrDatumLetzterTag & " and TerminBis >= " & StrDatumLetzterTag & "))  ORDER BY TerminID;"

        objList = New bnNETDbConn.clsConnDB

        Dim connection As New bnNETDBConnect.DBConnect
        connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
        DbPath = connection.GetDBPfad(CShort(DBArt))
        connection.Dispose()
        connection = Nothing

        objList.OpenDatabase(DbPath, retVal, False)

        rs.Database = objList
        ' No Try guards this call, so an exception from the query propagates to the caller; only a
        ' nonzero retVal returns False.
        rs.SQL(SQL1, "findTermine", retVal)
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If
        ' The query filters on one TerminID, so after a True return an m_Zaehler of 0 means no row
        ' with that ID has Typ equal to Filter and touches the range.
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrTermine(rs.RecordCount - 1)
            Dim i As Integer = 0
            Do While rs.EOF = False
                objTermin = New clsTermin
                Call FillTermin(objTermin, rs)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs = Nothing
        objList.Dispose()
        Return (True)
    End Function

    ''' <summary>
    ''' Works as a query by example over an appointment: the fields of objterminID decide which of
    ''' three query shapes is built. Find is set to True only on the path that reaches the fill, and
    ''' every other exit returns the default False.
    ''' </summary>
    Public Function Find(ByRef objterminID As clsTermin) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS
        ' A TerminID of -1 runs no query, leaves the result list as it was and returns False, as
        ' a failed query does. Above 0 it looks up that one ID; 0 or any
        ' other negative value searches by the filled-in fields below.
        If objterminID.TerminID = -1 Then
            rs = Nothing
        Else
            If objterminID.TerminID > 0 Then
                SQL1 = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " ORDER BY TerminID;"
            Else
                If objterminID.PersNr = "" Then
                    ' Every row with a nonzero ID meets TerminID <> 0. The condition gives the
                    ' WHERE clause a fixed start, so each optional filter below can be appended
                    ' with a leading AND.
                    SQL1 = "SELECT * FROM MontStrgTermine WHERE TerminID <> " & CStr(0) & " "
                    ' Only non-empty fields add a condition. With TypNr 42 and Art X set and the
                    ' rest empty, the text ends in AND TypNr = '42' AND Art ='X' ORDER BY
                    ' TerminVon desc, newest start first. With all four empty, every appointment
                    ' with a nonzero TerminID is returned.
                    If Not objterminID.TypNr = "" Then SQL1 = SQL1 & "AND TypNr = '" & Replace(objterminID.TypNr, "'", "''") & "' "
                    If Not objterminID.WartTerminNr = "" Then SQL1 = SQL1 & "AND WartTerminNr = '" & Replace(objterminID.WartTerminNr, "'", "''") & "' "
                    If Not objterminID.Typ = "" Then SQL1 = SQL1 & "AND Typ = '" & Replace(objterminID.Typ, "'", "''") & "' "
                    If Not objterminID.Art = "" Then SQL1 = SQL1 & "AND Art ='" & Replace(objterminID.Art, "'", "''") & "' "
                    SQL1 = SQL1 & "ORDER BY TerminVon desc"
                Else
                    ' Despite the LEFT JOIN, the WHERE test on MontStrgPers.PersNr drops rows with
                    ' no matching person, because a null PersNr never equals the given value. The
                    ' result is the appointments assigned to that staff number, with PersNr as the
                    ' first column.
                    SQL1 = "SELECT MontStrgPers.PersNr, MontStrgTermine.* FROM MontStrgTermine LEFT JOIN MontStrgPers ON MontstrgTermine.TerminID = MontStrgPers.fkTerminID WHERE MontStrgPers.PersNr='" & Replace(objterminID.PersNr, "'", "''") & "' "
                    If Not objterminID.TypNr = "" Then SQL1 = SQL1 & "AND TypNr = '" & Replace(objterminID.TypNr, "'", "''") & "' "
                    If Not objterminID.WartTerminNr = "" Then SQL1 = SQL1 & "AND WartTerminNr = '" & Replace(objterminID.WartTerminNr, "'", "''") & "' "
                    If Not objterminID.Typ = "" Then SQL1 = SQL1 & "AND Typ = '" & Replace(objterminID.Typ, "'", "''") & "' "
                    If Not objterminID.Art = "" Then SQL1 = SQL1 & "AND Art ='" & Replace(objterminID.Art, "'", "''") & "' "
                    SQL1 = SQL1 & "ORDER BY TerminVon desc"
                End If
            End If
            objList = New bnNETDbConn.clsConnDB
            Dim connection As New bnNETDBConnect.DBConnect
            connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

            DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
            DbPath = connection.GetDBPfad(CShort(DBArt))
            connection.Dispose()
            connection = Nothing

            objList.OpenDatabase(DbPath, retVal, False)

            rs.Database = objList
            rs.SQL(SQL1, "findTermine", retVal)
            ' A failed query returns the default False and leaves the earlier results in place.
            If retVal <> 0 Then
                objList.Dispose()
                Exit Function
            End If
            If rs.RecordCount = 0 Then
                m_Zaehler = 0
            Else
                m_Zaehler = rs.RecordCount
                ReDim m_ArrTermine(rs.RecordCount - 1)
                Dim i As Integer = 0
                Do While rs.EOF = False
                    objTermin = New clsTermin
                    Call FillTermin(objTermin, rs)
                    m_ArrTermine(i) = objTermin
                    i = i + 1
                    rs.MoveNext()
                Loop
            End If
            rs = Nothing
            objList.Dispose()
            Find = True
        End If
    End Function

    ''' <summary>
    ''' Loads one staff member's appointments that overlap the date range, with the same four-branch
    ''' overlap test and whole-day bounds as FindFilter.
    ''' </summary>
    Public Function Find(ByRef PersNr As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS

        Dim StrDatumErsterTag As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        Dim StrDatumLetzterTag As String = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"

        ' The staff filter and the four overlap branches are joined by AND, so a row must belong
        ' to PersNr and also touch the range. With no ORDER BY, the row order is left to the
        ' database.
        SQL1 = "SELECT MontStrgTermine.*, MontStrgPers.PersNr FROM MontStrgTermine INNER JOIN MontStrgPers ON MontstrgTermine.TerminID = MontStrgPers.fkTerminID WHERE (((MontStrgPers.PersNr)='" & Replace(PersNr, "'", "''") & "')) and ((TerminVon >= " & StrDatumErsterTag & " and TerminBis <= " & StrDatumLetzterTag & ") or (TerminVon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumLetzterTag & ") or (Terminvon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumErsterTag & ") or (Terminvon <= " & StrDatumLetzterTag & " and TerminBis >= " & StrDatumLetzterTag & "));"

        objList = New bnNETDbConn.clsConnDB

        Dim connection As New bnNETDBConnect.DBConnect
        connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
        DbPath = connection.GetDBPfad(CShort(DBArt))
        connection.Dispose()
        connection = Nothing

        objList.OpenDatabase(DbPath, retVal, True)

        rs.Database = objList
        ' Exceptions from the query are not caught here and reach the caller; only a nonzero
        ' retVal returns False.
        rs.SQL(SQL1, "findTermine", retVal)
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrTermine(rs.RecordCount - 1)
            Dim i As Integer = 0
            Do While rs.EOF = False
                objTermin = New clsTermin
                Call FillTermin(objTermin, rs)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs = Nothing
        objList.Dispose()
        Return (True)
    End Function

    ''' <summary>
    ''' Both bound strings pass through DatumLiteral while the SQL is built. Text that is neither a
    ''' date nor a number throws ArgumentException before any database is opened, and that exception
    ''' is not caught here. The person is taken from objuser.PersNr.
    ''' </summary>
    Public Function Find(ByRef objuser As clsUser, ByRef terminvon As String, ByRef terminbis As String) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS

        ' Returns the appointments of the person that start on or after terminvon and end on or
        ' before terminbis.
        SQL1 = "SELECT MontStrgTermine.*, MontStrgPers.PersNr, *FROM MontStrgTermine INNER JOIN MontStrgPers ON MontstrgTermine.TerminID = MontStrgPers.fkTerminID WHERE MontstrgTermine.TerminVon >= " & DatumLiteral(terminvon) & " AND MontStrgPers.PersNr = '" & Replace(objuser.PersNr, "'", "''") & "' AND MontstrgTermine.TerminBis <= " & DatumLiteral(terminbis) & ";"

        objList = New bnNETDbConn.clsConnDB

        Dim connection As New bnNETDBConnect.DBConnect
        connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
        DbPath = connection.GetDBPfad(CShort(DBArt))
        connection.Dispose()
        connection = Nothing

        objList.OpenDatabase(DbPath, retVal, False)

        rs.Database = objList
        rs.SQL(SQL1, "findTermine", retVal)
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrTermine(rs.RecordCount - 1)
            Dim i As Integer = 0
            Do While rs.EOF = False
                objTermin = New clsTermin
                Call FillTermin(objTermin, rs)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs = Nothing
        objList.Dispose()
        Return (True)
    End Function

    ''' <summary>
    ''' Finds the appointments of one order, matched on Typ equal to AuftragsArt and TypNr equal to
    ''' Auftragsnummer.
    ''' </summary>
    Public Function Find(ByRef Auftragsnummer As String, ByRef AuftragsArt As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS

        'Suchbedingungen
        If Firstdate.Year < 1900 Or LastDate.Year < 1900 Then
            ' If either date lies before the year 1900, as an unset Date with year 1 does, the
            ' date filter is dropped and all appointments of the order are returned.
            SQL1 = "SELECT MontStrgTermine.* FROM[MontStrgTermine]WHERE MontstrgTermine.Typ = '" & Replace(AuftragsArt, "'", "''") & "' AND MontstrgTermine.TypNr = '" & Replace(Auftragsnummer, "'", "''") & "';"
        Else
            Dim StrDatumErsterTag As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
            Dim StrDatumLetzterTag As String = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"

            ' Otherwise the same whole-day bounds and four-branch overlap test as in FindFilter
            ' restrict the order's appointments to the range.
            SQL1 = "SELECT MontStrgTermine.* FROM[MontStrgTermine]WHERE MontstrgTermine.Typ = '" & Replace(AuftragsArt, "'", "''") & "' AND MontstrgTermine.TypNr = '" & Replace(Auftragsnummer, "'", "''") & "' and ((TerminVon >= " & StrDatumErsterTag & " and TerminBis <= " & StrDatumLetzterTag & ") or (TerminVon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumLetzterTag & ") or (Terminvon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumErsterTag & ") or (Terminvon <= " & StrDatumLetzterTag & " and TerminBis >= " & StrDatumLetzterTag & "));"

        End If

        objList = New bnNETDbConn.clsConnDB

        Dim connection As New bnNETDBConnect.DBConnect
        connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
        DbPath = connection.GetDBPfad(CShort(DBArt))
        connection.Dispose()
        connection = Nothing

        objList.OpenDatabase(DbPath, retVal, False)

        rs.Database = objList
        rs.SQL(SQL1, "findTermine", retVal)
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrTermine(rs.RecordCount - 1)
            Dim i As Integer = 0
            Do While rs.EOF = False
                objTermin = New clsTermin
                Call FillTermin(objTermin, rs)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs = Nothing
        objList.Dispose()
        Return (True)
    End Function

    ''' <summary>
    ''' Turns a bound given as text into a SQL operand: a #-delimited date literal with the time
    ''' included, or an unquoted number, or else it throws ArgumentException.
    ''' </summary>
    Private Shared Function DatumLiteral(ByVal Wert As String) As String
        ' Nothing becomes an empty string, which fails both parses below and ends in the
        ' ArgumentException.
        Dim Text As String = If(Wert, "").Trim()
        Dim Datum As Date
        Dim Zahl As Double
        ' Surrounding # signs are stripped, so a caller may pass either a bare date or a ready
        ' literal. The length check stops a lone # from counting as both ends; such a value then
        ' fails to parse.
        If Text.Length >= 2 AndAlso Text.StartsWith("#") AndAlso Text.EndsWith("#") Then
            Text = Text.Substring(1, Text.Length - 2).Trim()
        End If
        ' Parsing uses the invariant culture, which reads slashed dates month first, so 03/05 is 5
        ' March whatever the user's settings. The output quotes its separators so they stay / and
        ' : in any culture, and it always carries the time: 5 March at 08:30 becomes #03/05/ plus
        ' the year and 08:30:00#.
        If Date.TryParse(Text, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, Datum) Then
            Return "#" & Datum.ToString("MM'/'dd'/'yyyy HH':'mm':'ss", System.Globalization.CultureInfo.InvariantCulture) & "#"
        End If
        ' Text that is a number rather than a date is returned without # signs in round-trip form,
        ' so 45000.5 stays 45000.5 with no digits lost, and the column is compared with that
        ' number.
        If Double.TryParse(Text, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, Zahl) Then
            Return Zahl.ToString("R", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Throw New ArgumentException("Ungültiges Datum: " & Wert)
    End Function

    ''' <summary>
    ''' Finds all appointments, of any person, that touch the span from Firstdate to LastDate at the
    ''' given times, using the four-branch overlap test. No staff table is joined, so each
    ''' appointment appears once.
    ''' </summary>
    Public Function FindUeberschneidungen(ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim SQL1 As String
        Dim retVal As Short
        Dim rs As bnNETDbConn.clsConnRS
        Dim objList As bnNETDbConn.clsConnDB
        Dim objTermin As clsTermin
        Dim DbPath As String
        Dim DBArt As Integer

        rs = New bnNETDbConn.clsConnRS

        ' Here the time of day is kept, so the bounds are exact instants rather than whole days. The
        ' date part has a fixed order, while ToLongTimeString follows the current culture's long
        ' time pattern.
        Dim StrDatumErsterTag As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & " " & Firstdate.ToLongTimeString & "#"
        Dim StrDatumLetzterTag As String = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " " & LastDate.ToLongTimeString & "#"

        'Ueberschneidung!!
        SQL1 = "SELECT MontStrgTermine.* FROM[MontStrgTermine]WHERE ((TerminVon >= " & StrDatumErsterTag & " and TerminBis <= " & StrDatumLetzterTag & ") or (TerminVon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumLetzterTag & ") or (Terminvon <= " & StrDatumErsterTag & " and TerminBis >= " & StrDatumErsterTag & ") or (Terminvon <= " & StrDatumLetzterTag & " and TerminBis >= " & StrDatumLetzterTag & "));"

        objList = New bnNETDbConn.clsConnDB

        Dim connection As New bnNETDBConnect.DBConnect
        connection.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        DBArt = bnNETDBConnect.DBArten.ConnInfoCenter
        DbPath = connection.GetDBPfad(CShort(DBArt))
        connection.Dispose()
        connection = Nothing

        objList.OpenDatabase(DbPath, retVal, False)
        ' Only this method checks retVal right after opening; a failed open returns False without
        ' running the query.
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If

        rs.Database = objList
        rs.SQL(SQL1, "findTermine", retVal)
        If retVal <> 0 Then
            objList.Dispose()
            Return (False)
        End If
        If rs.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rs.RecordCount
            ReDim m_ArrTermine(rs.RecordCount - 1)
            Dim i As Integer = 0
            Do While rs.EOF = False
                objTermin = New clsTermin
                Call FillTermin(objTermin, rs)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rs.MoveNext()
            Loop
        End If
        rs = Nothing
        objList.Dispose()
        Return (True)
    End Function


End Class
