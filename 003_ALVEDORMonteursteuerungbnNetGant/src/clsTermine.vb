' Loads appointment rows from the MontStrgTermine table for a date range into an internal array of
' clsTermin, exposed through the default indexer and Count. Init stores the application path and
' data flags in the shared modDefaultDim module, and Find and FindStatus read them when resolving
' the database path, so Init has to run first. Each search opens its own connection, builds an
' Access-style SQL string with date literals, copies every row through FillTermin and disposes the
' connection again. FindStatus first checks its status lists with IstLiteralListe, because they
' are pasted directly into IN clauses.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports ALVEDOR.Basics
Imports ALVEDOR.Basics.bnNETDbConn

<ComClass(clsTermine.ClassId, clsTermine.InterfaceId, clsTermine.EventsId)>
Partial Public Class clsTermine
    Implements IDisposable

    ''' <summary>
    ''' These three GUIDs are the COM identities that ComClass uses for the class, its interface and
    ''' its events, so changing them breaks COM clients that are already registered.
    ''' </summary>
    Public Const ClassId As String = "A5CFED02-A783-40b7-B815-E915317CBCD7"
    Public Const InterfaceId As String = "01FBFE65-60FD-4b6d-99C6-E16BFE8B183D"
    Public Const EventsId As String = "2890B390-C075-494b-9CD8-4C77184F1606"

#Region "API Declarations"
#Region "for editing .ini-Files"
#If Not KERNEL32_STANDIN Then
    ''' <summary>
    ''' This is the ANSI Win32 INI reader: it copies the value of a key in a section into the
    ''' StringBuilder, up to nSize characters, and returns the number of characters copied.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (
    ByVal lpApplicationName As String,
    ByVal lpKeyName As String,
    ByVal lpDefault As String,
    ByVal lpReturnedString As System.Text.StringBuilder,
    ByVal nSize As Integer,
    ByVal lpFileName As String) As Integer
#End If

#End Region

#End Region
#Region "Members"
#End Region
#Region "Events"
#End Region
#Region "Arrays"
    ''' <summary>
    ''' Holds the result of the last successful Find or FindStatus, sized exactly to the row count;
    ''' a later search that finds no rows resets Count to 0 but leaves the old array in place, so
    ''' callers must loop to Count rather than to the array bound.
    ''' </summary>
    Private m_ArrTermine() As clsTermin
#End Region
#Region "Connections"
    Dim dbaddnew As clsConnDB
    Dim ierraddnew As Short
    Dim dbaddnewUser As clsConnDB
    Dim ierraddnewuser As Short
#End Region
#Region "Fields"
    Public bNOMSGFORMobMonteur As Boolean = False
    Private disposedValue As Boolean = False
#End Region
#Region "Properties"
    Private m_Zaehler As Integer
#Region "Indexer"
    ''' <summary>
    ''' The index is zero-based and valid from 0 to Count - 1; before any search has filled the
    ''' array it is Nothing, so reading an item raises an error.
    ''' </summary>
    <ComVisible(False)>
    Default Public Property Item(ByVal Index As Integer) As clsTermin
        Get
            Item = m_ArrTermine(Index)
        End Get
        Set(ByVal Value As clsTermin)
            m_ArrTermine(Index) = Value
        End Set
    End Property
