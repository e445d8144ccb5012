Option Strict Off
Option Explicit On

Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETDbConn

Imports System.Windows.Forms

Partial Public Class clsTermine

#Region "Declare Lokale Variablen"

#End Region


#Region "Public Methodes"

  ''' <summary>
  ''' Loads every booking except terminid whose span touches Firstdate..LastDate. The bounds are
  ''' inclusive: with a range of 10:00–12:00, a booking from 08:00 to 10:00 counts as overlapping.
  ''' </summary>
  Public Function FindUeberschneidungen(ByVal Firstdate As Date, ByVal LastDate As Date, ByVal terminid As Integer) As Boolean

    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer
    ' Jet date literals are read month first, so the date part is built as #MM/dd/yyyy ...# rather
    ' than with a locale date format.
    Dim Firstdatestr As String = "#" & Format(Firstdate, "MM") & "/" _
                                      & Format(Firstdate, "dd") & "/" _
                                      & Format(Firstdate, "yyyy") & " " _
                                      & Firstdate.ToLongTimeString & "#"
    Dim TerminDBPfad As String
    Dim LastDatestr As String = "#" & Format(LastDate, "MM") & "/" _
                                                  & Format(LastDate, "dd") & "/" _
                                                  & Format(LastDate, "yyyy") & " " _
                                                  & LastDate.ToLongTimeString & "#"
    ' With the range 10:00 to 12:00, a booking from 09:00 to 11:00 matches the third branch below
    ' and one from 11:00 to 13:00 matches the fourth. A booking from 12:30 to 13:00 matches none.
    Dim SuchString As String

    ' The four OR branches match a booking inside the range, a booking spanning the range, a
    ' booking covering its start and a booking covering its end. Leaving out terminid keeps the
    ' booking being checked from colliding with itself.
    SuchString = "SELECT MontStrgTermine.* FROM[MontStrgTermine]" _
                    & "WHERE TerminID <> " & terminid & " and ((TerminVon >= " & Firstdatestr _
                                            & " and TerminBis <= " & LastDatestr _
                                            & ") or (TerminVon <= " & Firstdatestr & " and TerminBis >= " & LastDatestr _
                                            & ") or (Terminvon <= " & Firstdatestr & " and TerminBis >= " & Firstdatestr _
                                            & ") or (Terminvon <= " & LastDatestr & " and TerminBis >= " & LastDatestr & "));"


    ' The booking table is reached through the path for DB_MonteurSteuerung. Each call opens and
    ' disposes its own connection, so nothing stays open between searches.
    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect
    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    ' DBConnect is only needed to resolve the database path and is released before the database is
    ' opened.
    DBConn.Dispose()
    DBConn = Nothing

    ' A failed open returns False before the query. m_Zaehler and m_ArrTermine then still describe
    ' the previous search.
    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    ' On a query error the recordset reference is dropped and the connection disposed, again
    ' leaving the previous result untouched.
    If ErrNr <> 0 Then
      rsTermine = Nothing
      conndb.Dispose()
      Return (False)
    End If

    ' No rows resets only the counter and leaves the old array in place. m_Zaehler, not the array
    ' length, tells how many entries are current.
    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ' ReDim without Preserve discards the previous result. The array is sized from RecordCount,
      ' so the loop relies on the recordset ending after exactly that many rows.
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        ' FillTermin is given the recordset positioned on the current row. MoveNext then advances,
        ' so EOF ends the loop after the last row.
        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' Loads all bookings whose TypNr equals the order number, earliest end first. Single quotes are
  ''' doubled so the value can sit inside the SQL string literal.
  ''' </summary>
  Public Function Find(ByRef Auftragsnummer As String) As Boolean

    ' The order number is compared with TypNr as text. The ByRef argument is only read, never
    ' changed.
    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer

    Dim TerminDBPfad As String
    Dim SuchString As String

    SuchString = "SELECT * FROM MontStrgTermine" _
                & " WHERE MontStrgTermine.TypNr = '" & Replace(Auftragsnummer, "'", "''") & "' Order by TerminBis ;"


    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect

    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing


    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    ' Bookings come back with the earliest TerminBis first, so m_ArrTermine(0) is the one that
    ' ends first.
    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' Runs the same search as the one-argument Find, with a switch for bookings of Status '4'.
  ''' Passing True gives exactly the one-argument result.
  ''' </summary>
  Public Function Find(ByRef Auftragsnummer As String, ByVal AbgeschlossenAnzeigen As Boolean) As Boolean

    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer

    Dim TerminDBPfad As String
    Dim SuchString As String


    ' Rows with Status '4' are left out unless AbgeschlossenAnzeigen is True.
    If AbgeschlossenAnzeigen = True Then
      SuchString = "SELECT * FROM MontStrgTermine" _
                  & " WHERE MontStrgTermine.TypNr = '" & Replace(Auftragsnummer, "'", "''") & "' Order by TerminBis ;"
    Else
      SuchString = "SELECT * FROM MontStrgTermine" _
                  & " WHERE MontStrgTermine.TypNr = '" & Replace(Auftragsnummer, "'", "''") & "' and Status <> '4' Order by TerminBis ;"
    End If

    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect

    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing


    ' Open and query errors both return False without touching m_Zaehler or the array.
    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If


    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' Searches by address short name or, with a leading "~", by the PersNr of assigned staff. For
  ''' example, "~17" searches MontStrgPers.PersNr = '17'. In both cases results are ordered by
  ''' TerminBis and stored in m_ArrTermine with the count in m_Zaehler.
  ''' </summary>
  Public Function FindAdresse(ByRef Asdresskürzel As String, ByVal AbgeschlossnAnzeigen As Boolean) As Boolean


    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer

    Dim TerminDBPfad As String
    Dim SuchString As String

    ' A leading "~" switches the search from MontStrgTermine.Adresse to MontStrgPers.PersNr.
    ' Because the parameter is ByRef, the caller's variable loses the "~".
    If Asdresskürzel.StartsWith("~") Then

      Asdresskürzel = Asdresskürzel.Substring(1)
      If AbgeschlossnAnzeigen = True Then
        ' RIGHT JOIN keeps every MontStrgPers row for this PersNr. In this branch, a row with no
        ' matching booking still comes back with its booking columns Null.
        SuchString = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr = '" & Replace(Asdresskürzel, "'", "''") & "' ORDER BY TerminBis;"
      Else
        ' Here the Status condition also removes MontStrgPers rows without a booking, because
        ' their Status is Null and Null <> '4' is not true in SQL.
        SuchString = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr = '" & Replace(Asdresskürzel, "'", "''") & "' and Status <> '4' ORDER BY TerminBis;"
      End If

    Else

      If AbgeschlossnAnzeigen = True Then
        ' Without "~", the value is matched against MontStrgTermine.Adresse only, so staff
        ' assignments play no part.
        SuchString = "SELECT * FROM MontStrgTermine" _
                    & " WHERE MontStrgTermine.Adresse = '" & Replace(Asdresskürzel, "'", "''") & "' Order by TerminBis ;"
      Else
        SuchString = "SELECT * FROM MontStrgTermine" _
                    & " WHERE MontStrgTermine.Adresse = '" & Replace(Asdresskürzel, "'", "''") & "' and Status <> '4' Order by TerminBis ;"
      End If


    End If


    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect

    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing


    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If


    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' Loads the bookings of one series that start after today. The literal has no time part, so it
  ''' means today at 00:00 and bookings later today are still included.
  ''' </summary>
  Public Function FindTerminSerie(ByRef TerminSerienID As Integer) As Boolean

    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer
    ' The literal is built month first. For example, the 5th of March gives #03/05/yyyy#.
    Dim Datetoday As String = "#" & Format(Today.Date, "MM") & "/" _
                                      & Format(Today.Date, "dd") & "/" _
                                      & Format(Today.Date, "yyyy") & "#"

    Dim TerminDBPfad As String
    Dim SuchString As String

    ' TerminSerienID is numeric and concatenated unquoted. The ByRef parameter is only read.
    SuchString = "SELECT MontStrgTermine.* FROM[MontstrgTermine]" _
                   & "WHERE MontStrgTermine.TerminSerieID = " & TerminSerienID _
                   & " and MontstrgTermine.TerminVon > " & Datetoday _
                   & " Order by MontstrgTermine.TerminBis"


    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect
    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing

    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If


    ' The loaded bookings are kept in TerminBis order in m_ArrTermine, with their number in
    ' m_Zaehler.
    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' For an ordinary series ID, loads that series' bookings starting strictly after datum, date and
  ''' time both counted. For example, with datum at 14:00 a booking starting at 14:00 is not loaded
  ''' but one starting at 14:01 is.
  ''' </summary>
  Public Function FindTerminSerieUpdate(ByRef TerminSerienID As Integer, ByVal datum As Date) As Boolean

    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim clsTerminNeu As clsTermin
    Dim i As Integer
    ' Unlike FindTerminSerie, this literal carries datum's time of day, so the cut-off can fall
    ' within a day.
    Dim Datetoday As String = "#" & Format(datum, "MM") & "/" _
                                      & Format(datum, "dd") & "/" _
                                      & Format(datum, "yyyy") & " " _
                                      & datum.ToLongTimeString & "#"

    Dim TerminDBPfad As String
    Dim SuchString As String

    ' -3 and -4 are not series IDs. They select all series bookings with ART other than 'S' whose
    ' series ends after today, and -3 also leaves out Status '4'.
    If TerminSerienID <> -3 And TerminSerienID <> -4 Then
      SuchString = "SELECT MontStrgTermine.* FROM[MontstrgTermine]" _
                      & "WHERE MontStrgTermine.TerminSerieID = " & TerminSerienID _
                      & " and MontstrgTermine.TerminVon > " & Datetoday _
                      & " Order by MontstrgTermine.TerminBis"
    Else
      ' Today carries no time of day, so this literal is today at 00:00:00 and the datum parameter
      ' has no effect in these modes.
      Datetoday = "#" & Format(Today.Date, "MM") & "/" _
                                        & Format(Today.Date, "dd") & "/" _
                                        & Format(Today.Date, "yyyy") & " " _
                                        & Today.ToLongTimeString & "#"

      If TerminSerienID = -3 Then

        ' The LEFT JOIN adds the series' Beginn, Ende and SerienMuster to each booking. Because
        ' Ende is tested in WHERE, bookings whose series row is missing drop out.
        SuchString = "SELECT MontstrgTermine.*, MontStrgTerminSerie.Beginn, MontStrgTerminSerie.Ende, MontStrgTerminSerie.SerienMuster FROM MontstrgTermine LEFT JOIN MontStrgTerminSerie ON MontstrgTermine.TerminSerieID = MontStrgTerminSerie.SerienID WHERE MontstrgTermine.TerminSerieID > 0 AND MontstrgTermine.ART <>'S' and MontStrgTermine.Status <> '4' and MontstrgTerminSerie.Ende >  " & Datetoday & " Order by MontstrgTermine.TerminID"
      Else

        SuchString = "SELECT MontstrgTermine.*, MontStrgTerminSerie.Beginn, MontStrgTerminSerie.Ende, MontStrgTerminSerie.SerienMuster FROM MontstrgTermine LEFT JOIN MontStrgTerminSerie ON MontstrgTermine.TerminSerieID = MontStrgTerminSerie.SerienID WHERE MontstrgTermine.TerminSerieID > 0 AND MontstrgTermine.ART <>'S' and MontstrgTerminSerie.Ende > " & Datetoday & " Order by MontstrgTermine.TerminID"

      End If

    End If


    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect
    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing

    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    rsTermine.SQL(SuchString, "findTermine", ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    ' Rows are in TerminID order in the -3/-4 modes and in TerminBis order otherwise.
    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        ' In the -3/-4 modes the series pattern, begin and end are passed back in
        ' TerminDauertermin, BenutzerIDCre and BenutzerIDEdit, and callers of these modes read
        ' them from there.
        If TerminSerienID = -3 Or TerminSerienID = -4 Then
          ' Only the -3/-4 queries select SerienMuster, Beginn and Ende, which is why the copy is
          ' limited to these modes.
          clsTerminNeu.TerminDauertermin = rsTermine.Field("SerienMuster")
          clsTerminNeu.BenutzerIDCre = rsTermine.Field("Beginn")
          clsTerminNeu.BenutzerIDEdit = rsTermine.Field("Ende")
        End If

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    rsTermine = Nothing
    conndb.Dispose()

    Return (True)

  End Function

  ''' <summary>
  ''' Loads bookings whose Status is neither '4' nor '5' and that overlap Firstdate..LastDate, using
  ''' the same inclusive overlap rule as FindUeberschneidungen. Returns False when the personnel
  ''' lookup, opening the database or the query fails.
  ''' </summary>
  Public Function FindunerledigteTermine(ByVal Benutzerkuerzel As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean

    Dim rsTermine As New clsConnRS
    Dim ErrNr As Short
    Dim ErrNrPers As Short
    Dim clsTerminNeu As clsTermin
    Dim BenutzerNr As String
    Dim BenutzerName As String
    Dim Firstdatestr As String = "#" & Format(Firstdate, "MM") & "/" _
                                      & Format(Firstdate, "dd") & "/" _
                                      & Format(Firstdate, "yyyy") & " " _
                                      & Firstdate.ToLongTimeString & "#"
    Dim LastDatestr As String = "#" & Format(LastDate, "MM") & "/" _
                                      & Format(LastDate, "dd") & "/" _
                                      & Format(LastDate, "yyyy") & " " _
                                      & LastDate.ToLongTimeString & "#"

    Dim uhrzeitbis As String = Firstdate.ToLongTimeString


    Dim SuchString As String

    Dim TerminDBPfad As String

    ' ErrNr collects booking database errors and ErrNrPers those of the personnel lookup, so a
    ' failure in one is not mistaken for the other.
    ErrNr = 0

    BenutzerNr = ""
    BenutzerName = ""
    ' An empty Benutzerkuerzel skips the lookup and searches all staff.
    If Benutzerkuerzel <> "" Then
      Dim conB As ALVEDOR.Basics.bnNETDbConn.clsConnDB
      conB = New ALVEDOR.Basics.bnNETDbConn.clsConnDB
      Dim rsPersonal As ALVEDOR.Basics.bnNETDbConn.clsConnRS
      rsPersonal = New ALVEDOR.Basics.bnNETDbConn.clsConnRS

      Dim DBConnPers As DBConnect
      DBConnPers = New DBConnect
      DBConnPers.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

      Try
        ' The personnel lookup opens the database that GetDBPfad returns for DB_Personal, on its
        ' own connection. An exception there is logged and returns False.
        conB.OpenDatabase(DBConnPers.GetDBPfad(DBArten.DB_Personal), ErrNrPers, True)
        DBConnPers.Dispose()
        DBConnPers = Nothing
      Catch ex As Exception
        ErrorLog(ex, "Fehler beim öffnen der Datenbank (LOAD) [frmgantt]",
                 enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo,
                 AppPath, "Monteursteuerung.log")
        DBConnPers.Dispose()
        DBConnPers = Nothing
        Return (False)
      End Try

      ' An open error reported without an exception is shown in a message box and returns False
      ' before the booking search starts.
      If ErrNrPers <> 0 Then
        MsgBox("Datenbank öffnen - - Fehler")
        conB.Dispose()
        Return (False)
      End If

      rsPersonal = New ALVEDOR.Basics.bnNETDbConn.clsConnRS
      rsPersonal.Database = conB

      Try
        ' The short name is quoted and its single quotes doubled before it goes into the Personal
        ' query.
        rsPersonal.SQL("SELECT Personal.BenutzerID,Personal.PersonalNr,Personal.Name FROM Personal where Personal.BenutzerID = '" & Replace(Benutzerkuerzel, "'", "''") & "'", "Getper", ErrNrPers)
      Catch ex As Exception
        ErrorLog(ex, "Fehler beim laden des korresb. Benutzers (LOAD) [frmgantt]",
                 enuLogType.Full, enuMessageType.MessageAndError, MessageBoxIcon.Exclamation, LoginInfo,
                 AppPath, "Monteursteuerung.log")
        conB.Dispose()
        Return (False)
      End Try


      If ErrNrPers <> 0 Then
        MsgBox("Daten abfragen - - Fehler")
        conB.Dispose()
        Return (False)
      End If


      ' Only the first Personal row for this BenutzerID is used.
      If rsPersonal.RecordCount > 0 Then
        BenutzerNr = rsPersonal.Field("PersonalNr")
        BenutzerName = rsPersonal.Field("Name")
        rsPersonal.MoveNext(1)
      End If

      rsPersonal = Nothing
      conB.Dispose()

      rsPersonal = Nothing

    End If

    ' PersNr is matched against both the short name and the personnel number. For example, short
    ' name AB with PersonalNr 17 gives 'AB','17'. The values are quoted and escaped here and go
    ' into the IN list below unchanged.
    If BenutzerNr <> "" Then
      Benutzerkuerzel = "'" & Replace(Benutzerkuerzel, "'", "''") & "','" & Replace(BenutzerNr, "'", "''") & "'"
    ElseIf Benutzerkuerzel <> "" Then
      ' If no personnel number was found, only the short name is searched.
      Benutzerkuerzel = "'" & Replace(Benutzerkuerzel, "'", "''") & "'"
    End If

    If Benutzerkuerzel = "" Then

      ' Without a user filter, a booking assigned to several staff members is returned once per
      ' MontStrgPers row.
      SuchString = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where ((TerminVon >= " & Firstdatestr _
                                                  & " and TerminBis <= " & LastDatestr _
                                                  & ") or (TerminVon <= " & Firstdatestr & " and TerminBis >= " & LastDatestr _
                                                  & ") or (Terminvon <= " & Firstdatestr & " and TerminBis >= " & Firstdatestr _
                                                  & ") or (Terminvon <= " & LastDatestr & " and TerminBis >= " & LastDatestr & "))" _
                                                  & " and (Status <> '4' and Status <> '5')" _
                                                  & " ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
    Else

      ' The IN list built above restricts MontStrgPers.PersNr. The date branches and the Status
      ' filter are the same as in the unfiltered query.
      SuchString = "select * from MontStrgTermine RIGHT JOIN MontStrgPers ON MontStrgTermine.TerminID = MontStrgPers.fkTerminID where MontStrgPers.PersNr in (" & Benutzerkuerzel & ") and ((TerminVon >= " & Firstdatestr _
                                                  & " and TerminBis <= " & LastDatestr _
                                                  & ") or (TerminVon <= " & Firstdatestr & " and TerminBis >= " & LastDatestr _
                                                  & ") or (Terminvon <= " & Firstdatestr & " and TerminBis >= " & Firstdatestr _
                                                  & ") or (Terminvon <= " & LastDatestr & " and TerminBis >= " & LastDatestr & "))" _
                                                  & " and (Status <> '4' and Status <> '5')" _
                                                  & " ORDER BY MontStrgTermine.TerminVon,MontstrgTermine.TerminBis;"
    End If

    Dim conndb As ALVEDOR.Basics.bnNETDbConn.clsConnDB
    conndb = New ALVEDOR.Basics.bnNETDbConn.clsConnDB

    Dim DBConn As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    DBConn = New ALVEDOR.Basics.bnNETDBConnect.DBConnect
    DBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
    TerminDBPfad = DBConn.GetDBPfad(DBArten.DB_MonteurSteuerung)
    DBConn.Dispose()
    DBConn = Nothing

    conndb.OpenDatabase(TerminDBPfad, ErrNr)
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If

    rsTermine.Database = conndb

    ' An exception from the booking query returns False without logging, whereas the personnel
    ' lookup logs its exceptions.
    Try
      rsTermine.SQL(SuchString, "findTermineNeu", ErrNr)
    Catch ex As Exception
      conndb.Dispose()
      Return (False)
    End Try
    If ErrNr <> 0 Then
      conndb.Dispose()
      Return (False)
    End If


    Dim i As Integer

    ' With no rows, only m_Zaehler is set to 0. Otherwise the array holds one entry per joined
    ' row, ordered by TerminVon and then TerminBis.
    If rsTermine.RecordCount = 0 Then
      m_Zaehler = 0
    Else
      m_Zaehler = rsTermine.RecordCount
      ReDim m_ArrTermine(rsTermine.RecordCount - 1)

      i = 0
      Do While rsTermine.EOF <> True

        clsTerminNeu = New clsTermin

        Call FillTermin(clsTerminNeu, rsTermine)

        Me.m_ArrTermine(i) = clsTerminNeu
        i = i + 1

        rsTermine.MoveNext(1)
      Loop
    End If

    ErrNr = 0

    rsTermine = Nothing
    SuchString = Nothing
    conndb.Dispose()

    FindunerledigteTermine = True

  End Function

#End Region

End Class
