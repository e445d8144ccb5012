' Keeps an in-memory list of special-factor entries for addresses and mirrors each change in the
' address database through the SQL helper of an AddressServer. Find loads all entries of one
' address number into the list, and Refresh reloads a single entry by its key. Add, Update and
' Delete write to the database first and change the list only when that write succeeds. Every
' database method follows one ownership rule: a connection that is already open belongs to the
' caller and stays open, otherwise the method opens its own and closes and clears it on each exit
' path. The server must be set through the constructor or AdressServer before any database method
' runs.
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

'***************************************************************************************************************
' Class SonderFaktoren
'***************************************************************************************************************
<ComClass(SonderFaktoren.ClassId, SonderFaktoren.InterfaceId, SonderFaktoren.EventsId)> _
Public Class SonderFaktoren

#Region "Properties:"
    '***********************************************************************************************************
    ' Eigenschaft AdrServer
    '***********************************************************************************************************
    Public Property AdressServer() As AddressServer
        Get
            AdressServer = m_oAdrSrv
        End Get
        Set(ByVal Value As AddressServer)
            m_oAdrSrv = Value
        End Set
    End Property

    '***********************************************************************************************************
    ' Eigenschaft Count
    '***********************************************************************************************************
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_nCount
        End Get
    End Property

    '***********************************************************************************************************
    ' Eigenschaft Item
    '***********************************************************************************************************
    Public Property Item(ByVal nIndex As Integer) As SpecialFactor
        Get
            ' There is no check against Count, so the spare slot beyond Count is reachable too,
            ' and an index above the array's upper bound throws IndexOutOfRangeException.
            Item = m_SonderFaktoren(nIndex)
        End Get
        Set(ByVal Value As SpecialFactor)
            ' Replaces only the stored reference in the list; the database is not written, which
            ' is what Update does.
            m_SonderFaktoren(nIndex) = Value
        End Set
    End Property

#End Region