#End Region

    Public ReadOnly Property Count() As Integer
        Get
            Count = m_Zaehler
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>
    ''' Writes shared module state rather than instance fields, so every clsTermine instance sees
    ''' the last values passed here; the function always returns True.
    ''' </summary>
    Public Overloads Function Init(ByVal AppPath As String, ByVal sLoginInfo As String, ByVal bBenutztEigeneGrdDaten As Boolean, ByVal bDemoVersion As Boolean) As Boolean
        modDefaultDim.BenutzerID = sLoginInfo
        modDefaultDim.BenutztEigeneGrdDaten = bBenutztEigeneGrdDaten
        modDefaultDim.DemoVersion = bDemoVersion
        modDefaultDim.AppPath = AppPath
        Return True
    End Function

    ''' <summary>
    ''' Copies one recordset row into the appointment, column by column. A value that cannot be
    ''' converted, such as a NULL in an integer column, raises an error out of Find or FindStatus,
    ''' except in the Try blocks below.
    ''' </summary>
    Private Sub FillTermin(ByRef objTermin As clsTermin, ByRef tRec As clsConnRS)
        With objTermin
            .TerminID = CInt(tRec.Field("TerminID"))
            .Art = CStr(tRec.Field("Art"))
            .Typ = CStr(tRec.Field("Typ"))
            .Status = CStr(tRec.Field("Status"))
            .TypNr = CStr(tRec.Field("TypNr"))
            .TerminArt = CStr(tRec.Field("TerminArt"))
            .WV = CBool(tRec.Field("WV"))
            .Kurzbezeichnung = CStr(tRec.Field("Kurzbezeichnung"))
            .Beschreibung = CStr(tRec.Field("Beschreibung"))
            .TerminDauertermin = CStr(tRec.Field("TerminDauertermin"))
            .Adresse = CStr(tRec.Field("Adresse"))
            .WartMK = CInt(tRec.Field("WartMK"))
            .WartTerminNr = CStr(tRec.Field("WartTerminNr"))
            ' Date columns are only assigned when their text is not empty, so an empty value
            ' leaves the date at whatever the new clsTermin holds.
            If CStr(tRec.Field("TerminVon")) <> "" Then .TerminVon = CDate(tRec.Field("TerminVon"))
            If CStr(tRec.Field("TerminBis")) <> "" Then .TerminBis = CDate(tRec.Field("TerminBis"))
            If CStr(tRec.Field("WVDatum")) <> "" Then .WVDatum = CDate(tRec.Field("WVDatum"))
            .Privat = CBool(tRec.Field("Private"))
            .InternExtern = CBool(tRec.Field("InternExtern"))
            .BStatus = CInt(tRec.Field("BStatus"))
            .BTyp = CInt(tRec.Field("BTyp"))
            .TerminSerieID = CInt(tRec.Field("TerminSerieID"))
            .BenutzerIDCre = CStr(tRec.Field("Createuser"))
            If CStr(tRec.Field("Createdate")) <> "" Then .DatumCre = CDate(tRec.Field("Createdate"))
            .BenutzerIDEdit = CStr(tRec.Field("Edituser"))
            If CStr(tRec.Field("Editdate")) <> "" Then .DatumEdit = CDate(tRec.Field("Editdate"))
            .PictureIndex = CInt(tRec.Field("PictureIndex"))
            .IDSerie = CInt(tRec.Field("IDSERIE"))
            .ausSerieEntfernt = CBool(tRec.Field("ausSerieEntfernt"))
            ' SyncDate and SyncItemID each get their own Try, so a missing or unreadable sync
            ' column does not stop the other column from being read.
            Try
                If CStr(tRec.Field("SyncDate")) <> "" Then .SyncDate = CDate(tRec.Field("SyncDate"))
            Catch
            End Try
            Try
                If CStr(tRec.Field("SyncItemID")) <> "" Then .SyncItemID = CStr(tRec.Field("SyncItemID"))
            Catch
            End Try
            'Neu ab 01.07.2011 [KES]
            Try
                ' These five fields share one Try, so a failure stops the rest of the block: if
                ' KundenterminerinnerungArt cannot be read, then Empfaenger, Datum and
                ' ErfolgreichVersendet keep their previous values.
                .KundenterminerinnerungAktiv = CBool(tRec.Field("KundenterminerinnerungAktiv"))
                .KundenterminerinnerungArt = CInt(tRec.Field("KundenterminerinnerungArt"))
                .KundenterminerinnerungEmpfaenger = CStr(tRec.Field("KundenterminerinnerungEmpfaenger"))
                .KundenterminerinnerungDatum = CDate(tRec.Field("KundenterminerinnerungDatum"))
                .KundenterminerinnerungErfolgreichVersendet = CStr(tRec.Field("KundenterminerinnerungErfolgreichVersendet"))
            Catch
            End Try


        End With
    End Sub
    'Diese Prozedur soll nur die wichtigsten Daten fuellen, um die Geschwindigkeit zu steigern...
    Private Sub FillTerminFAST(ByRef objTermin As clsTermin, ByRef tRec As clsConnRS)
        ' Fills only the fields needed for display. Unlike FillTermin it converts TerminVon and
        ' TerminBis without checking for empty text, so an empty value raises an error here.
        With objTermin
            .TerminID = CInt(tRec.Field("TerminID"))
            .Typ = CStr(tRec.Field("Typ"))
            .Status = CStr(tRec.Field("Status"))
            .TypNr = CStr(tRec.Field("TypNr"))
            .Kurzbezeichnung = CStr(tRec.Field("Kurzbezeichnung"))
            .Beschreibung = CStr(tRec.Field("Beschreibung"))
            .Adresse = CStr(tRec.Field("Adresse"))
            .TerminVon = CDate(tRec.Field("TerminVon"))
            .TerminBis = CDate(tRec.Field("TerminBis"))
            .Privat = CBool(tRec.Field("Private"))
            .BTyp = CInt(tRec.Field("BTyp"))
        End With
    End Sub

    ''' <summary>
    ''' Replaces the array with every appointment that overlaps the days from Firstdate to LastDate,
    ''' and returns True whether or not rows are found.
    ''' </summary>
    Public Function Find(ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean


        Dim dbaddnew As clsConnDB
        Dim ierraddnew As Short
        Dim tRec As New clsConnRS
        Dim sDatSQL1, sDatSQL2, sSQL, sDBPfad As String
        Dim objTermin As clsTermin
        Dim i As Integer

        'Datum Aufbereiten
        sDatSQL1 = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        ' The literals are built month first (#MM/dd/yyyy#), the form Access SQL expects whatever
        ' the machine's locale. The end literal is pushed to 23:59:59, so the whole last day is
        ' included.
        sDatSQL2 = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"


        ' The four OR branches match appointments that lie inside the range, span the whole range,
        ' cover its start, or cover its end. Together they select exactly the appointments with
        ' TerminVon <= end and TerminBis >= start.
        sSQL = "select * from MontStrgTermine where ((TerminVon >= " & sDatSQL1 & " and TerminBis <= " & sDatSQL2 & ") or (TerminVon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL2 & ") or (Terminvon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL1 & ") or (Terminvon <= " & sDatSQL2 & " and TerminBis >= " & sDatSQL2 & ")) ORDER BY TerminID;"

        ' A new connection is opened for each call and disposed on both exit paths below, so no
        ' connection stays open between searches.
        dbaddnew = New clsConnDB
        With New ALVEDOR.Basics.bnNETDBConnect.DBConnect
            .Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten)
            sDBPfad = .GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.enMS)
            .Dispose()
        End With
        dbaddnew.OpenDatabase(sDBPfad, ierraddnew)


        'Daten holen
        tRec.Database = dbaddnew
        tRec.SQL(sSQL, "findTermine", ierraddnew, 0)

        ' No rows: Count becomes 0 and the previous array is kept as it is.
        If tRec.RecordCount = 0 Then
            m_Zaehler = 0
            tRec = Nothing
            dbaddnew.Dispose()
            Return True
        End If

        m_Zaehler = CInt(tRec.RecordCount)
        ' The loop writes one entry per row until EOF, so the array size depends on RecordCount
        ' matching the number of rows the cursor actually delivers.
        ReDim m_ArrTermine(tRec.RecordCount - 1)

        i = 0
        Do While Not tRec.EOF()
            objTermin = New clsTermin
            FillTermin(objTermin, tRec)
            m_ArrTermine(i) = objTermin 'Hinzufügen des User zum ARRAY
            i = i + 1
            tRec.MoveNext(1)
        Loop

        tRec = Nothing
        dbaddnew.Dispose()

        Find = True
    End Function

    ''' <summary>
    ''' Status and BStatus are comma-separated literal lists placed inside IN (...), for example
    ''' "'A','B'" or "1,2". If both are given, a row matches either list; otherwise only the
    ''' non-empty list filters. The date overlap rule is the same as in Find.
    ''' </summary>
    Public Overloads Function FindStatus(ByVal Status As String, ByVal BStatus As String, ByVal Firstdate As Date, ByVal LastDate As Date) As Boolean


        Dim dbaddnew As clsConnDB
        Dim ierraddnew As Short
        Dim tRec As New clsConnRS
        Dim sDatSQL1, sDatSQL2, sSQL, sDBPfad As String
        Dim objTermin As clsTermin
        Dim i As Integer

        'Datum Aufbereiten
        sDatSQL1 = "#" & Format(Firstdate, "MM") & "/" & Format(Firstdate, "dd") & "/" & Format(Firstdate, "yyyy") & "#"
        sDatSQL2 = "#" & Format(LastDate, "MM") & "/" & Format(LastDate, "dd") & "/" & Format(LastDate, "yyyy") & " 23:59:59#"


        ' A non-empty list that fails the literal check ends the search with False and Count 0,
        ' before any SQL is built or any connection is opened.
        If (Status <> "" AndAlso Not IstLiteralListe(Status)) OrElse (BStatus <> "" AndAlso Not IstLiteralListe(BStatus)) Then
            m_Zaehler = 0
            Return False
        End If

        If Status <> "" And BStatus <> "" Then
            sSQL = "select * from MontStrgTermine where ([BStatus] in (" & BStatus & ") or [Status] in (" & Status & "))" & "and ((TerminVon >= " & sDatSQL1 & " and TerminBis <= " & sDatSQL2 & ") or (TerminVon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL2 & ") or (Terminvon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL1 & ") or (Terminvon <= " & sDatSQL2 & " and TerminBis >= " & sDatSQL2 & ")) ORDER BY TerminID;"
        ElseIf Status = "" Then
            sSQL = "select * from MontStrgTermine where [BStatus] in (" & BStatus & ")and ((TerminVon >= " & sDatSQL1 & " and TerminBis <= " & sDatSQL2 & ") or (TerminVon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL2 & ") or (Terminvon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL1 & ") or (Terminvon <= " & sDatSQL2 & " and TerminBis >= " & sDatSQL2 & ")) ORDER BY TerminID;"
        Else
            sSQL = "select * from MontStrgTermine where [Status] in (" & Status & ") and ((TerminVon >= " & sDatSQL1 & " and TerminBis <= " & sDatSQL2 & ") or (TerminVon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL2 & ") or (Terminvon <= " & sDatSQL1 & " and TerminBis >= " & sDatSQL1 & ") or (Terminvon <= " & sDatSQL2 & " and TerminBis >= " & sDatSQL2 & ")) ORDER BY TerminID;"
        End If

        dbaddnew = New clsConnDB
        With New ALVEDOR.Basics.bnNETDBConnect.DBConnect
            .Init(modDefaultDim.AppPath, modDefaultDim.LoginInfo, modDefaultDim.BenutztEigeneGrdDaten)
            sDBPfad = .GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.enMS)
        End With
        dbaddnew.OpenDatabase(sDBPfad, ierraddnew)


        'Daten holen
        tRec.Database = dbaddnew
        tRec.SQL(sSQL, "findTermine", ierraddnew, 0)

        If tRec.RecordCount = 0 Then
            m_Zaehler = 0
            tRec = Nothing
            dbaddnew.Dispose()

            Return True
        End If

        m_Zaehler = CInt(tRec.RecordCount)
        ReDim m_ArrTermine(tRec.RecordCount - 1)

        i = 0
        Do While Not tRec.EOF()
            objTermin = New clsTermin
            FillTermin(objTermin, tRec)
            m_ArrTermine(i) = objTermin 'Hinzufügen des User zum ARRAY
            i = i + 1
            tRec.MoveNext(1)
        Loop

        tRec = Nothing
        dbaddnew.Dispose()

        Return True
    End Function

    'Prueft, ob die Liste nur aus durch Kommas getrennten Zahlen oder Textliteralen besteht
    Private Function IstLiteralListe(ByVal sListe As String) As Boolean
        Dim i As Integer = 0
        Dim n As Integer = sListe.Length
        Do
            Do While i < n AndAlso Char.IsWhiteSpace(sListe(i))
                i += 1
            Loop
            ' Reached at the start of the text and after every comma, so an empty string, a blank
            ' string or a trailing comma returns False.
            If i >= n Then Return False
            Dim c As Char = sListe(i)
            If c = "'"c OrElse c = """"c Then
                i += 1
                Dim bGeschlossen As Boolean = False
                Do While i < n
                    If sListe(i) = c Then
                        ' A doubled quote character stands for the quote itself and stays inside
                        ' the literal, so 'a''b' is read as one item. A literal that reaches the
                        ' end without its closing quote is rejected.
                        If i + 1 < n AndAlso sListe(i + 1) = c Then
                            i += 2
                        Else
                            i += 1
                            bGeschlossen = True
                            Exit Do
                        End If
                    Else
                        i += 1
                    End If
                Loop
                If Not bGeschlossen Then Return False
            Else
                Dim iStart As Integer = i
                If c = "-"c OrElse c = "+"c Then i += 1
                ' Digits and dots are accepted in any order, so "1.2.3" passes, while letters end
                ' the number and are then rejected at the comma check.
                Do While i < n AndAlso ((sListe(i) >= "0"c AndAlso sListe(i) <= "9"c) OrElse sListe(i) = "."c)
                    i += 1
                Loop
                ' Fails when no character was consumed, or when the item does not end with a
                ' digit: "-" stops on the sign and "5." stops on the dot, so both are rejected.
                If i = iStart OrElse Not (sListe(i - 1) >= "0"c AndAlso sListe(i - 1) <= "9"c) Then Return False
            End If
            Do While i < n AndAlso Char.IsWhiteSpace(sListe(i))
                i += 1
            Loop
            ' After an item only the end of the text (True) or a comma may follow; the comma then
            ' requires another item on the next pass.
            If i >= n Then Return True
            If sListe(i) <> ","c Then Return False
            i += 1
        Loop
    End Function


#End Region
End Class
