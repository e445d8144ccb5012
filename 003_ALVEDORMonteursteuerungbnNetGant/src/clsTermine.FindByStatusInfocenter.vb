' Loads appointments from the MontStrgTermine table of the Gantt database into the class's
' m_ArrTermine array, with m_Zaehler holding the row count. Find builds a Jet SQL statement
' filtered by type, BTyp, status lists and a date range; SqlZahl and SqlInListe check and
' normalise the numeric and list parts before they are placed into the SQL text. FindInfocenter
' first looks up a personnel number for a user code in the startup database, then loads the
' appointments assigned to either that code or that number. Both methods report failure by
' returning False and leave the previous results in place when the query itself fails.
Imports System.Windows.Forms

Imports ALVEDOR.Basics
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETListClientHelper
Imports ALVEDOR.Basics.bnNETPdfTools

Partial Public Class clsTermine
    Implements IDisposable

    ''' <summary>
    ''' Checks that Wert is a plain decimal number before it is put into SQL text, and returns the
    ''' trimmed original text rather than a reformatted number. Only a leading sign and a '.'
    ''' decimal point are allowed, in invariant culture: "  -3.5 " gives "-3.5", while "1,5", "1e3"
    ''' or an empty string throw ArgumentException.
    ''' </summary>
    Private Shared Function SqlZahl(ByVal Wert As String) As String
        Dim zahl As Decimal
        Wert = Wert.Trim()
        If Not Decimal.TryParse(Wert, System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowDecimalPoint, _
                                System.Globalization.CultureInfo.InvariantCulture, zahl) Then
            Throw New ArgumentException("Ungültiger Zahlenwert")
        End If
        Return Wert
    End Function

    ''' <summary>
    ''' Rebuilds a comma-separated list for an SQL IN (...) clause, token by token. A token that
    ''' starts with ' or " is copied exactly as written, including its quotes, up to its matching
    ''' closing quote; a doubled quote inside it counts as an escaped quote and does not end the
    ''' token. Any other token must pass SqlZahl. Example: " 'A', 3 ,'O''K'" becomes "'A',3,'O''K'".
    ''' An unterminated quote, text after a closing quote other than a comma, an empty element
    ''' ("1,,2") or a trailing comma ("1,") throws ArgumentException.
    ''' </summary>
    Private Shared Function SqlInListe(ByVal Liste As String) As String
        Dim teile As New System.Collections.Generic.List(Of String)
        Dim pos As Integer = 0
        Do
            Do While pos < Liste.Length AndAlso Char.IsWhiteSpace(Liste(pos))
                pos += 1
            Loop
            If pos < Liste.Length AndAlso (Liste(pos) = "'"c OrElse Liste(pos) = """"c) Then
                Dim q As Char = Liste(pos)
                Dim start As Integer = pos
                pos += 1
                Do
                    ' Reaching the end before the closing quote means the quoted token was never
                    ' closed.
                    If pos >= Liste.Length Then Throw New ArgumentException("Ungültige Werteliste")
                    If Liste(pos) = q Then
                        ' A doubled quote character is skipped as a pair, so 'O''K' stays one
                        ' token.
                        If pos + 1 < Liste.Length AndAlso Liste(pos + 1) = q Then
                            pos += 2
                        Else
                            pos += 1
                            Exit Do
                        End If
                    Else
                        pos += 1
                    End If
                Loop
                teile.Add(Liste.Substring(start, pos - start))
            Else
                ' An unquoted token runs to the next comma; SqlZahl trims the spaces around it.
                Dim ende As Integer = Liste.IndexOf(","c, pos)
                If ende < 0 Then ende = Liste.Length
                teile.Add(SqlZahl(Liste.Substring(pos, ende - pos)))
                pos = ende
            End If
            Do While pos < Liste.Length AndAlso Char.IsWhiteSpace(Liste(pos))
                pos += 1
            Loop
            ' The loop ends only at the end of the input right after a complete token, so the
            ' input must not end with a separator.
            If pos >= Liste.Length Then Exit Do
            If Liste(pos) <> ","c Then Throw New ArgumentException("Ungültige Werteliste")
            pos += 1
        Loop
        Return String.Join(",", teile.ToArray())
    End Function
    ''' <summary>
    ''' Loads every appointment overlapping Firstdate..LastDate, optionally narrowed by Typ or BTyp
    ''' and by the Status/BStatus lists, into m_ArrTermine. An empty string means "no filter" for
    ''' each argument. Invalid BTyp, Status or BStatus text throws ArgumentException before any
    ''' database is opened. Otherwise the method returns False if the query throws or reports an
    ''' error code, and True after the array has been filled.
    ''' </summary>
    Public Function Find(ByVal Typ As String, ByVal BTyp As String, ByVal Status As String, _
                         ByVal BStatus As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim rsObj As bnNETDbConn.clsConnRS 'Recordsetobjekt
        Dim dbObj As bnNETDbConn.clsConnDB 'Datenbankobjekt
        Dim hdbObj As bnNETDBConnect.DBConnect 'Steuerung für die Datenbank
        Dim err As Short 'Fehlercode
        Dim sql As String = "" 'Sql-Statement
        Dim DBPfad As String
        Dim fdate As String
        Dim ldate As String
        Dim tobj As clsTermin
        rsObj = New bnNETDbConn.clsConnRS
        err = 0
        ' Typ is placed between single quotes in the SQL, so embedded quotes are doubled.
        Typ = Replace(Typ, "'", "''")
        ' BTyp is placed unquoted and must therefore be a number; Status and BStatus go into IN
        ' (...) lists.
        If BTyp <> "" Then BTyp = SqlZahl(BTyp)
        If Status <> "" Then Status = SqlInListe(Status)
        If BStatus <> "" Then BStatus = SqlInListe(BStatus)
        ' Jet date literal in month/day/year order built from separate parts, so the user's date
        ' format does not change it. The time of day is dropped, and the whole date is compared:
        ' the range runs from midnight of Firstdate to the end of LastDate (23:59:59).
        fdate = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        ldate = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"
        ' The four date conditions used in every statement below together match any appointment
        ' that overlaps the range: it lies inside it, covers it, spans Firstdate, or spans the end
        ' of LastDate.
        If Status = "" And BStatus = "" Then
            If Typ = "" And BTyp = "" Then
                sql = "select * from MontStrgTermine where ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            ElseIf Typ <> "" Then
                sql = "select * from MontStrgTermine where Typ = '" & Typ & _
                    "' and ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            End If
            ' This check runs after the Typ branch, so when both Typ and BTyp are given, this
            ' statement replaces the Typ one and only BTyp is used as the filter.
            If BTyp <> "" Then
                sql = "select * from MontStrgTermine where BTyp = " & BTyp & _
                    " and ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            End If
        ElseIf Status <> "" And BStatus <> "" Then
            ' With both status lists given, a row matches if either its BStatus or its Status is
            ' in its list.
            If Typ = "" And BTyp = "" Then
                sql = "select * from MontStrgTermine where ([BStatus] in (" & _
                    BStatus & ") or [Status] in (" & Status & _
                    ")) and ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            ElseIf Typ <> "" Then
                sql = "select * from MontStrgTermine where Typ = '" & Typ & _
                    "' and ([Status] in (" & Status & _
                    ") or[BStatus] in (" & BStatus & _
                    ")) and ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            End If
            ' As above, a given BTyp overrides a given Typ.
            If BTyp <> "" Then
                sql = "select * from MontStrgTermine where BTyp = " & BTyp & _
                    " and ([Status] in (" & Status & _
                    ") or [BStatus] in (" & BStatus & _
                    ")) and ((TerminVon >= " & fdate & _
                    " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                    " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                    " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                    " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
            End If
        Else
            ' Exactly one of Status and BStatus is set here; whichever one is set selects the IN
            ' column.
            If Typ = "" And BTyp = "" Then
                If Status = "" Then
                    sql = "select * from MontStrgTermine where [BStatus] in (" & _
                        BStatus & ") and ((TerminVon >= " & fdate & _
                        " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                        " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                        " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                        " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                Else
                    sql = "select * from MontStrgTermine where [Status] in (" & _
                        Status & _
                        ") and ((TerminVon >= " & fdate & _
                        " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                        " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                        " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                        " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                End If
            Else
                If Typ <> "" Then
                    If Status = "" Then
                        sql = "select * from MontStrgTermine where Typ = '" & Typ & _
                            "' and [BStatus] in (" & BStatus & _
                            ") and ((TerminVon >= " & fdate & _
                            " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                            " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                            " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                            " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                    Else
                        sql = "select * from MontStrgTermine where Typ = '" & Typ & _
                            "' and [Status] in (" & Status & _
                            ") and ((TerminVon >= " & fdate & _
                            " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                            " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                            " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                            " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                    End If
                End If
                ' When both Typ and BTyp are set, this statement is the one that remains.
                If BTyp <> "" Then
                    If Status = "" Then
                        sql = "select * from MontStrgTermine where BTyp = " & BTyp & _
                            " and [BStatus] in (" & BStatus & _
                            ") and ((TerminVon >= " & fdate & _
                            " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                            " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                            " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                            " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                    Else
                        sql = "select * from MontStrgTermine where BTyp = " & BTyp & _
                            " and [Status] in (" & Status & _
                            ") and ((TerminVon >= " & fdate & _
                            " and TerminBis <= " & ldate & ") or (TerminVon <= " & fdate & _
                            " and TerminBis >= " & ldate & ") or (Terminvon <= " & fdate & _
                            " and TerminBis >= " & fdate & ") or (Terminvon <= " & ldate & _
                            " and TerminBis >= " & ldate & ")) ORDER BY TerminID;"
                    End If
                End If
            End If
        End If
        dbObj = New bnNETDbConn.clsConnDB
        hdbObj = New bnNETDBConnect.DBConnect
        ' The Gantt database path comes from the shared application settings; the helper is
        ' disposed as soon as the path is known.
        hdbObj.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten)
        DBPfad = hdbObj.GetDBPfad(bnNETDBConnect.DBArten.DBGantt)
        hdbObj.Dispose()
        hdbObj = Nothing
        dbObj.OpenDatabase(DBPfad, err, False, "", "")
        rsObj.Database = dbObj
        Try
            ' An exception from the query and a non-zero error code are both treated as failure;
            ' the connection is closed and the earlier contents of m_ArrTermine and m_Zaehler stay
            ' unchanged.
            rsObj.SQL((sql), "findTermineNeu", err, 0)
        Catch ex As Exception
            dbObj.Dispose()
            Return False
        End Try
        If err <> 0 Then
            dbObj.Dispose()
            Return False
        End If
        ' With no rows, only the counter is reset; the array keeps its previous size and elements,
        ' so callers must read m_Zaehler rather than the array's length.
        If rsObj.RecordCount = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rsObj.RecordCount
            ' The array is sized from RecordCount and filled in query order, which is by TerminID.
            ReDim m_ArrTermine(rsObj.RecordCount - 1)
            Dim i As Integer = 0
            Do While Not rsObj.EOF()
                tobj = New clsTermin
                ' Rows are converted with FillTerminFAST here, while FindInfocenter uses
                ' FillTermin.
                FillTerminFAST(tobj, rsObj)
                m_ArrTermine(i) = tobj
                i = i + 1
                rsObj.MoveNext(1)
            Loop
        End If
        err = 0
        rsObj = Nothing
        sql = Nothing
        dbObj.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Loads the appointments of one person that overlap Firstdate..LastDate, or those of all
    ''' persons when Benutzerkuerzel is empty, into m_ArrTermine. Any exception inside the body
    ''' makes it return False; the early Exit Function paths return False as well, since the Boolean
    ''' result has not been set at that point.
    ''' </summary>
    Public Function FindInfocenter(ByVal Benutzerkuerzel As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Try
            Dim rsObj As bnNETDbConn.clsConnRS 'Recordsetobjekt
            Dim dbObj As bnNETDbConn.clsConnDB 'Datenbankobjekt
            Dim hdbObj As New bnNETDBConnect.DBConnect 'Steuerung für die Datenbank
            Dim err As Short 'Fehlercode
            Dim sql As String 'Sql-Statement
            Dim DBPfad As String
            Dim fdate As String
            Dim tobj As clsTermin
            Dim persnr As String
            Dim ldate As String

            rsObj = New bnNETDbConn.clsConnRS
            err = 0
            Benutzerkuerzel = Replace(Benutzerkuerzel, "'", "''")
            Firstdate.ToLongTimeString()
            ' Unlike Find, the time of day of both bounds is kept, so the range runs between the
            ' exact instants given.
            fdate = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & " " & Firstdate.ToLongTimeString() & "#"
            ldate = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " " & LastDate.ToLongTimeString() & "#"
            persnr = ""
            ' The user code is mapped to a personnel number through the Personal table of the
            ' startup database, so appointments stored under either key can be found.
            If Not Benutzerkuerzel = "" Then
                Dim dbmand As New bnNETDbConn.clsConnDB
                Dim rsmand As New bnNETDbConn.clsConnRS
                Dim dbmand_path As String
                Dim hdbMand As New bnNETDBConnect.DBConnect
                hdbMand.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten)
                Try
                    dbmand_path = hdbMand.GetDBPfad(bnNETDBConnect.DBArten.DBStartup)
                    ' The startup database is opened with True as the third argument, while the
                    ' Gantt database below is opened with False.
                    dbmand.OpenDatabase(dbmand_path, err, True, "", "")
                    hdbMand.Dispose()
                    hdbMand = Nothing
                Catch ex As Exception
                    ErrorLog(ex, "Fehler beim öffnen der Datenbank (addnew) [clsUsers]", enuLogType.Full, _
                                       enuMessageType.MessageAndError, MessageBoxIcon.Warning, LoginInfo, AppPath, "Monteursteuerung.log")
                    hdbMand.Dispose()
                    hdbMand = Nothing
                    Exit Function
                End Try
                ' A non-zero error code after opening shows a message box and ends the search with
                ' False.
                If err > 0 Then
                    MsgBox("Datenbank öffnen - - Fehler")
                    Exit Function
                End If
                rsmand = New bnNETDbConn.clsConnRS
                rsmand.Database = dbmand
                Try
                    rsmand.SQL("SELECT Personal.BenutzerID,Personal.PersonalNr FROM Personal where Personal.BenutzerID = '" & Benutzerkuerzel & "'", "Getper", err, 0)
                Catch ex As Exception
                    ErrorLog(ex, "Fehler beim erstellen des Pernalscts (addnew) [clsusers]", enuLogType.Full, _
                                       enuMessageType.MessageAndError, MessageBoxIcon.Warning, LoginInfo, AppPath, "Monteursteuerung.log")
                    Exit Function
                End Try
                If err > 0 Then
                    MsgBox("Daten abfragen - - Fehler")
                    Exit Function
                End If
                ' Only the first matching Personal row is used; its number is quote-escaped
                ' because it is placed between single quotes in the SQL.
                If rsmand.RecordCount > 0 Then
                    persnr = Replace(CStr(rsmand.Field("PersonalNr")), "'", "''")
                    rsmand.MoveNext(1)
                End If
                rsmand = Nothing
                dbmand.Dispose()
                rsmand = Nothing
            End If
            ' Three cases: no user (all appointments), a user without a personnel number (match
            ' PersNr on the code only), and a user with a number (match PersNr on either value).
            If Benutzerkuerzel = "" Then
                ' The inner join returns an appointment once for each matching MontStrgPers row,
                ' so an appointment with several assigned persons can appear several times when no
                ' user filter is given. Overlap is tested with a single condition: it starts
                ' before the range ends and ends after the range starts.
                sql = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where (TerminVon <= " & ldate & _
                    " and TerminBis >= " & fdate & ") ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
            ElseIf persnr = "" Then
                sql = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr = '" & Benutzerkuerzel & "' and (TerminVon <= " & ldate & _
                    " and TerminBis >= " & fdate & ") ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
            Else
                sql = "select * from MontStrgTermine INNER JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where (MontStrgPers.PersNr = '" & Benutzerkuerzel & "' or MontStrgPers.PersNr = '" & persnr & "') and (TerminVon <= " & ldate & _
                    " and TerminBis >= " & fdate & ") ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
            End If

            dbObj = New bnNETDbConn.clsConnDB
            hdbObj = New bnNETDBConnect.DBConnect
            hdbObj.Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten)
            DBPfad = hdbObj.GetDBPfad(bnNETDBConnect.DBArten.DBGantt)
            hdbObj.Dispose()
            hdbObj = Nothing
            ' From here on the steps match those in Find: open the Gantt database, run the query,
            ' and treat an exception or a non-zero error code as failure without changing the
            ' earlier results.
            dbObj.OpenDatabase(DBPfad, err, False, "", "")
            rsObj.Database = dbObj
            Try
                rsObj.SQL((sql), "findTermineNeu", err, 0)
            Catch ex As Exception
                dbObj.Dispose()
                Return False
            End Try
            If err <> 0 Then
                dbObj.Dispose()
                Return False
            End If
            ' With no rows, only m_Zaehler is reset and the old array contents are kept.
            If rsObj.RecordCount = 0 Then
                m_Zaehler = 0
            Else
                m_Zaehler = rsObj.RecordCount
                ' Rows are stored in order of start time, then end time, as the ORDER BY sets.
                ReDim m_ArrTermine(rsObj.RecordCount - 1)
                Dim i As Integer = 0
                Do While Not rsObj.EOF()
                    tobj = New clsTermin
                    FillTermin(tobj, rsObj)
                    m_ArrTermine(i) = tobj
                    i = i + 1
                    rsObj.MoveNext(1)
                Loop
            End If
            err = 0
            rsObj = Nothing
            sql = Nothing
            dbObj.Dispose()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
End Class
