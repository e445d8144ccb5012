' Defines the option enums of the Adressen class and three COM-visible classes. AdressVerteiler
' links one address number to a distribution list held in its own Verteilern. AdressVerteilern
' keeps an array of these links and mirrors inserts, deletes and lookups against the address
' database through the SQL object of its AddressServer. Each database method opens the address
' database only when none is open, and in that case it closes it again on every path before
' returning, so a connection the caller already holds stays open. The Find methods fill the array
' through AdressVerteilerDataFromRecordset. Salutation is a plain data holder.
Option Strict Off
Option Explicit On

Imports ALVEDOR.Basics
Imports ALVEDOR.Common

Partial Public Class Adressen

    Public Enum enuAddressRange
        AdrNrGesOnly = -1
        AddressOnly = 0
        AddressContacts = 1
        AddressInfo = 2
        AddressInfoContacts = 3
        AddressFull = 4
        AddressInsertUpdate = 5
    End Enum

    Public Enum enuAddressSave
        AddressOnly = 0
        AddressFull = 1
    End Enum


#Region "Interface"

    ''' <summary>
    ''' SortNone is fixed at -1 and the following members count on from 0, so SortAdresse is 0 and
    ''' SortDebitKreditNr is 5.
    ''' </summary>
    Public Enum enuSortBy
        SortNone = -1
        SortAdresse
        SortSelekt1
        SortSelekt2
        SortPLZ
        SortOrt
        SortDebitKreditNr
    End Enum

    ''' <summary>
    ''' Members take the implicit values 0 and 1.
    ''' </summary>
    Public Enum enuSortOrder
        SortAsc
        SortDesc
    End Enum

#End Region

End Class

''' <summary>
''' The three GUID constants give the class its COM identity for class, interface and events, so
''' changing them breaks clients registered against the old ones.
''' </summary>
<ComClass(AdressVerteiler.ClassId, AdressVerteiler.InterfaceId, AdressVerteiler.EventsId)>
Public Class AdressVerteiler

    Public Const ClassId As String = "A19D95DB-72F6-4408-91BA-E74F98B89CF3"
    Public Const InterfaceId As String = "52B7B764-F1B3-49bf-A7F1-C6A4D7FD28D1"
    Public Const EventsId As String = "169B2C0D-71DE-435a-B186-6F1A91B2A560"

#Region "Membervariablen"

    Private m_oAdrSrv As AddressServer
    Private m_sAdressVerteilerKey As String = ""
    Private m_sAdrNrGes As String = ""
    Private m_oVerteiler As Verteilern

#End Region

    ''' <summary>
    ''' m_oAdrSrv is still Nothing here, so the Verteilern starts without a server until the
    ''' AdressServer property is set.
    ''' </summary>
    Public Sub New()

        m_oVerteiler = New Verteilern(m_oAdrSrv)

    End Sub

    Public Sub New(oAdrSrv As AddressServer)

        ' m_oAdrSrv has not been assigned yet, so the Verteilern is built with Nothing and
        ' receives the server only through the property assignment two lines below.
        m_oVerteiler = New Verteilern(m_oAdrSrv)

        m_oAdrSrv = oAdrSrv
        m_oVerteiler.AdressServer = m_oAdrSrv

    End Sub

    Public Property AdressServer As AddressServer
        Get
            AdressServer = m_oAdrSrv
        End Get
        Set(value As AddressServer)
            m_oAdrSrv = value
            ' Passes the server on so that the contained Verteilern always works against the same
            ' AddressServer as this link.
            m_oVerteiler.AdressServer = m_oAdrSrv
        End Set
    End Property

    Public Property AdressVerteilerKey As String
        Get
            AdressVerteilerKey = m_sAdressVerteilerKey
        End Get

        Set(value As String)
            m_sAdressVerteilerKey = value
        End Set
    End Property

    Public Property AdrNrGes As String
        Get
            AdrNrGes = m_sAdrNrGes
        End Get
        Set(value As String)
            m_sAdrNrGes = value
        End Set
    End Property

    Public Property Verteiler As Verteilern
        Get
            Verteiler = m_oVerteiler
        End Get
        Set(value As Verteilern)
            ' Stores the given object as it is and does not assign this link's AdressServer to it.
            m_oVerteiler = value
        End Set
    End Property

End Class

<ComClass(AdressVerteilern.ClassId, AdressVerteilern.InterfaceId, AdressVerteilern.EventsId)>
Public Class AdressVerteilern

    Public Const ClassId As String = "3F2FD252-0913-41e6-A909-AB2BC022B20B"
    Public Const InterfaceId As String = "285C3E89-E891-4cf7-9C71-5B3D81E7FE83"
    Public Const EventsId As String = "C04A28F5-28C0-45f4-BFDC-44A1C0A24182"

#Region "Membervariablen"

    ''' <summary>
    ''' Only slots 0 to m_nCount - 1 hold valid links. The array can be longer than that after a
    ''' Find, and it is Nothing after the single-argument Delete.
    ''' </summary>
    Private m_AdressVerteiler() As AdressVerteiler
    Private m_oAdrSrv As AddressServer
    Private m_nCount As Integer = 0

#End Region

    Public Sub New()
    End Sub

    Public Sub New(oAdrSrv As AddressServer)
        m_oAdrSrv = oAdrSrv
    End Sub

    Public Property AdressServer As AddressServer
        Get
            AdressServer = m_oAdrSrv
        End Get
        Set(value As AddressServer)
            m_oAdrSrv = value
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Count = m_nCount
        End Get
    End Property

    ''' <summary>
    ''' The index goes straight to the array, so callers should stay within 0 to Count - 1.
    ''' </summary>
    Public Property Item(nIndex As Integer) As AdressVerteiler
        Get
            Item = m_AdressVerteiler(nIndex)
        End Get
        Set(value As AdressVerteiler)
            m_AdressVerteiler(nIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Resets the list to one blank link and sets Count to 1. An object already in slot 0 is reused
    ''' rather than replaced, with its key and address number cleared and its distribution list
    ''' reset.
    ''' </summary>
    Public Sub NewAdressVerteiler()

        ReDim Preserve m_AdressVerteiler(0)

        If m_AdressVerteiler(0) Is Nothing Then m_AdressVerteiler(0) = New AdressVerteiler(m_oAdrSrv)

        With m_AdressVerteiler(0)
            .AdressVerteilerKey = ""
            .AdrNrGes = ""
            .Verteiler.NewVerteiler()
        End With

        m_nCount = 1

    End Sub

    ''' <summary>
    ''' Stores a link in the database and then appends it to the list. The key is the SQL-escaped
    ''' address number followed by the first distribution list id padded to six digits. For example,
    ''' "K100" with id 42 gives "K100" &amp; Right("00000042", 6) = "K100000042". The list is only
    ''' extended after the insert succeeds.
    ''' </summary>
    Public Function Add(oNewAdressVerteiler As AdressVerteiler) As Boolean

        ' True means the caller already had the database open, so it must be left open on return.
        Dim bDbOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        With oNewAdressVerteiler
            .AdressVerteilerKey = m_oAdrSrv.SQL.SQLReplace(.AdrNrGes) & Right("000000" & .Verteiler.Item(0).VerteilerID.ToString, 6)
        End With

        If Not m_oAdrSrv.SQL.InsertAdressVerteiler(oNewAdressVerteiler) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        ' Grows the array by one slot. With two links the upper bound becomes 2, and the new link
        ' lands at index 2.
        ReDim Preserve m_AdressVerteiler(m_nCount)

        m_AdressVerteiler(m_nCount) = oNewAdressVerteiler
        m_nCount += 1

        If Not bDbOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Removes every distribution link of the address from the database, then empties the whole
    ''' in-memory list. This includes links of other addresses, and the array becomes Nothing.
    ''' </summary>
    Public Function Delete(ByVal sAdrNrGes As String) As Boolean

        Dim bDbOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        If Not m_oAdrSrv.SQL.DeleteAdressVerteiler(sAdrNrGes) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        m_AdressVerteiler = Nothing
        m_nCount = 0

        If Not bDbOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Removes one link from the database, then from the list if it is there. The list entry is
    ''' matched by address number and the id of the entry's first distribution list.
    ''' </summary>
    Public Function Delete(ByVal sAdrNrGes As String, nVerteilerId As Integer) As Boolean

        Dim bDbOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        Dim nIndex As Integer = -1

        If Not m_oAdrSrv.SQL.DeleteAdressVerteiler(sAdrNrGes, nVerteilerId) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        For nCount = 0 To m_nCount - 1
            ' Unlike the array search in Exists, no ToUpper is applied to the address numbers
            ' here. Because And does not short-circuit, both sides are always evaluated.
            If m_AdressVerteiler(nCount).AdrNrGes = sAdrNrGes And _
               m_AdressVerteiler(nCount).Verteiler.Item(0).VerteilerID = nVerteilerId Then
                nIndex = nCount
                Exit For
            End If
        Next nCount

        ' Later entries move down one slot to close the gap left by the deleted entry. A link
        ' that is not in the list leaves the list as it is.
        If nIndex > -1 Then
            For nCount = nIndex To m_nCount - 2
                m_AdressVerteiler(nCount) = m_AdressVerteiler(nCount + 1)
            Next

            ' For example, with three links and a match at index 0, slots 0 and 1 take the old
            ' entries 1 and 2, Count becomes 2 and the upper bound 1. When the last link is
            ' removed, ReDim to -1 leaves an empty array.
            m_nCount -= 1
            ReDim Preserve m_AdressVerteiler(m_nCount - 1)
        End If

        If Not bDbOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' SearchArray checks only the loaded list and does not touch the database. SearchDatabase asks
    ''' the database and opens it if needed. Any other search type returns the default False.
    ''' </summary>
    Public Function Exists(ByVal sAdrNrGes As String, _
                           nVerteilerId As Integer, _
                           nSearchType As enuSearchType) As Boolean

        Dim nCount As Integer
        Dim bDbOpen As Boolean

        Select Case nSearchType

            Case enuSearchType.SearchArray

                Exists = False

                'zeitaufwendig!!
                For nCount = 0 To m_nCount - 1
                    If m_AdressVerteiler(nCount).AdrNrGes.ToUpper = sAdrNrGes.ToUpper And _
                       m_AdressVerteiler(nCount).Verteiler.Item(0).VerteilerID = nVerteilerId Then
                        Exists = True
                        Exit For
                    End If
                Next

            Case enuSearchType.SearchDatabase

                If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                    If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                        Exists = False
                        Exit Function
                    End If
                Else
                    bDbOpen = True
                End If

                If Not m_oAdrSrv.SQL.QueryAdressVerteiler(sAdrNrGes, nVerteilerId) Then

                    If Not bDbOpen Then
                        ' The recordset is released before the database it came from is closed.
                        m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If

                    Exists = False

                    Exit Function

                End If

                ' Any record count other than zero counts as found.
                If Not m_oAdrSrv.SQL.rsAdressVerteiler.RecordCount = 0 Then
                    Exists = True
                Else
                    Exists = False
                End If

                If Not bDbOpen Then
                    m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If

        End Select

    End Function

    ''' <summary>
    ''' Replaces the list with all links of one address. NewAdressVerteiler followed by setting the
    ''' count to 0 leaves one blank slot with Count 0, so an empty result yields an empty list.
    ''' False is returned only when opening the database or running the query fails. An empty result
    ''' and a failure while reading rows both return True.
    ''' </summary>
    Public Function Find(sAdrNrGes As String) As Boolean

        NewAdressVerteiler()

        m_nCount = 0

        Dim bDbOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryAdressVerteiler(sAdrNrGes) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        If m_oAdrSrv.SQL.rsAdressVerteiler.RecordCount = 0 Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

        ' -1 loads every row of the result, not just one slot.
        If Not AdressVerteilerDataFromRecordset(m_oAdrSrv.SQL.rsAdressVerteiler, -1) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

        If Not bDbOpen Then
            m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same flow as the address lookup, but collects the links that point to the given distribution
    ''' list id.
    ''' </summary>
    Public Function Find(nVerteilerId As Integer) As Boolean

        NewAdressVerteiler()

        m_nCount = 0

        Dim bDbOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Return False
            End If
        Else
            bDbOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryAdressVerteiler(nVerteilerId) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return False

        End If

        If m_oAdrSrv.SQL.rsAdressVerteiler.RecordCount = 0 Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

        If Not AdressVerteilerDataFromRecordset(m_oAdrSrv.SQL.rsAdressVerteiler, -1) Then

            If Not bDbOpen Then
                m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Return True

        End If

        If Not bDbOpen Then
            m_oAdrSrv.SQL.rsAdressVerteiler = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function


    ''' <summary>
    ''' With nIndex -1, every row of RS is copied into slots 0 to RecordCount - 1 and the array is
    ''' resized to fit. For example, three records set Count to 3 and the upper bound to 2. Any
    ''' other index fills only that slot from the current row. The caller must have the cursor on
    ''' the first row to be read.
    ''' </summary>
    Private Function AdressVerteilerDataFromRecordset(ByVal RS As bnNETDbConn.clsConnRS, _
                                                     ByVal nIndex As Integer) As Boolean

        Try

            Dim nCount As Integer
            Dim nCountStart As Integer
            Dim nCountEnd As Integer

            If nIndex = -1 Then
                m_nCount = RS.RecordCount
                ReDim Preserve m_AdressVerteiler(m_nCount - 1)
                nCountStart = 0
                nCountEnd = m_nCount - 1
            Else
                nCountStart = nIndex
                nCountEnd = nIndex
            End If

            For nCount = nCountStart To nCountEnd

                ' Each slot gets a fresh object built with this list's server, so an object
                ' previously in that slot is replaced and not reused.
                m_AdressVerteiler(nCount) = New AdressVerteiler(m_oAdrSrv)

                With m_AdressVerteiler(nCount)
                    .AdressVerteilerKey = RS("AdressVerteilerKey")
                    .AdrNrGes = RS("AdrNrGes")
                    Dim nVerteilerID As Integer = RS("VerteilerId")
                    ' Loads the full distribution list for the id into the link's own Verteilern,
                    ' which already has the server from the constructor.
                    .Verteiler.Find(nVerteilerID)
                End With

                ' Advances one row per slot so that slot n receives row n of the result.
                RS.MoveNext(1)

            Next nCount

            AdressVerteilerDataFromRecordset = True

        Catch ex As System.Exception

            ' Any exception during reading is logged with the server's message type and log file,
            ' and the method returns False. Slots filled before the error stay in the list.
            ErrorLog(ex, "Fehler beim Auslesen der AdressVerteilerdaten!", enuLogType.Full, AddressServer.nErrorMessageType, System.Windows.Forms.MessageBoxIcon.Hand, bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            AdressVerteilerDataFromRecordset = False

        End Try

    End Function

End Class

#Region "Klasse Anrede"
''' <summary>
''' A new instance starts with both ids at -1, an empty text, status statHide and Changed False.
''' </summary>
<Serializable(), _
ComClass(Salutation.ClassId, Salutation.InterfaceId, Salutation.EventsId)>
Public Class Salutation

    Public Const ClassId As String = "DD40C9FF-7B4A-4a54-AA9B-1F98F24BAB4E"
    Public Const InterfaceId As String = "90B07A0A-5698-4c56-B067-AAD2CB65755C"
    Public Const EventsId As String = "09F45CF0-F175-499d-9D75-57DDDC663D75"

#Region "Membervariablen"

    Private m_nAnredeID As Integer = -1
    Private m_sAnrede As String = ""
    Private m_nStatus As enuStatus = enuStatus.statHide
    Private m_nBriefAnredeID As Integer = -1
    ''' <summary>
    ''' No setter in this class changes this flag; it only changes when Changed is assigned
    ''' directly.
    ''' </summary>
    Private m_bChanged As Boolean = False

#End Region


    Public Property AnredeID() As Integer
        Get
            AnredeID = m_nAnredeID
        End Get
        Set(value As Integer)
            m_nAnredeID = value
        End Set
    End Property

    Public Property Anrede() As String
        Get
            Anrede = m_sAnrede
        End Get
        Set(value As String)
            m_sAnrede = value
        End Set
    End Property

    Public Property Status() As enuStatus
        Get
            Status = m_nStatus
        End Get
        Set(value As enuStatus)
            m_nStatus = value
        End Set
    End Property

    Public Property BriefAnredeID() As Integer
        Get
            BriefAnredeID = m_nBriefAnredeID
        End Get
        Set(value As Integer)
            m_nBriefAnredeID = value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Changed = m_bChanged
        End Get
        Set(value As Boolean)
            m_bChanged = value
        End Set
    End Property

    ''' <summary>
    ''' statHide is stored as 0 and statShow as 1, matching the default of a new instance.
    ''' </summary>
    Public Enum enuStatus
        statHide = 0
        statShow = 1
    End Enum

End Class
#End Region