#Region "Methods:"
    '***********************************************************************************************************
    ' Methode NewSonderFaktor
    '***********************************************************************************************************
    Public Sub NewSonderFaktor()

        ' Resizes the array to exactly one slot, and creates the array if there was none; the
        ' object already in slot 0 is kept, so it is cleared in place rather than replaced.
        ReDim Preserve m_SonderFaktoren(0)
        If m_SonderFaktoren(0) Is Nothing Then m_SonderFaktoren(0) = New SpecialFactor

        ' Resets every field to empty or zero; any caller still holding this object from Item sees
        ' the reset as well.
        With m_SonderFaktoren(0)
            .AdrNrGes = ""
            .SonderFaktorKey = ""
            .SonderFaktor = 0
            .KostenArt = 0
            .Material = 0
            .Lohn = 0

        End With

        ' Leaves one blank entry counted; Find lowers the count back to 0 right after calling
        ' this.
        m_nCount = 1

    End Sub

    '***********************************************************************************************************
    ' Methode Add
    '***********************************************************************************************************
    Public Function Add(ByVal oNewSonderFaktor As SpecialFactor) As String

        ' True when a connection was already open before the call; the caller then owns it and
        ' this method must leave it open.
        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            ' No connection yet, so one is opened here and must be closed again on every exit path
            ' below.
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return ""
        Else
            bDBTrManaged = True
        End If

        'Sonderfaktor schreiben.
        If Not m_oAdrSrv.SQL.InsertSonderFaktor(oNewSonderFaktor) Then
            ' The insert failed, so the list stays unchanged; a connection opened here is released
            ' before an empty string reports the failure.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return ""
        End If

        'Array vergrößern
        ReDim Preserve m_SonderFaktoren(m_nCount)
        ' The entry is appended only after a successful insert; with Count 2 the array grows to
        ' indices 0..2 and the new object goes into index 2.
        m_SonderFaktoren(m_nCount) = oNewSonderFaktor

        m_nCount += 1

        'Datenbank schließen
        If Not bDBTrManaged Then
            ' Clearing dbAdressen as well as closing it matters, because every method tests it
            ' against Nothing to decide who owns the connection.
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return oNewSonderFaktor.SonderFaktorKey

    End Function

    '***********************************************************************************************************
    ' Methode Delete
    '***********************************************************************************************************
    Public Function Delete(ByVal nIndex As Integer) As Boolean

        Dim nElements As Integer
        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            bDBTrManaged = True
        End If

        'Sonderfaktor löschen.
        If Not m_oAdrSrv.SQL.DeleteSonderFaktor(m_SonderFaktoren(nIndex).SonderFaktorKey) Then
            ' The database row is removed first; if that fails, the list is left exactly as it
            ' was.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Sonderfaktor löschen.
        For nElements = nIndex To m_nCount - 2
            ' Shifts the later entries one place down over the deleted one; with Count 4 and
            ' nIndex 1, entries 2 and 3 move to 1 and 2.
            m_SonderFaktoren(nElements) = m_SonderFaktoren(nElements + 1)
        Next

        'Array verkleinern
        m_nCount -= 1
        ' Drops the last slot, which now duplicates its neighbour; with Count 3 the array ends at
        ' index 2, and deleting the only entry leaves a zero-length array.
        ReDim Preserve m_SonderFaktoren(m_nCount - 1)

        'Datenbank schließen
        If Not bDBTrManaged Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return True

    End Function

    '***********************************************************************************************************
    ' Methode Delete
    '***********************************************************************************************************
    Public Function Delete(ByVal sAdrNrGes As String) As Boolean

        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            bDBTrManaged = True
        End If

        'Alle Sonderfaktoren zu AdrNrGes löschen.
        If Not m_oAdrSrv.SQL.DeleteSonderFaktorAdress(sAdrNrGes) Then
            ' Removes all special factors of this address in the database only; entries already
            ' loaded into the list stay there until the next Find.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Datenbank schließen
        If Not bDBTrManaged Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return True

    End Function

    '***********************************************************************************************************
    ' Methode Update
    '***********************************************************************************************************
    Public Function Update(ByVal oNewSonderFaktor As SpecialFactor) As Boolean

        Dim nSonderFaktor As Integer
        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            bDBTrManaged = True
        End If

        'Sonderfaktor ändern
        If Not m_oAdrSrv.SQL.UpdateSonderFaktor(oNewSonderFaktor) Then
            ' When the database update fails, the in-memory list is not touched.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Sonderfaktor ändern in diesem Objekt
        For nSonderFaktor = 0 To m_nCount - 1
            ' Matches on the key and replaces only the first entry that has it; if no entry
            ' matches, the list is unchanged although True is still returned.
            If m_SonderFaktoren(nSonderFaktor).SonderFaktorKey = oNewSonderFaktor.SonderFaktorKey Then
                m_SonderFaktoren(nSonderFaktor) = oNewSonderFaktor
                Exit For
            End If
        Next

        'Datenbank schließen
        If Not bDBTrManaged Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return True

    End Function

    '***********************************************************************************************************
    ' Methode Refresh (lädt Sonderfaktor Nr. nIndex aus der Datenbank)
    '***********************************************************************************************************
    Public Function Refresh(ByVal nIndex As Integer) As Boolean

        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            bDBTrManaged = True
        End If

        'Sonderfaktor aus Datenbank lesen
        If Not m_oAdrSrv.SQL.QuerySonderFaktor(m_SonderFaktoren(nIndex).SonderFaktorKey) Then
            If Not bDBTrManaged Then
                ' The recordset is cleared together with the connection, so no recordset outlives
                ' a connection this method opened.
                m_oAdrSrv.SQL.rsSonderFaktor = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Hat etwas gelesen?
        If m_oAdrSrv.SQL.rsSonderFaktor.RecordCount = 0 Then
            ' No row for the key counts as success, and the entry at nIndex keeps its old values.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.rsSonderFaktor = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        'Sonderfaktordaten füllen
        If Not SonderFaktorDataFromRecordset(m_oAdrSrv.SQL.rsSonderFaktor, nIndex) Then
            ' With a real index the fill routine writes only that one slot from the current row.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.rsSonderFaktor = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Datenbank schließen
        If Not bDBTrManaged Then
            m_oAdrSrv.SQL.rsSonderFaktor = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return True

    End Function

    '***********************************************************************************************************
    ' Methode Find (füllt das Objekt mit allen geforderten Daten)
    '***********************************************************************************************************
    Public Function Find(ByVal sAdrNrGes As String) As Boolean

        'Altes Objekt löschen
        NewSonderFaktor()
        ' After the reset the array keeps one slot but no entry is counted, so a failed or empty
        ' search leaves Count at 0.
        m_nCount = 0

        Dim bDBTrManaged As Boolean

        'Datenbank öffnen
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            ' If opening fails here, the old entries are already gone and Count stays 0.
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            bDBTrManaged = True
        End If

        'Sonderfaktordaten auslesen
        If Not m_oAdrSrv.SQL.QuerySonderFaktoren(sAdrNrGes) Then
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.rsSonderFaktoren = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Hat etwas gelesen?
        If m_oAdrSrv.SQL.rsSonderFaktoren.RecordCount = 0 Then
            ' No rows for the address is success with an empty list.
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.rsSonderFaktoren = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        'Sonderfaktordaten füllen
        If Not SonderFaktorDataFromRecordset(m_oAdrSrv.SQL.rsSonderFaktoren, -1) Then
            ' The count is reset because the fill may already have set it to the record count
            ' before failing.
            m_nCount = 0
            If Not bDBTrManaged Then
                m_oAdrSrv.SQL.rsSonderFaktoren = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Datenbank schließen
        If Not bDBTrManaged Then
            m_oAdrSrv.SQL.rsSonderFaktoren = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        'Return
        Return True

    End Function

    '***********************************************************************************************************
    ' Methode Exists (Prüft ob ein Sonderfaktor bereits vorliegt)
    '***********************************************************************************************************
    Public Function Exists(ByVal sAdrNrGes As String, ByVal sKostenArt As String, ByVal nSearchType As enuSearchType) As String

        'Vorbesetzung mit Leerstring
        Exists = ""

        ' Returns the first matching key or an empty string; a search type other than the two
        ' handled here keeps the preset empty string.
        Select Case nSearchType
            Case ALVEDOR.Adressverwaltung.renmeLor.enuSearchType.SearchArray

                Dim nOrders As Integer
                Dim sRet As String

                'Durchlaufen des Objektes
                sRet = ""
                For nOrders = 0 To m_nCount - 1
                    ' Address numbers are compared without regard to case, while KostenArt is
                    ' turned into text and compared with the upper-cased argument, so KostenArt 3
                    ' matches "3".
                    If m_SonderFaktoren(nOrders).AdrNrGes.ToUpper = sAdrNrGes.ToUpper Then
                        If m_SonderFaktoren(nOrders).KostenArt.ToString = sKostenArt.ToUpper Then
                            sRet = m_SonderFaktoren(nOrders).SonderFaktorKey
                            Exit For
                        End If
                    End If
                Next
                Return sRet

            Case ALVEDOR.Adressverwaltung.renmeLor.enuSearchType.SearchDatabase

                Dim bDBTrManaged As Boolean

                'Datenbank öffnen
                If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                    ' Same ownership rule as the other methods: only a connection opened here is
                    ' closed again.
                    If Not m_oAdrSrv.SQL.dbOpenAdress Then Return ""
                Else
                    bDBTrManaged = True
                End If

                'Daten auslesen
                If Not m_oAdrSrv.SQL.QuerySonderFaktorKey(sAdrNrGes, sKostenArt) Then
                    If Not bDBTrManaged Then
                        m_oAdrSrv.SQL.rsSonderFaktorKey = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return ""
                End If

                Dim RS As clsConnRS

                RS = m_oAdrSrv.SQL.rsSonderFaktorKey
                With RS
                    If .RecordCount = 0 Then
                        Exists = ""
                    Else
                        ' Only the first row of the result is read, even if the query returns
                        ' several.
                        Exists = .Field("SonderFaktorKey")
                    End If
                End With

                'Datenbank schließen
                If Not bDBTrManaged Then
                    ' The key recordset is released before the connection that this branch opened.
                    m_oAdrSrv.SQL.rsSonderFaktorKey = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If

        End Select

    End Function

    '***********************************************************************************************************
    ' Methode IndexFromKey
    '***********************************************************************************************************
    Public Function IndexFromKey(ByVal sKey As String) As Integer

        ' An empty key never matches, so -1 is returned without scanning.
        If sKey = "" Then Return -1

        Dim nElements As Integer

        For nElements = 0 To m_nCount - 1
            ' Linear search over the counted entries only; the first entry with the key wins, and
            ' slots past Count are never looked at.
            If m_SonderFaktoren(nElements).SonderFaktorKey = sKey Then Return nElements
        Next

        Return -1

    End Function

    '************************************************************************************************************
    ' Methode SonderFaktorDataFromRecordset (füllt die Sonderfaktordaten von nIndex aus dem Recordset RS)
    '************************************************************************************************************
    Private Function SonderFaktorDataFromRecordset(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean

        Try

            Dim nElement As Integer
            Dim nStart As Integer
            Dim nEnd As Integer

            'Datensatzanzahl ermitteln
            If nIndex = -1 Then
                ' With nIndex -1 the whole recordset is loaded: the count becomes RecordCount and
                ' the array is sized to match, so 3 rows give indices 0..2.
                m_nCount = RS.RecordCount
                ' Preserve keeps existing objects, which are then overwritten in place; new slots
                ' start as Nothing and get fresh objects in the loop.
                ReDim Preserve m_SonderFaktoren(m_nCount - 1)

                nStart = 0
                nEnd = m_nCount - 1
            Else
                ' Any other index fills just that one slot from the current row.
                nStart = nIndex
                nEnd = nIndex
            End If

            For nElement = nStart To nEnd
                If m_SonderFaktoren(nElement) Is Nothing Then m_SonderFaktoren(nElement) = New SpecialFactor

                With m_SonderFaktoren(nElement)
                    .AdrNrGes = RS.Field("AdrNrGes")
                    .SonderFaktorKey = RS.Field("SonderFaktorKey")
                    .SonderFaktor = RS.Field("SonderFaktor")
                    .KostenArt = RS.Field("KostenArt")
                    .Material = RS.Field("Material")
                    .Lohn = RS.Field("Lohn")
                End With

                ' Each pass reads the current row and then moves on, so the recordset must sit on
                ' its first row when this is called.
                RS.MoveNext(1)
            Next

            Return True

        Catch ex As Exception

            ' Any error, for example a missing field or a failed conversion, is logged and
            ' reported as False; slots filled before the error keep their new values.
            ErrorLog(ex, "Fehler beim Auslesen der SonderFaktordaten!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            Return False

        End Try

    End Function

#End Region

#Region "Variables:"
    ''' <summary>
    ''' Holds the entries; only indices 0 to m_nCount - 1 count as valid, and the array can be one
    ''' slot longer.
    ''' </summary>
    Private m_SonderFaktoren() As SpecialFactor
    ''' <summary>
    ''' Supplies the SQL helper along with the connection and recordset fields that every database
    ''' method shares and tests.
    ''' </summary>
    Private m_oAdrSrv As AddressServer
    ''' <summary>
    ''' Number of valid entries; after a Find that read no rows the array still holds one cleared
    ''' slot while this is 0.
    ''' </summary>
    Private m_nCount As Integer = 0
#End Region

#Region "Construction /Destruction:"
    '***********************************************************************************************************
    ' Creation
    '***********************************************************************************************************
    Public Sub New()
    End Sub

    '***********************************************************************************************************
    ' Creation
    '***********************************************************************************************************
    Public Sub New(ByVal oAdrSrv As AddressServer)

        ' Every database method dereferences this server, so an object built with the
        ' parameterless constructor needs AdressServer set before such a call.
        m_oAdrSrv = oAdrSrv

    End Sub
#End Region

    ''' <summary>
    ''' Fixed COM identifiers read by the ComClass attribute; changing them gives the class a new
    ''' identity for COM clients.
    ''' </summary>
    Public Const ClassId As String = "9E5A17B9-F164-46fe-A8C5-DFDEB9C601DE"
    Public Const InterfaceId As String = "FC4EC486-7592-4075-98E4-4892ADEBE799"
    Public Const EventsId As String = "576F0E6C-BF96-480d-8261-B04762B574AF"
End Class
