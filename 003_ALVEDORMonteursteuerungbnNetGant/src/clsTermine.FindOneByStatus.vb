Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETBase
Imports ALVEDOR.Basics.bnNETDbBase

Imports System.io

Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Partial Public Class clsTermine

    ''' <summary>
    ''' Loads the appointments that have the TerminID of objterminID and overlap the date range,
    ''' applying the same optional Typ, BTyp, Status and BStatus filters as the Find overload
    ''' without an appointment argument. Only objterminID.TerminID is read, and the argument itself
    ''' is not changed. The rows replace m_ArrTermine, and their count goes into m_Zaehler. The
    ''' function returns False only when the query throws or reports an error code.
    ''' </summary>
    Public Function Find(ByRef objterminID As clsTermin, ByVal Typ As String, ByVal BTyp As String, ByVal Status As String, ByVal BStatus As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean
        Dim objDBConnect As DBConnect
        Dim objDBConn As clsConnDB
        Dim intDBErrVal As Short ' Rückgabewert aus der DB
        Dim objTermin As clsTermin
        Dim rsTermine As New clsConnRS
        intDBErrVal = 0
        ' Each date part is formatted separately, so the literal keeps month/day/year order in any
        ' user locale. The time of Firstdate is dropped, and LastDate is extended to 23:59:59 so
        ' that its whole day belongs to the range.
        Dim strVon As String = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        Dim strBis As String = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"

        Dim sSQL As String = ""
        Dim m_datafilename As String
        Dim ex As System.Exception
        Dim i As Integer

        ' Typ is the only argument that is quote-escaped, because it is the only one placed inside
        ' a quoted literal. BTyp is inserted as given and must already be numeric text. Status and
        ' BStatus are inserted as given and must already be valid comma-separated SQL value lists.
        Typ = Replace(Typ, "'", "''")

        ' Every branch below uses the same four-part overlap test: the appointment lies inside the
        ' range, spans it, covers the first day, or covers the last day. Each branch also
        ' restricts the query to the single TerminID.
        If Status = "" And BStatus = "" Then
            If Typ = "" And BTyp = "" Then
                sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
            Else
                If Not Typ = "" Then
                    sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and Typ = '" & Typ & "' and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                End If
                ' This check runs after the Typ check, so when both are given, the BTyp statement
                ' overwrites the Typ statement and Typ is ignored.
                If Not BTyp = "" Then
                    sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and BTyp = " & BTyp & " and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                End If
            End If
        Else
            ' When both status lists are given, a row matches if either list matches, because the
            ' two are joined by OR rather than AND.
            If Not Status = "" And Not BStatus = "" Then
                If Typ = "" And BTyp = "" Then
                    sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and ([BStatus] in (" & BStatus & ") or [Status] in (" & Status & ")) and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                Else
                    If Not Typ = "" Then
                        sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and Typ = '" & Typ & "' and ([Status] in (" & Status & ") or[BStatus] in (" & BStatus & ")) and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                    End If
                    If Not BTyp = "" Then
                        sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and BTyp = " & BTyp & " and ([Status] in (" & Status & ") or [BStatus] in (" & BStatus & ")) and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                    End If
                End If
            Else
                ' In this branch exactly one of Status and BStatus is non-empty. An empty Status
                ' means the IN clause is built from BStatus alone, and the reverse.
                If Typ = "" And BTyp = "" Then
                    If Status = "" Then
                        sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and [BStatus] in (" & BStatus & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                    Else
                        sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and [Status] in (" & Status & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                    End If
                Else
                    If Not Typ = "" Then
                        If Status = "" Then
                            sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and Typ = '" & Typ & "' and [BStatus] in (" & BStatus & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                        Else
                            sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and Typ = '" & Typ & "' and [Status] in (" & Status & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                        End If
                    End If
                    ' As above, when BTyp is given its statement replaces the one built for Typ.
                    If Not BTyp = "" Then
                        If Status = "" Then
                            sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and BTyp = " & BTyp & " and [BStatus] in (" & BStatus & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                        Else
                            sSQL = "select * from MontStrgTermine where TerminID = " & objterminID.TerminID & " and BTyp = " & BTyp & " and [Status] in (" & Status & ") and ((TerminVon >= " & strVon & " and TerminBis <= " & strBis & ") or (TerminVon <= " & strVon & " and TerminBis >= " & strBis & ") or (Terminvon <= " & strVon & " and TerminBis >= " & strVon & ") or (Terminvon <= " & strBis & " and TerminBis >= " & strBis & ")) ORDER BY TerminID;"
                        End If
                    End If
                End If
            End If
        End If

        objDBConn = New clsConnDB
        objDBConnect = New DBConnect

        ' The path comes from DBArten.Termine, whereas the other Find overload reads the DBGantt
        ' path.
        objDBConnect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        m_datafilename = objDBConnect.GetDBPfad(DBArten.Termine)

        objDBConn.OpenDatabase(m_datafilename, intDBErrVal, False, "", "")

        rsTermine.Database = objDBConn

        Try
            ' The same variable that received the open's error code is passed to the query, and
            ' only its value after the query is tested below.
            rsTermine.SQL(sSQL, "findTermineNeu", intDBErrVal, 0)
        Catch ex
            ' On an exception or a nonzero error code, the connection is closed before returning
            ' False. m_Zaehler and m_ArrTermine then still hold the previous results.
            objDBConn.Dispose()
            Return False
        End Try
        If intDBErrVal <> 0 Then
            objDBConn.Dispose()
            Return False
        End If

        ' With zero rows, only the counter is reset and m_ArrTermine keeps its old contents.
        ' Callers must bound their reads by m_Zaehler and not by the array length.
        If rsTermine.RecordCount() = 0 Then
            m_Zaehler = 0
        Else
            m_Zaehler = rsTermine.RecordCount()

            ' The array is resized to exactly RecordCount entries, and indices 0 to m_Zaehler - 1
            ' are filled in recordset order.
            ReDim m_ArrTermine(rsTermine.RecordCount - 1)

            i = 0
            Do While Not rsTermine.EOF()
                objTermin = New clsTermin()
                ' Each row is loaded with FillTermin, not FillTerminFAST, which is the method the
                ' other Find overload uses.
                FillTermin(objTermin, rsTermine)
                m_ArrTermine(i) = objTermin
                i = i + 1
                rsTermine.MoveNext(1)
            Loop
        End If


        intDBErrVal = 0
        rsTermine = Nothing
        sSQL = Nothing

        objDBConn.Dispose()

        ' The function returns True whenever the query succeeds, including when no appointment
        ' matched.
        Return True

    End Function

End Class
