' Keeps an array of Location entries in step with the address database through the SQL object of
' the assigned AddressServer. Each database method opens the address database if none is open, and
' then clears its recordsets and closes it on every exit path, but leaves an already open
' connection and its recordsets alone. The Find overloads and Refresh fill the array through
' OrtDataFromRecordSet; Add, Delete and Update write to the database first and touch the array
' only after success. The server must be assigned before any database call, and Count, not the
' array length, gives the valid slots.
Imports System.Windows.Forms
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

<Serializable()> _
<ComClass("3C9FB716-D2EA-4f81-B728-0C38E8A477E4", "2651E884-FBCC-448f-AF2B-988A5796FF5B", "CC777218-C3FF-420a-BC8D-E9F3A1E04B12")> _
Public Class Orte

#Region " COM Interna and GUIDs "

    Public Const ClassId As String = "3C9FB716-D2EA-4f81-B728-0C38E8A477E4"
    Public Const InterfaceId As String = "2651E884-FBCC-448f-AF2B-988A5796FF5B"
    Public Const EventsId As String = "CC777218-C3FF-420a-BC8D-E9F3A1E04B12"


#End Region

    ' Lokale Variablen
    Private m_Orte() As ALVEDOR.Adressverwaltung.renmeLor.Location
    ''' <summary>
    ''' Source of the SQL object, the error message type and the log file used below; it is
    ''' dereferenced without a check, so every database method needs it set first.
    ''' </summary>
    Private m_oAdrSrv As ALVEDOR.Adressverwaltung.renmeLor.AddressServer
    ''' <summary>
    ''' Number of valid slots in m_Orte; the array can be longer, for example one slot with Count 0
    ''' after a Find that returns no rows.
    ''' </summary>
    Private m_nCount As Integer = 0

