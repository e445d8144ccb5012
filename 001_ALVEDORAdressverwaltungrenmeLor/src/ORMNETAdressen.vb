' Keeps an in-memory list of contact persons in step with the address database, and sets up the
' address server those operations run through. Each list operation reaches the database through
' the server's SQL object. If no connection is open, it opens one and closes it again in its
' Finally block; if the caller already opened one through dbOpenDatabase, it leaves that
' connection open. Results of queries pass through the shared recordset rsAnsprechpartner. The
' server must have completed Init before any list operation runs, because SQL is only created
' there.
Option Explicit On
Option Strict On

Imports ALVEDOR.Basics.bnNETLogging
Imports ALVEDOR.basics.bnNETAdressen
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETDbConn

''' <summary>
''' These COM identifiers must stay identical to the ClassId, InterfaceId and EventsId constants
''' below, or COM clients will no longer find the class.
''' </summary>
<Microsoft.VisualBasic.ComClass("7e5d4704-a5ff-4d15-9861-0cea48b26f05", "a9918fcc-98ad-403f-84ba-1992c6c8499d", "015145df-9777-43b7-aea5-3ca61f53c439")> _
Public Class Ansprechpartnern
    Public Const ClassId As String = "7e5d4704-a5ff-4d15-9861-0cea48b26f05"
    Public Const InterfaceId As String = "a9918fcc-98ad-403f-84ba-1992c6c8499d"
    Public Const EventsId As String = "015145df-9777-43b7-aea5-3ca61f53c439"

    ''' <summary>
    ''' Holds the loaded persons; only indexes 0 to m_nCount - 1 count as entries. After a Find that
    ''' returns no rows, index 0 still holds a blank placeholder while the count is 0.
    ''' </summary>
    Private m_Ansprechpartner() As Ansprechpartner
    Private m_oAdrSrv As AddressServer
    Private m_nCount As Integer = 0

    ''' <summary>
    ''' Leaves the server unset, so AdressServer must be assigned before Add, Delete, Update or Find
    ''' is called.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal oAdrSrv As AddressServer)

        m_oAdrSrv = oAdrSrv
    End Sub

    Public Property AdressServer() As AddressServer
        Get
            AdressServer = m_oAdrSrv
        End Get
        Set(ByVal Value As AddressServer)
            m_oAdrSrv = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = m_nCount
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the array directly, so the index must lie between 0 and Count - 1.
    ''' Assigning here changes only the list, never the database.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As Ansprechpartner
        Get
            Return m_Ansprechpartner(nIndex)
        End Get
        Set(ByVal Value As Ansprechpartner)
            m_Ansprechpartner(nIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new person's ID on success and -1 on any failure. The list grows only after both
    ''' database steps succeed.
    ''' </summary>
    Public Function Add(ByVal oNewAnsprechpartner As Ansprechpartner) As Integer
        Dim DbAlreadyOpen As Boolean

        Try
            If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                If Not m_oAdrSrv.SQL.dbOpenAdress() Then Return -1
            Else
                DbAlreadyOpen = True
            End If

            ' The insert goes ahead only if this query on the person's ID returns True.
            If Not m_oAdrSrv.SQL.QueryAnsprechpartner(oNewAnsprechpartner.AnsprechpartnerID) Then
                Add = -1
                Exit Function
            End If

            If Not (m_oAdrSrv.SQL.InsertAnsprechpartner(oNewAnsprechpartner)) Then
                Add = -1
                Exit Function
            End If

            ' Grows the array by exactly one slot: with two entries it is resized to indexes 0 to
            ' 2, the new person goes to index 2 and the count becomes 3.
            ReDim Preserve m_Ansprechpartner(m_nCount)

            m_Ansprechpartner(m_nCount) = oNewAnsprechpartner
            m_nCount = m_nCount + 1

            ' The returned ID is taken from the passed object, not read back from the database.
            Add = oNewAnsprechpartner.AnsprechpartnerID
        Finally
            ' Closes and releases the connection only if this call opened it; a connection opened
            ' by the caller stays open.
            If Not DbAlreadyOpen Then
                m_oAdrSrv.SQL.rsAnsprechpartner = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns False if either database delete fails. A person who is missing from the list still
    ''' counts as success once the database rows are gone.
    ''' </summary>
    Public Function Delete(ByVal AnsprechpartnerId As Integer) As Boolean
        Dim DbAlreadyOpen As Boolean
        Dim i, j As Integer

        Try
            If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                If Not m_oAdrSrv.SQL.dbOpenAdress() Then Return False
            Else
                DbAlreadyOpen = True
            End If

            ' Contacts are deleted first; if that fails, the person row is left untouched.
            If Not m_oAdrSrv.SQL.DeleteKontakte(AnsprechpartnerId) Then Return False
            If Not m_oAdrSrv.SQL.DeleteAnsprechpartner(AnsprechpartnerId) Then Return False

            For i = 0 To m_nCount - 1
                If m_Ansprechpartner(i).AnsprechpartnerID = AnsprechpartnerId Then Exit For
            Next
            ' A person who is not in the list leaves the list as it is.
            If i = m_nCount Then Return True

            ' Shifts the later entries down by one. With three entries and a match at index 0,
            ' indexes 1 and 2 move to 0 and 1, the count drops to 2 and the array is cut to two
            ' slots.
            For j = i To m_nCount - 2
                m_Ansprechpartner(j) = m_Ansprechpartner(j + 1)
            Next

            m_nCount = m_nCount - 1
            ReDim Preserve m_Ansprechpartner(m_nCount - 1)

            Return True
        Finally
            If Not DbAlreadyOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the changes to the database first. It then replaces the cached entry with the same
    ''' ID, if one is present; if none is, the list stays as it is.
    ''' </summary>
    Public Function Update(ByVal oNewAnsprechpartner As Ansprechpartner) As Boolean
        Dim DbAlreadyOpen As Boolean
        Dim i As Integer

        Try
            If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                If Not m_oAdrSrv.SQL.dbOpenAdress() Then Return False
            Else
                DbAlreadyOpen = True
            End If

            If Not m_oAdrSrv.SQL.QueryAnsprechpartner(oNewAnsprechpartner.AnsprechpartnerID) Then Return False
            If Not (m_oAdrSrv.SQL.UpdateAnsprechpartner(oNewAnsprechpartner)) Then Return False

            For i = 0 To m_nCount - 1
                If m_Ansprechpartner(i).AnsprechpartnerID = oNewAnsprechpartner.AnsprechpartnerID Then
                    m_Ansprechpartner(i) = oNewAnsprechpartner
                    Exit For
                End If
            Next

            Return True
        Finally
            If Not DbAlreadyOpen Then
                m_oAdrSrv.SQL.rsAnsprechpartner = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole list with the persons for one address number. The list is reset before
    ''' the database is touched, so any failure leaves it empty (count 0).
    ''' </summary>
    Public Function Find(ByVal sAdrNrGes As String) As Boolean
        Dim DbAlreadyOpen As Boolean

        Try
            ReDim m_Ansprechpartner(0)
            m_Ansprechpartner(0) = New Ansprechpartner(m_oAdrSrv)
            m_nCount = 0

            If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                If Not m_oAdrSrv.SQL.dbOpenAdress() Then Return False
            Else
                DbAlreadyOpen = True
            End If

            If Not m_oAdrSrv.SQL.QueryAnsprechpartner(sAdrNrGes) Then Return False
            ' An empty result returns True but leaves the count at 0.
            If m_oAdrSrv.SQL.rsAnsprechpartner.RecordCount = 0 Then Return True ' Kein Fehler, aber keine Daten vorhanden

            If Not AnsprechpartnerDataFromRecordSet(m_oAdrSrv.SQL.rsAnsprechpartner, -1) Then Return False

            Return True
        Finally
            If Not DbAlreadyOpen Then
                m_oAdrSrv.SQL.rsAnsprechpartner = Nothing
                ' The extra Nothing check covers the case where opening the connection failed.
                If Not (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works like the address-number search but queries by a single person's ID.
    ''' </summary>
    Public Function Find(ByVal nAnsprechpartnerId As Integer) As Boolean
        Dim DbAlreadyOpen As Boolean

        Try
            ReDim m_Ansprechpartner(0)
            m_Ansprechpartner(0) = New Ansprechpartner(m_oAdrSrv)
            m_nCount = 0

            If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                If Not m_oAdrSrv.SQL.dbOpenAdress() Then Return False
            Else
                DbAlreadyOpen = True
            End If

            If Not m_oAdrSrv.SQL.QueryAnsprechpartner(nAnsprechpartnerId) Then Return False
            If m_oAdrSrv.SQL.rsAnsprechpartner.RecordCount = 0 Then Return True ' Kein Fehler, aber keine Daten vorhanden

            If Not AnsprechpartnerDataFromRecordSet(m_oAdrSrv.SQL.rsAnsprechpartner, -1) Then Return False

            Return True
        Finally
            If Not DbAlreadyOpen Then
                m_oAdrSrv.SQL.rsAnsprechpartner = Nothing
                If Not (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' With nIndex = -1 it refills the whole list from every row of the recordset; any other value
    ''' fills only that one slot from the current row. Each filled person also loads its own
    ''' contacts. Any exception is logged and returns False.
    ''' </summary>
    Private Function AnsprechpartnerDataFromRecordSet(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean
        Try
            Dim i, nStart, nEnd As Integer

            If nIndex = -1 Then
                m_nCount = 0
                ' Preserve keeps the placeholder that Find put at index 0, so the first row reuses
                ' that object and later rows get new ones below.
                ReDim Preserve m_Ansprechpartner(RS.RecordCount - 1)
                nStart = 0
                nEnd = RS.RecordCount - 1
            Else
                nStart = nIndex
                nEnd = nIndex
            End If

            For i = nStart To nEnd
                If m_Ansprechpartner(i) Is Nothing Then
                    m_Ansprechpartner(i) = New Ansprechpartner(m_oAdrSrv)
                End If

                With m_Ansprechpartner(i)
                    .AnsprechpartnerID = CInt(RS.Field("AnsprechpartnerID"))
                    .AdrNrGes = CStr(RS.Field("AdrNrGes"))

                    ' An Anrede value of -1 means none is set, so no lookup is done and the
                    ' person's Anrede is left as it was.
                    If CInt(RS.Field("Anrede")) <> -1 Then .Anrede.Find(CInt(RS.Field("Anrede")))

                    .Nachname = CStr(RS.Field("Nachname"))
                    .Vorname = CStr(RS.Field("Vorname"))
                    .Zusatz = CStr(RS.Field("Zusatz"))
                    .Bemerkung = CStr(RS.Field("Bemerkung"))
                    .Geburtstag = CStr(RS.Field("Geburtstag"))

                    .BenutzerFeld1 = CStr(RS.Field("BenutzerFeld1"))
                    .BenutzerFeld2 = CStr(RS.Field("BenutzerFeld2"))
                    .BenutzerFeld3 = CStr(RS.Field("BenutzerFeld3"))
                    .BenutzerFeld4 = CStr(RS.Field("BenutzerFeld4"))
                    .BenutzerFeld5 = CStr(RS.Field("BenutzerFeld5"))

                    .Kontakte.Find(.AnsprechpartnerID)
                End With
                ' The count is raised only after a row is fully copied. If a later row throws,
                ' Count covers just the rows that completed.
                If nIndex = -1 Then m_nCount = i + 1

                ' Advances to the next row so that the next loop pass reads it.
                RS.MoveNext(1)
            Next

            Return True
        Catch Ex As Exception
            ErrorLog(Ex, "Fehler beim Auslesen der Kontakte aus dem Recordset!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            Return False
        End Try
    End Function

End Class

#Region "Adress-Server"

''' <summary>
''' These COM identifiers must stay identical to the constants below.
''' </summary>
<Microsoft.VisualBasic.ComClass("3E207442-E111-4546-8884-2BCF8F9660B4", "1087C7BD-8AEB-4403-B5A4-E024CAD07012", "F4899F3B-7668-470b-BFB3-D12C2C9FF31A")> _
Public Class AddressServer
    Implements System.IDisposable

    Public Const ClassId As String = "3E207442-E111-4546-8884-2BCF8F9660B4"
    Public Const InterfaceId As String = "1087C7BD-8AEB-4403-B5A4-E024CAD07012"
    Public Const EventsId As String = "F4899F3B-7668-470b-BFB3-D12C2C9FF31A"

    ''' <summary>
    ''' Created in Init; its Init result decides whether the server becomes usable.
    ''' </summary>
    Friend oFilePath As ALVEDOR.Basics.bnNETDBConnect.DBConnect
    ''' <summary>
    ''' Holds only the file name, while Init gives modMain.sLogFile the full path under AppPath.
    ''' </summary>
    Friend sLogFile As String
    ''' <summary>
    ''' Set in Init to True when the user ID, compared case-insensitively, starts with "VAI-".
    ''' </summary>
    Friend bSolteriaUser As Boolean = False

    Private m_oSQL As clsSQL

    ''' <summary>
    ''' True only if the address database path starts with "SQL:=" and the ini entry below was
    ''' found. AllgemeineAdressFelder is filled only in that case.
    ''' </summary>
    Friend Property AllgemeineAdressFelderVerwenden As Boolean
    Friend Property AllgemeineAdressFelder As String()

    'Für SilentMode
    Friend m_bSilentMode As Boolean
#If Not KERNEL32_STANDIN Then
    Friend Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End If
    ''' <summary>
    ''' Shared, so a SilentMode change on one server changes error messages for every instance.
    ''' </summary>
    Friend Shared nErrorMessageType As enuMessageType = enuMessageType.MessageOnly

    Public Sub New()
        'Für SilentMode
        m_bSilentMode = False
    End Sub

    ''' <summary>
    ''' Runs Init but discards its result; a failed setup shows only through the error log and a
    ''' missing SQL object.
    ''' </summary>
    Public Sub New(ByVal AppPath As String, ByVal sLoginInfo As String, ByVal bBenutztEigeneGrdDaten As Boolean, ByVal bDemoVersion As Boolean)
        'Für SilentMode
        m_bSilentMode = False
        Init(AppPath, sLoginInfo, bBenutztEigeneGrdDaten, bDemoVersion)
    End Sub


    ''' <summary>
    ''' Stores the application path, login and flags in shared settings, then builds the connection
    ''' helper and the SQL object. If the helper's Init fails, it returns False before the SQL
    ''' object exists, and dbOpenDatabase will then return False.
    ''' </summary>
    Public Function Init(ByVal AppPath As String, ByVal sLoginInfo As String, ByVal bBenutztEigeneGrdDaten As Boolean, ByVal bDemoVersion As Boolean) As Boolean
        Try
            ALVEDOR.Common.bnNETBasis.clsBnNETInit.AppPath = AppPath
            sLogFile = "bnAdrSrv.log"
            ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo = sLoginInfo
            ALVEDOR.Common.bnNETBasis.clsBnNETInit.EigeneGrundDaten = bBenutztEigeneGrdDaten
            DemoVersion = bDemoVersion
            APP_NAME = ALVEDOR.Basics.bnNETBasis.clsBnNETRessources.GetAppName("Adress-Server")
            modMain.sLogFile = AppPath + "bnAdrSrv.log"
            bSolteriaUser = ALVEDOR.Common.bnNETBasis.clsBnNETInit.BenutzerID.ToUpper().StartsWith("VAI-")

            oFilePath = New ALVEDOR.Basics.bnNETDBConnect.DBConnect
            If Not (oFilePath.Init(AppPath, sLoginInfo, bBenutztEigeneGrdDaten)) Then Return False

            m_oSQL = New clsSQL
            m_oSQL.AddressService = Me

            AllgemeineAdressFelderVerwenden = AllgemeineAdressFelderPrüfen()

            Init = True
        Catch Ex As Exception
            ErrorLog(Ex, "Fehler beim Initialisieren des Adress-Servers!", enuLogType.Full, nErrorMessageType, MessageBoxIcon.Error, LoginInfo, APP_NAME, Me.sLogFile)
            Init = False
        End Try
    End Function

    ''' <summary>
    ''' Reads the key AllgemeineAdressfelder from the Adressverwaltung section of bnContrl.ini.
    ''' AppPath is joined to the file name directly, so it must end with a path separator.
    ''' </summary>
    Private Function AllgemeineAdressFelderPrüfen() As Boolean
        If Not oFilePath.GetDBPfad(ALVEDOR.Basics.bnNETDBConnect.DBArten.Adressen).ToUpper.StartsWith("SQL:=") Then
            Return False
        End If
        Dim nRet As Integer
        Dim sSezcion As String = "Adressverwaltung"
        Dim sKey As String = "AllgemeineAdressfelder"
        Dim sDefault As String = ""
        Dim sbBuffer As New System.Text.StringBuilder(256)

        ' The return value is the number of characters copied into the buffer, and at most 255 of
        ' them fit.
        nRet = GetPrivateProfileString(sSezcion, sKey, sDefault, sbBuffer, sbBuffer.Capacity, ALVEDOR.Common.bnNETBasis.clsBnNETInit.AppPath & "bnContrl.ini")
        If nRet > 0 Then
            ' Cuts the buffer to the copied length and splits on semicolons: a value of "A;B"
            ' gives nRet 3 and the array {"A", "B"}.
            AllgemeineAdressFelder = sbBuffer.ToString.Substring(0, nRet).Split(";"c)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Opens the address database and keeps it open. List operations started after this call then
    ''' leave the connection open until dbCloseDatabase is called.
    ''' </summary>
    Public Function dbOpenDatabase() As Boolean
        If m_oSQL Is Nothing Then
            dbOpenDatabase = False
        Else
            dbOpenDatabase = m_oSQL.dbOpenAdress
        End If

    End Function

    ''' <summary>
    ''' Closes, disposes and clears the connection so that later calls open a fresh one; it does
    ''' nothing before Init has succeeded.
    ''' </summary>
    Public Sub dbCloseDatabase()
        If m_oSQL Is Nothing Then Exit Sub

        If Not m_oSQL.dbAdressen Is Nothing Then
            m_oSQL.dbAdressen.CloseDatabase()
            m_oSQL.dbAdressen.Dispose()
            m_oSQL.dbAdressen = Nothing
        End If
    End Sub

    Friend ReadOnly Property SQL() As clsSQL
        Get
            SQL = m_oSQL
        End Get
    End Property

    ''' <summary>
    ''' Disposes the connection and the two address recordsets but does not call CloseDatabase on
    ''' the connection.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        oFilePath = Nothing
        If Not (m_oSQL Is Nothing) Then
            If Not m_oSQL.dbAdressen Is Nothing Then m_oSQL.dbAdressen.Dispose()
            If Not m_oSQL.rsAdressen Is Nothing Then m_oSQL.rsAdressen.Dispose()
            If Not m_oSQL.rsAdresse Is Nothing Then m_oSQL.rsAdresse.Dispose()
        End If
        m_oSQL = Nothing
    End Sub

    Public Property SilentMode() As Boolean
        Get
            SilentMode = m_bSilentMode
        End Get
        Set(ByVal Value As Boolean)
            'Nach aktuellen Richtlinie Komponenten, die ein SilentMode bereitstellen sind NICHT im SilentMode
            m_bSilentMode = False
            ' Only the shared message type changes: True suppresses error messages and False shows
            ' them. m_bSilentMode stays False in every case.
            If Value Then
                nErrorMessageType = enuMessageType.None
            Else
                nErrorMessageType = enuMessageType.MessageOnly
            End If
        End Set
    End Property

End Class

#End Region
