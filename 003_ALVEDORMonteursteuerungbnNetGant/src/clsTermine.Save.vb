' Writes appointment records into the MontStrgTermine table and reads series appointments back
' into the class's array. Save, SaveAnzeige and SaveAnzeigeGantt first ask MobMonteur whether the
' appointment has been handed to the mobile fitter and offer to move it through
' TerminVerschiebenMobMonteur; SaveSerie skips that check. Each save then follows one path:
' resolve the database path with DBConnect, open a clsConnDB, select the row by TerminID, call
' Edit, assign fields, stamp RAZ, Edituser and Editdate, and call Update. The save variants differ
' mainly in which fields they write. FindTerminSerieUpdatekopierteTermine fills m_ArrTermine and
' m_Zaehler with one appointment per series.
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Basics.bnNETMontsrg
Imports ALVEDOR.Basics.bnNETBasis

Partial Public Class clsTermine
    Implements _clsTermine
    Implements IDisposable


    ''' <summary>
    ''' Updates the existing row of objTermin with nearly all of its fields. It returns True only
    ''' after RS.Update returns. It returns False when the user declines the mobile prompt, when the
    ''' move fails, or when opening the database fails. Exceptions from the query or the write are
    ''' rethrown after the connection is disposed.
    ''' </summary>
    Public Function Save(ByRef objTermin As clsTermin) As Boolean Implements _clsTermine.Save
        ' bNoMessages is set to match bNOMSGFORMobMonteur on every call, whichever branch runs.
        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If
        ' 14.01.2015 Fehler 1935 Neue Abfrage, ob Termin am Handy ist
        If objTermin.TerminID > 0 Then
            ' Only positive TerminIDs are checked, so an appointment without a stored ID skips the
            ' mobile lookup.
            If Me.MobMonteur(objTermin.TerminID) Then
                ' With messages suppressed, the mobile check changes nothing and the save goes on.
                If bNOMSGFORMobMonteur = False Then
                    ' On Yes the appointment is moved first; if the move returns True, execution
                    ' falls through and the row is still saved. On No the method returns False
                    ' without opening the database.
                    If MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden! Möchten Sie den Termin verschieben?", MsgBoxStyle.YesNo, "Monteursteuerung") = MsgBoxResult.Yes Then
                        ' 050211 lfd 1480
                        If Me.TerminVerschiebenMobMonteur(objTermin) = False Then
                            Save = False
                            Exit Function
                        End If
                    Else
                        Save = False
                        Exit Function
                    End If
                End If
            End If
        End If

        ' Starting at False makes every early Exit Function below return False.
        Save = False
        Dim Users As clsUsers
        Dim User As clsUser
        Dim RS As clsConnRS
        Dim SQLString, sServer As String
        Dim ret As Short
        Users = New clsUsers
        User = New clsUser
        RS = New clsConnRS
        ' TerminID is concatenated into the WHERE clause. The method only calls Edit and Update on
        ' this result and never adds a row.
        SQLString = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        Dim DBConn As New clsConnDB
        Dim Connect As New DBConnect

        ' DBConnect is used only to resolve the path of the appointment database, so it is
        ' disposed at once.
        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sServer = Connect.GetDBPfad(DBArten.AlvedorTerminMonteur)
        Connect.Dispose()
        Connect = Nothing
        Try
            DBConn.OpenDatabase(sServer, ret)
        Catch ex As Exception
            ' An exception while opening is logged to Monteursteuerung.log and the method returns
            ' False.
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Save) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            DBConn.Dispose()
            Exit Function
        End Try
        ' A nonzero return code from OpenDatabase also gives False, but nothing is logged.
        If ret <> 0 Then
            DBConn.Dispose()
            Exit Function
        End If
        RS.Database = DBConn
        ' From here on, any exception reaches the outer Catch, which disposes the connection and
        ' rethrows, so the caller sees the exception instead of False.
        Try
            RS.SQL(SQLString, "save", ret)

            ' The selector is the literal "6", so the Case "6" branch is the one that runs.
            Select Case "6"
                Case "6"

                    RS.Edit()
                    RS.Field("Art") = objTermin.Art

                    ' Typ is assigned on the caller's clsTermin object, so the default "O" remains
                    ' on it after the call.
                    If objTermin.Typ Is Nothing Then
                        objTermin.Typ = "O"
                    End If
                    RS.Field("Typ") = objTermin.Typ

                    RS.Field("Status") = objTermin.Status
                    RS.Field("TypNr") = objTermin.TypNr
                    RS.Field("TerminArt") = objTermin.TerminArt
                    ' WV True is written here, where an exception propagates. WV False is written
                    ' in the Try below, where an exception is ignored and the stored value stays.
                    If objTermin.WV = False Then
                    Else
                        RS.Field("WV") = objTermin.WV
                    End If
                    Try
                        If objTermin.WV = False Then
                            RS.Field("WV") = objTermin.WV
                        End If
                    Catch

                    End Try

                    RS.Field("Kurzbezeichnung") = objTermin.Kurzbezeichnung
                    RS.Field("Beschreibung") = objTermin.Beschreibung
                    RS.Field("TerminDauertermin") = objTermin.TerminDauertermin
                    RS.Field("Adresse") = objTermin.Adresse
                    RS.Field("WartMK") = objTermin.WartMK
                    RS.Field("WartTerminNr") = objTermin.WartTerminNr
                    ' #12:00:00 AM# is the default Date value. When TerminVon has that value, both
                    ' TerminVon and TerminBis keep their stored values, even if TerminBis was set.
                    If objTermin.TerminVon = #12:00:00 AM# Then
                    Else
                        RS.Field("TerminVon") = objTermin.TerminVon
                        RS.Field("TerminBis") = objTermin.TerminBis
                    End If

                    ' A default-valued WVDatum leaves the stored date unchanged.
                    If objTermin.WVDatum = #12:00:00 AM# Then
                    Else
                        RS.Field("WVDatum") = objTermin.WVDatum
                    End If


                    ' The property Privat is stored in the column named Private.
                    RS.Field("Private") = objTermin.Privat
                    RS.Field("InternExtern") = objTermin.InternExtern

                    RS.Field("BStatus") = objTermin.BStatus
                    RS.Field("BTyp") = objTermin.BTyp
                    RS.Field("TerminSerieID") = objTermin.TerminSerieID
                    RS.Field("PictureIndex") = objTermin.PictureIndex
                    RS.Field("IDSERIE") = objTermin.IDSerie
                    RS.Field("ausSerieentfernt") = objTermin.ausSerieEntfernt
                    Try
                        ' RAZ is reset to 0 on every save. An exception from this assignment is
                        ' ignored so the rest of the save continues.
                        RS.Field("RAZ") = 0
                    Catch
                    End Try
                    ' When BenutzerID equals Nothing, an empty string is stored as the editor.
                    If BenutzerID = Nothing Then
                        RS.Field("Edituser") = ""
                    Else
                        RS.Field("Edituser") = BenutzerID
                    End If
                    ' Editdate takes the local time of the save.
                    RS.Field("Editdate") = Now
                    ' All reminder fields share one Try. If, for example, the Art assignment
                    ' throws, the recipient, date and sent flag are skipped too, but Update still
                    ' runs.
                    Try
                        RS.Field("KundenterminerinnerungAktiv") = objTermin.KundenterminerinnerungAktiv
                        RS.Field("KundenterminerinnerungArt") = objTermin.KundenterminerinnerungArt
                        RS.Field("KundenterminerinnerungEmpfaenger") = objTermin.KundenterminerinnerungEmpfaenger
                        ' The reminder date is written only when it differs from the compared
                        ' value; otherwise the stored date stays.
                        If objTermin.KundenterminerinnerungDatum <> CDate("#12:00:00 AM#") Then
                            RS.Field("KundenterminerinnerungDatum") = objTermin.KundenterminerinnerungDatum
                        End If
                        RS.Field("KundenterminerinnerungErfolgreichVersendet") = objTermin.KundenterminerinnerungErfolgreichVersendet
                    Catch
                    End Try
                    ' Save becomes True only after Update returns without an exception.
                    RS.Update()
                    Save = True

                Case Else
                    Save = False
                    RS = Nothing
                    DBConn.Dispose()
                    Exit Function
            End Select
        Catch
            ' Throw without an argument rethrows the original exception with its stack trace after
            ' cleanup.
            RS = Nothing
            DBConn.Dispose()
            Throw
        End Try
        ' Cleanup on the normal path; the returned value is the one set inside the Select.
        RS = Nothing
        DBConn.Dispose()
    End Function
    ''' <summary>
    ''' Writes the core fields of objTermin to its row without the mobile check and without the
    ''' default-value guards Save uses. It does not write TerminVon, TerminBis or the reminder
    ''' fields.
    ''' </summary>
    Public Function SaveSerie(ByRef objTermin As clsTermin) As Boolean Implements _clsTermine.SaveSerie
        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If
        SaveSerie = False
        Dim Users As clsUsers
        Dim User As clsUser
        Dim RS As clsConnRS
        Dim SQLString, sServer As String
        Dim ret As Short
        Users = New clsUsers
        User = New clsUser
        RS = New clsConnRS
        SQLString = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        Dim DBConn As New clsConnDB
        Dim Connect As New DBConnect

        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sServer = Connect.GetDBPfad(DBArten.AlvedorTerminMonteur)
        Connect.Dispose()
        Connect = Nothing
        Try
            DBConn.OpenDatabase(sServer, ret)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Save) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            DBConn.Dispose()
            Exit Function
        End Try
        If ret <> 0 Then
            DBConn.Dispose()
            Exit Function
        End If
        RS.Database = DBConn
        ' Unlike Save, the query and the field writes are not inside a Try, so their exceptions go
        ' straight to the caller.
        RS.SQL(SQLString, "save", ret)

        Select Case "6"
            Case "6"
                RS.Edit()
                RS.Field("Art") = objTermin.Art
                ' Typ is written as given; there is no "O" default as in Save.
                RS.Field("Typ") = objTermin.Typ
                RS.Field("Status") = objTermin.Status
                RS.Field("TypNr") = objTermin.TypNr
                RS.Field("TerminArt") = objTermin.TerminArt
                ' WV is written for both True and False.
                RS.Field("WV") = objTermin.WV
                RS.Field("Kurzbezeichnung") = objTermin.Kurzbezeichnung
                RS.Field("Beschreibung") = objTermin.Beschreibung
                RS.Field("TerminDauertermin") = objTermin.TerminDauertermin
                RS.Field("Adresse") = objTermin.Adresse
                RS.Field("WartMK") = objTermin.WartMK
                RS.Field("WartTerminNr") = objTermin.WartTerminNr
                ' WVDatum is written even when it holds the default Date value.
                RS.Field("WVDatum") = objTermin.WVDatum

                RS.Field("Private") = objTermin.Privat
                RS.Field("InternExtern") = objTermin.InternExtern
                RS.Field("BStatus") = objTermin.BStatus
                RS.Field("BTyp") = objTermin.BTyp
                RS.Field("TerminSerieID") = objTermin.TerminSerieID
                RS.Field("PictureIndex") = objTermin.PictureIndex
                RS.Field("IDSERIE") = objTermin.IDSerie
                RS.Field("ausSerieentfernt") = objTermin.ausSerieEntfernt
                Try
                    RS.Field("RAZ") = 0
                Catch
                End Try
                If BenutzerID = Nothing Then
                    RS.Field("Edituser") = ""
                Else
                    RS.Field("Edituser") = BenutzerID
                End If
                RS.Field("Editdate") = Now
                RS.Update()
                SaveSerie = True

            Case Else
                SaveSerie = False
                RS = Nothing
                DBConn.Dispose()
                Exit Function
        End Select
        RS = Nothing
        DBConn.Dispose()
    End Function
    ''' <summary>
    ''' Saves only the displayed time range of objTermin, plus WVDatum when WV is set. It uses the
    ''' same mobile check and database handling as Save.
    ''' </summary>
    Public Function SaveAnzeige(ByRef objTermin As clsTermin) As Boolean Implements _clsTermine.SaveAnzeige
        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If
        ' 14.01.2015 Fehler 1935 Neue Abfrage, ob Termin am Handy ist
        If objTermin.TerminID > 0 Then
            If Me.MobMonteur(objTermin.TerminID) Then
                If bNOMSGFORMobMonteur = False Then
                    If MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden! Möchten Sie den Termin verschieben?", MsgBoxStyle.YesNo, "Monteursteuerung") = MsgBoxResult.Yes Then
                        ' 050211 lfd 1480
                        If Me.TerminVerschiebenMobMonteur(objTermin) = False Then
                            SaveAnzeige = False
                            Exit Function
                        End If
                    Else
                        SaveAnzeige = False
                        Exit Function
                    End If
                End If
            End If
        End If

        SaveAnzeige = False
        Dim Users As clsUsers
        Dim User As clsUser
        Dim RS As clsConnRS
        Dim SQLString, sServer As String
        Dim ret As Short
        Users = New clsUsers
        User = New clsUser
        RS = New clsConnRS
        SQLString = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        Dim DBConn As New clsConnDB
        Dim Connect As New DBConnect

        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sServer = Connect.GetDBPfad(DBArten.AlvedorTerminMonteur)
        Connect.Dispose()
        Connect = Nothing
        Try
            DBConn.OpenDatabase(sServer, ret)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (Save Anzeige) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            DBConn.Dispose()
            Exit Function
        End Try
        If ret <> 0 Then
            DBConn.Dispose()
            Exit Function
        End If
        RS.Database = DBConn
        ' The query runs outside any Try, so a failure here reaches the caller.
        RS.SQL(SQLString, "save", ret)

        Select Case "6"
            Case "6"

                RS.Edit()
                ' Both times are written as given, including the default Date value, unlike Save.
                RS.Field("TerminVon") = objTermin.TerminVon
                RS.Field("TerminBis") = objTermin.TerminBis

                Try
                    ' WVDatum is written only when WV is True. An exception from this write is
                    ' ignored.
                    If objTermin.WV Then
                        RS.Field("WVDatum") = objTermin.WVDatum
                    End If

                Catch

                End Try

                Try
                    RS.Field("RAZ") = 0
                Catch
                End Try
                If BenutzerID = Nothing Then
                    RS.Field("Edituser") = ""
                Else
                    RS.Field("Edituser") = BenutzerID
                End If
                RS.Field("Editdate") = Now
                RS.Update()
                SaveAnzeige = True

            Case Else
                SaveAnzeige = False
                RS = Nothing
                DBConn.Dispose()
                Exit Function
        End Select
        RS = Nothing
        DBConn.Dispose()
    End Function
    ''' <summary>
    ''' Saves only the title, description and time range of objTermin, after the same mobile check
    ''' as Save.
    ''' </summary>
    Public Function SaveAnzeigeGantt(ByRef objTermin As clsTermin) As Boolean Implements _clsTermine.SaveAnzeigeGantt
        If bNOMSGFORMobMonteur = True Then
            bNoMessages = True
        Else
            bNoMessages = False
        End If
        ' Here the result is set to False before the mobile check, so the early returns below
        ' already return False.
        SaveAnzeigeGantt = False
        ' 14.01.2015 Fehler 1935 Neue Abfrage, ob Termin am Handy ist
        If objTermin.TerminID > 0 Then
            If Me.MobMonteur(objTermin.TerminID) Then
                If bNOMSGFORMobMonteur = False Then
                    If MsgBox("Der Termin ist an den mob. Monteur ausgegeben und kann nicht geändert werden! Möchten Sie den Termin verschieben?", MsgBoxStyle.YesNo, "Monteursteuerung") = MsgBoxResult.Yes Then
                        ' 050211 lfd 1480
                        If Me.TerminVerschiebenMobMonteur(objTermin) = False Then
                            SaveAnzeigeGantt = False
                            Exit Function
                        End If
                    Else
                        SaveAnzeigeGantt = False
                        Exit Function
                    End If
                End If
            End If
        End If

        Dim Users As clsUsers
        Dim User As clsUser
        Dim RS As clsConnRS
        Dim SQLString, sServer As String
        Dim ret As Short
        Users = New clsUsers
        User = New clsUser
        RS = New clsConnRS
        SQLString = "Select * FROM MontStrgTermine WHERE TerminID = " & objTermin.TerminID & ";"
        Dim DBConn As New clsConnDB
        Dim Connect As New DBConnect

        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sServer = Connect.GetDBPfad(DBArten.AlvedorTerminMonteur)
        Connect.Dispose()
        Connect = Nothing
        Try
            DBConn.OpenDatabase(sServer, ret)
        Catch ex As Exception
            ErrorLog(ex, "Fehler beim öffnen der Datenbank (SaveAnzeigeGantt) [clsTermine]", enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
            DBConn.Dispose()
            Exit Function
        End Try
        If ret <> 0 Then
            DBConn.Dispose()
            Exit Function
        End If
        RS.Database = DBConn
        ' The query runs outside any Try, so a failure here reaches the caller.
        RS.SQL(SQLString, "save", ret)

        Select Case "6"
            Case "6"

                RS.Edit()
                RS.Field("Kurzbezeichnung") = objTermin.Kurzbezeichnung
                RS.Field("Beschreibung") = objTermin.Beschreibung
                RS.Field("TerminVon") = objTermin.TerminVon
                RS.Field("TerminBis") = objTermin.TerminBis

                Try
                    RS.Field("RAZ") = 0
                Catch
                End Try
                If BenutzerID = Nothing Then
                    RS.Field("Edituser") = ""
                Else
                    RS.Field("Edituser") = BenutzerID
                End If
                RS.Field("Editdate") = Now
                RS.Update()
                SaveAnzeigeGantt = True

            Case Else
                SaveAnzeigeGantt = False
                RS = Nothing
                DBConn.Dispose()
                Exit Function
        End Select
        RS = Nothing
        DBConn.Dispose()
    End Function

    ''' <summary>
    ''' Returns True when the mobile-app database holds a Montjourn entry for TerminID with Status
    ''' 41 and MontjournMobLog has a row that references that entry's MontJournID. Any failure along
    ''' the way returns False.
    ''' </summary>
    Private Function MobMonteur(ByVal TerminID As Integer) As Boolean
        ' 14.01.2015 Fehler 1935 Neue Abfrage, ob Termin am Handy ist
        Dim rs As New clsConnRS
        Dim db As New clsConnDB
        Dim ret As Short
        Dim Connect As New DBConnect

        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        Try
            ' This opens the mobile-app database, not the appointment database used by the save
            ' methods.
            db.OpenDatabase(Connect.GetDBPfad(DBArten.AlvedorMobApp), ret)
            Connect.Dispose()
            Connect = Nothing
        Catch ex As Exception
            Connect.Dispose()
            Connect = Nothing
            rs = Nothing
            db.CloseDatabase()
            db = Nothing
            ' Exit Function leaves the Boolean result at its default False.
            Exit Function
        End Try
        If ret <> 0 Then
            rs = Nothing
            db.CloseDatabase()
            db = Nothing
            Exit Function
        End If


        rs = New clsConnRS
        rs.Database = db

        Try
            ' An exception from this query is ignored. The RecordCount check below then runs in
            ' its own Try, and its Catch returns False.
            rs.SQL("SELECT * FROM Montjourn where TerminID = " & TerminID & " and Status = 41", "GetProjekt", ret)
        Catch ex As Exception

        End Try

        Try
            If rs.RecordCount > 0 Then
                ' Only the MontJournID of the current record after the query is used. The query
                ' has no ORDER BY clause.
                Dim iLetzterJournalEintrag As Integer = rs.Field("MontJournID")
                ' The same recordset object is reused for the second query, which replaces the
                ' first result.
                rs.SQL("SELECT * FROM MontjournMobLog where fkMontJournID = " & iLetzterJournalEintrag & "", "GetProjekt", ret)
                If rs.RecordCount > 0 Then
                    rs.Dispose()
                    rs = Nothing
                    db.CloseDatabase()
                    db = Nothing

                    Return True
                Else
                    rs.Dispose()
                    rs = Nothing
                    db.CloseDatabase()
                    db = Nothing

                    Return False
                End If
            Else


                rs.Dispose()
                rs = Nothing
                db.CloseDatabase()
                db = Nothing

                Return False
            End If
        Catch
            rs.Dispose()
            rs = Nothing
            db.CloseDatabase()
            db = Nothing
            Exit Function
        End Try

    End Function
    ''' <summary>
    ''' Only sets disposedValue; repeated calls just set the flag again.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    '' Do not change or add Overridable to these methods.
    '' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Overloads Sub Dispose()
        ' Dispose(True) runs before GCSuppressFinalize is called.
        Dispose(True)
        clsGarbageCollection.GCSuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Both interface Dispose members route to the public Dispose, so disposing through either
    ''' interface reference runs the same code.
    ''' </summary>
    Private Overloads Sub _clsTermine_Dispose() Implements _clsTermine.Dispose
        Me.Dispose()
    End Sub
    Private Overloads Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Me.Dispose()
    End Sub