#If Not KERNEL32_STANDIN Then
    ''' <summary>
    ''' ANSI import of the Windows ini-file reader used by GetLaenderBezeichnung; it returns the
    ''' number of characters copied into the buffer, not counting the terminating null.
    ''' </summary>
    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End If

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Assigns the server used by all database methods, so this is the constructor to use unless
    ''' AdressServer is set later.
    ''' </summary>
    Public Sub New(ByVal oAdrSrv As AddressServer)
        MyBase.New()
        m_oAdrSrv = oAdrSrv
    End Sub


    ' Eigenschaften des AdressServers
    Public Property AdressServer() As ALVEDOR.Adressverwaltung.renmeLor.AddressServer
        Get
            AdressServer = m_oAdrSrv
        End Get
        Set(ByVal Value As ALVEDOR.Adressverwaltung.renmeLor.AddressServer)
            m_oAdrSrv = Value
        End Set
    End Property

    ' Lesezugriff auf die Anzahl der Ort
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_nCount
        End Get
    End Property

    ''' <summary>
    ''' Reads or replaces a slot directly by zero-based index; the index is checked only against the
    ''' array bounds, which can reach past Count - 1, and an index outside them raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As ALVEDOR.Adressverwaltung.renmeLor.Location
        Get
            Item = m_Orte(nIndex)
        End Get
        Set(ByVal Value As ALVEDOR.Adressverwaltung.renmeLor.Location)
            m_Orte(nIndex) = Value
        End Set
    End Property

    ' Funktion legt eine neue Ortbeschreibung in der Sammlung an
    Public Sub NewOrt()
        ' Cuts the array to a single slot and keeps the object already in slot 0, so that object
        ' is reset in place rather than replaced; all other entries are dropped.
        ReDim Preserve m_Orte(0)
        If m_Orte(0) Is Nothing Then m_Orte(0) = New ALVEDOR.Adressverwaltung.renmeLor.Location
        With m_Orte(0)
            .Changed = False
            .Typ = Location.LocationType.Strasse
            .Land = ""
            .OrtId = -1
            .PLZN = -1
            .PLZ = ""
            .Ort = ""
        End With
        ' Count 1 makes the blank entry reachable as Item(0); the Find overloads call this and
        ' then set Count back to 0.
        m_nCount = 1
    End Sub

    ' Funktion fügt ein neue Ort Directory in die Datenbank ein
    Public Function Add(ByVal oNewOrt As ALVEDOR.Adressverwaltung.renmeLor.Location) As Integer
        Dim bDbAdresseOpen As Boolean
        Dim nC As Integer
        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return -1
            End If
        Else
            ' True means the caller owns the open connection, so none of the exits below close it
            ' or clear its recordsets.
            bDbAdresseOpen = True
        End If

        ' Pass counter: it starts at 1 and is raised each pass before the limit check, so passes 1
        ' to 8 can exit with a free id, and the ninth returns -1 before its result is examined.
        nC = 1
        ' Neue OrtId suchen
        Do While True
            ' A preset id is kept if free. If that id is already taken, it is reset to -1 below,
            ' so the next pass fetches a new id.
            If oNewOrt.OrtId = -1 Then
                ' On success the candidate id is read from field NewOrtId of rsNewOrtId.
                If Not m_oAdrSrv.SQL.QueryOrtIdNext() Then
                    If Not bDbAdresseOpen Then
                        m_oAdrSrv.SQL.rsNewOrtId = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If
                ' A NewOrtId of 0 becomes 1, so the first id handed out is never 0.
                If CInt(m_oAdrSrv.SQL.rsNewOrtId.Field("NewOrtId")) = 0 Then
                    oNewOrt.OrtId = 1
                Else
                    oNewOrt.OrtId = CInt(m_oAdrSrv.SQL.rsNewOrtId.Field("NewOrtId"))
                End If
            End If
            ' Looks up the candidate id; rsOrt then holds its rows, and any row means the id is
            ' already in use.
            If Not m_oAdrSrv.SQL.QueryOrt(oNewOrt.OrtId) Then
                If Not bDbAdresseOpen Then
                    m_oAdrSrv.SQL.rsOrt = Nothing
                    m_oAdrSrv.SQL.rsNewOrtId = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return -1
            End If
            If m_oAdrSrv.SQL.rsOrt.RecordCount > 0 Then oNewOrt.OrtId = -1
            nC = nC + 1
            If nC = 10 Then
                If Not bDbAdresseOpen Then
                    m_oAdrSrv.SQL.rsOrt = Nothing
                    m_oAdrSrv.SQL.rsNewOrtId = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return -1
            End If

            If m_oAdrSrv.SQL.rsOrt.RecordCount = 0 Then Exit Do
        Loop

        ' The id is settled, so the id recordset is released here, while rsOrt stays until after
        ' the insert.
        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsNewOrtId = Nothing
        End If
        ' Neues Ort Directory einfügen
        If Not m_oAdrSrv.SQL.InsertOrt(oNewOrt) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return -1
        End If

        ' Appends at index Count: ReDim Preserve sizes the array to exactly Count + 1 slots, so
        ' spare slots past Count are dropped. Example: Count 2 gives bounds 0 to 2, the new entry
        ' lands in slot 2 and Count becomes 3.
        ReDim Preserve m_Orte(m_nCount)
        m_Orte(m_nCount) = oNewOrt
        m_nCount += 1
        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        ' The array now holds the very object the caller passed in, and the id returned is the one
        ' written into it by the loop above.
        Return oNewOrt.OrtId
    End Function

    ' Funktion löscht einen Ort aus dem Directory
    Public Function Delete(ByVal nIndex As Integer) As Boolean
        Dim bDbAdresseOpen As Boolean
        Dim nC As Integer
        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        ' Ort Directory löschen
        If Not m_oAdrSrv.SQL.DeleteOrt(m_Orte(nIndex).OrtId) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        ' Array - Index Adjustment
        For nC = nIndex To m_nCount - 2
            m_Orte(nC) = m_Orte(nC + 1)
        Next
        m_nCount -= 1
        ReDim Preserve m_Orte(m_nCount - 1)
        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion aktualisiert ein Ort Directory in der Datenbank
    Public Function Update(ByVal nIndex As Integer, ByVal oNewOrt As ALVEDOR.Adressverwaltung.renmeLor.Location) As Boolean
        Dim bDbAdresseOpen As Boolean
        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryOrt(oNewOrt.OrtId) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        ' Ort Directory updaten
        If Not m_oAdrSrv.SQL.UpdateOrt(oNewOrt) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        m_Orte(nIndex) = oNewOrt

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion aktuallisert den Ort Directory aus der Datenbank
    Public Function Refresh(ByVal nIndex As Integer) As Boolean
        Dim bDbAdresseOpen As Boolean
        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        ' Ort Directory aus der Datenbank holen
        If Not m_oAdrSrv.SQL.QueryOrt(m_Orte(nIndex).OrtId) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        ' No matching row still counts as success and leaves the slot as it was.
        If m_oAdrSrv.SQL.rsOrt.RecordCount = 0 Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        ' Passing nIndex makes OrtDataFromRecordSet fill only that slot from the recordset's
        ' current row.
        If Not OrtDataFromRecordSet(m_oAdrSrv.SQL.rsOrt, nIndex) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion überprüft, ob eine Ort Directory bereits vorhanden ist
    Public Function Exists(ByVal sLand As String, ByVal sPLZ As String, ByVal sOrt As String, ByVal nType As Location.LocationType, ByVal nSearchType As enuSearchType) As Integer
        Dim bDbAdresseOpen As Boolean
        Dim nC As Integer
        Dim nId As Integer

        Select Case nSearchType
            Case enuSearchType.SearchArray
                nId = -1
                For nC = 0 To m_nCount - 1
                    ' Country and place compare case-insensitively, the postal code is compared as
                    ' GetNum's numeric form against PLZN, and the type must match exactly; because
                    ' And does not short-circuit, GetNum runs for every slot scanned.
                    If m_Orte(nC).Land.ToUpper = sLand.ToUpper And _
                     m_Orte(nC).PLZN = CInt(m_oAdrSrv.SQL.GetNum(sPLZ)) And _
                     m_Orte(nC).Ort.ToUpper = sOrt.ToUpper And _
                     m_Orte(nC).Typ = nType Then
                        nId = m_Orte(nC).OrtId
                        Exit For
                    End If
                Next
                Return nId

            Case enuSearchType.SearchDatabase
                ' Adress-Datenbank checken
                If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                    If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                        Return -1
                    End If
                Else
                    bDbAdresseOpen = True
                End If

                ' Ort Directory aus der Datenbank holen
                If Not m_oAdrSrv.SQL.QueryOrtID(sLand, sPLZ, sOrt, nType, clsSQL.enuOperator.opEquals, True) Then
                    If Not bDbAdresseOpen Then
                        m_oAdrSrv.SQL.rsOrtId = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If

                If m_oAdrSrv.SQL.rsOrtId.RecordCount = 0 Then
                    nId = -1
                Else
                    ' If several rows come back, only the current row's OrtId is returned.
                    nId = CInt(m_oAdrSrv.SQL.rsOrtId.Field("OrtId"))
                End If

                If Not bDbAdresseOpen Then
                    m_oAdrSrv.SQL.rsOrtId = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return nId
        End Select
    End Function

    ' Funktion zählt die Adressen eines bestimmten Ortes
    Public Function AddressCount(ByVal nOrtId As Integer) As Integer
        Dim bDbAdresseOpen As Boolean
        Dim nAnz As Integer
        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return -1
            End If
        Else
            bDbAdresseOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryAdressenCountOrt(nOrtId) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsAdressenCount = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return -1
        End If

        If m_oAdrSrv.SQL.rsAdressenCount.RecordCount = 0 Then
            nAnz = 0
        Else
            nAnz = CInt(m_oAdrSrv.SQL.rsAdressenCount.Field("Anz"))
        End If

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsAdressenCount = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return nAnz

    End Function

    ' Funktion sammelt alle Orte und speichert Sie im Array
    Public Function Find() As Boolean
        Dim bDbAdresseOpen As Boolean
        ' Sammlungen nullen
        NewOrt()
        m_nCount = 0

        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryOrte() Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If m_oAdrSrv.SQL.rsOrte.RecordCount = 0 Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        ' -1 asks for every row, filled from slot 0 onward in recordset order.
        If Not OrtDataFromRecordSet(m_oAdrSrv.SQL.rsOrte, -1) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrte = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion sammelt ein bestimmtes Ort und speichert Sie im Array
    Public Function Find(ByVal nOrtID As Integer, ByVal nOrtPstfID As Location.LocationType) As Boolean
        Dim bDbAdresseOpen As Boolean
        NewOrt()
        m_nCount = 0

        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        ' Ort Directory aus der Datenbank holen
        If Not m_oAdrSrv.SQL.QueryOrt(nOrtID) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If m_oAdrSrv.SQL.rsOrt.RecordCount = 0 Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        If Not OrtDataFromRecordSet(m_oAdrSrv.SQL.rsOrt, -1) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion sammelt ein bestimmtes Ort und speichert Sie im Array
    Public Function Find(ByVal sPLZ As String, ByVal sLand As String, ByVal lTyp As Location.LocationType) As Boolean
        Dim bDbAdresseOpen As Boolean
        NewOrt()
        m_nCount = 0

        ' An empty postal code returns False before any database access, with the array already
        ' cleared to Count 0.
        If sPLZ = "" Then Return False

        ' Adress-Datenbank checken
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbAdresseOpen = True
        End If

        ' Filtering by postal code, country and type is left to the SQL object; every row it
        ' returns is loaded.
        If Not m_oAdrSrv.SQL.QueryOrte(sPLZ, sLand, lTyp) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If m_oAdrSrv.SQL.rsOrte.RecordCount = 0 Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If

        If Not OrtDataFromRecordSet(m_oAdrSrv.SQL.rsOrte, -1) Then
            If Not bDbAdresseOpen Then
                m_oAdrSrv.SQL.rsOrte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not bDbAdresseOpen Then
            m_oAdrSrv.SQL.rsOrte = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function

    ' Funktion liest die Ländersbezeichnung aus der bnLaender.ini
    Public Function GetLaenderBezeichnung(ByVal sLand As String) As String
        Dim nRet As Integer
        Dim sBuffer As New System.Text.StringBuilder(256)
        nRet = GetPrivateProfileString("Laender", sLand, "", sBuffer, sBuffer.Capacity, clsBnNETInit.AppPath & "bnLaender.ini")
        If nRet > 0 Then
            ' nRet is the copied length, so Left trims the buffer to it; a longer value comes back
            ' cut to fit the 256-character buffer.
            Return Left(sBuffer.ToString, nRet)
        Else
            Return ""
        End If
    End Function

    ' Funktion füllt die Ort Ojekten mit der Daten aus RecordSet
    Private Function OrtDataFromRecordSet(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean
        Dim nC As Integer
        Dim nBis As Integer
        Try
            If nIndex = -1 Then
                ' Count grows with each row read, so a failure partway leaves only those counted.
                ' Example: RecordCount 3 gives bounds 0 to 2, and slots 0, 1 and 2 are filled in
                ' row order.
                m_nCount = 0
                ReDim Preserve m_Orte(RS.RecordCount - 1)
                nC = 0
                nBis = RS.RecordCount - 1
            Else
                nC = nIndex
                nBis = nIndex
            End If

            Do While nC <= nBis
                ' An object already in the slot is overwritten in place, so other references to it
                ' see the new values.
                If m_Orte(nC) Is Nothing Then m_Orte(nC) = New Location
                With m_Orte(nC)
                    ' Changed is not read, so it keeps whatever the object already held.
                    .OrtId = CInt(RS.Field("OrtId"))
                    .Land = CStr(RS.Field("Land"))
                    .PLZ = CStr(RS.Field("PLZ"))
                    .PLZN = CInt(RS.Field("PLZN"))
                    .Ort = CStr(RS.Field("Ort"))
                    .Typ = CType(CInt(RS.Field("OrtTyp")), Location.LocationType)
                End With
                ' Count is raised row by row only in the full-load case; a single-slot refresh
                ' leaves it unchanged.
                If nIndex = -1 Then m_nCount = nC + 1
                RS.MoveNext(1)
                nC += 1
            Loop
            Return True

        Catch ex As Exception
            ErrorLog(ex, "Fehler beim Auslesen der Orte aus dem Recordset!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            Return False
        End Try

    End Function

End Class