#End Region



    ''' <summary>
    ''' Loads series appointments into m_ArrTermine, keeping only the first row of each IDSERIE, and
    ''' stores the count in m_Zaehler. TerminSerienID -3 and -4 select list queries across all
    ''' series; any other value selects the appointments of that one series that start after datum.
    ''' </summary>
    Public Function FindTerminSerieUpdatekopierteTermine(ByRef TerminSerienID As Integer, _
                               ByVal datum As Date) As Boolean Implements _clsTermine.FindTerminSerieUpdatekopierteTermine

        Dim rs As New clsConnRS
        Dim db As clsConnDB
        Dim Connect As DBConnect
        Dim ret As Short
        Dim MTL As clsTermin
        Dim AltesDatum As Integer

        ' TagVon becomes a # delimited date literal in the form #MM/dd/yyyy time#. The time part
        ' comes from ToLongTimeString and so follows the current culture's format.
        Dim TagVon As String = "#" & Format(datum, "MM") & "/" & Format(datum, "dd") & _
                                "/" & Format(datum, "yyyy") & " " & datum.ToLongTimeString & "#"

        Dim sSQL, sPfad As String
        Dim i As Integer

        ' Any value other than -3 or -4 is treated as a series ID. TerminSerienID is passed ByRef
        ' but is never changed here.
        If TerminSerienID <> -3 And TerminSerienID <> -4 Then
            sSQL = "SELECT MontStrgTermine.* FROM[MontstrgTermine]WHERE MontStrgTermine.IDSerie = " & TerminSerienID & " and MontstrgTermine.TerminVon > " & TagVon & " and ausSerieEntfernt <> 1 Order by MontstrgTermine.TerminBis"

        Else

            ' For -3 and -4 the datum argument is ignored. Today has a time of 00:00:00, so the
            ' cutoff is midnight of the current day.
            TagVon = "#" & Format(Today, "MM") & "/" & Format(Today, "dd") & _
                                            "/" & Format(Today, "yyyy") & " " & Today.ToLongTimeString & "#"

            ''  Sql String für TerminSerien Liste PhantomTermine anzeigen

            If TerminSerienID = -3 Then
                ' Both list queries join the series table to add Beginn, Ende and SerienMuster,
                ' and keep series whose Ende is after today. Only -3 also excludes appointments
                ' with Status '4'.
                sSQL = "SELECT MontstrgTermine.*, MontStrgTerminSerie.Beginn, MontStrgTerminSerie.Ende, MontStrgTerminSerie.SerienMuster FROM MontstrgTermine LEFT JOIN MontStrgTerminSerie ON MontstrgTermine.IDSerie = MontStrgTerminSerie.SerienID WHERE MontstrgTermine.IDSerie > 0 " & _
                       " and MontStrgTermine.Status <> '4' and MontstrgTerminSerie.Ende >  " & TagVon & _
                       " and ausSerieentfernt <> 1 Order by MontstrgTermine.IDSerie,MontstrgTermine.TerminID"
            Else
                ''  Sql String für TerminSerien Liste OriginalTermine anzeigen
                sSQL = "SELECT MontstrgTermine.*, MontStrgTerminSerie.Beginn, MontStrgTerminSerie.Ende, MontStrgTerminSerie.SerienMuster FROM MontstrgTermine LEFT JOIN MontStrgTerminSerie ON MontstrgTermine.IDSerie = MontStrgTerminSerie.SerienID WHERE MontstrgTermine.IDSerie > 0 " & _
                       "and MontstrgTerminSerie.Ende > " & TagVon & _
                       " and ausSerieentfernt <> 1 Order by MontstrgTermine.IDSerie,MontstrgTermine.TerminID"
            End If
        End If

        db = New clsConnDB
        Connect = New DBConnect

        Connect.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
        sPfad = Connect.GetDBPfad(DBArten.AlvedorTerminMonteur)
        Connect.Dispose()
        Connect = Nothing
        ' Exceptions from opening and querying reach the caller. Otherwise the function always
        ' returns True.
        Try
            db.OpenDatabase(sPfad, ret)
            rs.Database = db
            rs.SQL(sSQL, "findTermine", ret)

            ' AltesDatum holds the last IDSERIE seen. Starting at -1 makes the first row always
            ' open an entry; the list queries require IDSerie > 0. For example, rows with IDSERIE
            ' 5, 5, 7 give two entries and m_Zaehler 2.
            AltesDatum = -1
            If rs.RecordCount = 0 Then
                ' On an empty result only the counter is reset; m_ArrTermine keeps whatever it
                ' held before.
                Me.m_Zaehler = 0
            Else
                i = 0
                ' The array is cleared before refilling, so results from earlier calls do not mix
                ' with new ones.
                m_ArrTermine = Nothing
                Do Until rs.EOF()

                    If AltesDatum <> CInt(rs.Field("IDSERIE")) Then
                        AltesDatum = rs.Field("IDSERIE")
                        If m_ArrTermine Is Nothing Then
                            ReDim m_ArrTermine(0)
                        Else
                            ' Because the new upper bound is the old Length, the array grows by
                            ' one slot for each new series.
                            ReDim Preserve m_ArrTermine(m_ArrTermine.Length)
                        End If
                        MTL = New clsTermin
                        Me.FillTermin(MTL, rs)
                        ' For the list queries, TerminDauertermin, BenutzerIDCre and
                        ' BenutzerIDEdit are reused to carry SerienMuster, Beginn and Ende to the
                        ' caller.
                        If TerminSerienID = -3 Or TerminSerienID = -4 Then
                            MTL.TerminDauertermin = rs.Field("SerienMuster")
                            MTL.BenutzerIDCre = rs.Field("Beginn")
                            MTL.BenutzerIDEdit = rs.Field("Ende")
                        End If
                        m_ArrTermine(i) = MTL
                        i += 1

                    End If
                    ' MoveNext runs for every row, including rows skipped because they share the
                    ' previous IDSERIE.
                    rs.MoveNext()
                Loop
                Me.m_Zaehler = i
            End If
        Finally
            ' The Finally block disposes the recordset and the connection whether the block
            ' completes or throws.
            rs.Dispose()
            rs = Nothing
            db.Dispose()
        End Try
        Return True

    End Function


End Class
