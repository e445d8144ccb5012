' Keeps an in-memory list of salutation records and mirrors each add, update, delete and reload
' against the address database reached through the AddressServer's SQL object. Every database
' method follows one pattern: open the connection only if none is open, run a query or command
' whose result lands in a shared recordset on that SQL object, copy data into or out of the array,
' then clear the recordset and close the connection only if this method opened it. The array
' m_Anreden and the counter m_nCount are shared by all methods. The array can be longer than
' Count, for instance after a search with no hits, so Count, not the array length, marks the valid
' entries. The server must be set, through the constructor or AdressServer, before any database
' method is called.
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

<Serializable(), _
    ComClass(Anreden.ClassId, Anreden.InterfaceId, Anreden.EventsId)> _
Public Class Anreden
    ''' <summary>
    ''' The three GUIDs are the identifiers the ComClass attribute uses to register the class, its
    ''' interface and its event interface for COM.
    ''' </summary>
    Public Const ClassId As String = "DC00E14F-FD69-46b8-A68D-E638C669D33F"
    Public Const InterfaceId As String = "F45020A5-9E67-490a-95EB-D2FAF56CA934"
    Public Const EventsId As String = "5885CFEE-25AF-4a37-AA9B-CD32ED9C582C"

    ''' <summary>
    ''' Entries 0 to m_nCount - 1 are valid; NewAnrede, Add, Delete and the loading helper resize
    ''' the array with ReDim Preserve.
    ''' </summary>
    Private m_Anreden() As Salutation
    Private m_oAdrSrv As AddressServer
    Private m_nCount As Integer = 0

#Region "Standardmethoden"

    ''' <summary>
    ''' Leaves the server unset; every method that touches the database dereferences m_oAdrSrv.SQL,
    ''' so AdressServer must be assigned before such a call.
    ''' </summary>
    Public Sub New()
        ' Nix
    End Sub
    Public Sub New(ByVal oAdrSrv As AddressServer)
        m_oAdrSrv = oAdrSrv
    End Sub

#End Region

#Region "Eigenschaften"

    Public Property AdressServer() As AddressServer
        Get
            Return m_oAdrSrv
        End Get
        Set(ByVal Value As AddressServer)
            m_oAdrSrv = Value
        End Set
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return m_nCount
        End Get
    End Property
    ''' <summary>
    ''' Indexes the array directly without checking against Count, so an index at or above Count can
    ''' return a leftover entry, such as the blank placeholder left by a search with no hits, or
    ''' throw IndexOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As Salutation
        Get
            Return m_Anreden(nIndex)
        End Get
        Set(ByVal Value As Salutation)
            m_Anreden(nIndex) = Value
        End Set
    End Property

#End Region

#Region "Methoden"

    ''' <summary>
    ''' Truncates the list to one blank entry (ID -1, letter salutation -1, hidden) and sets Count
    ''' to 1. An existing object at index 0 is overwritten rather than replaced, so anyone holding
    ''' that object sees the reset.
    ''' </summary>
    Public Sub NewAnrede()
        ReDim Preserve m_Anreden(0)
        If m_Anreden(0) Is Nothing Then
            m_Anreden(0) = New Salutation
        End If
        With m_Anreden(0)
            .Changed = False
            .Anrede = ""
            .AnredeID = -1
            .BriefAnredeID = -1
            .Status = Salutation.enuStatus.statHide
        End With
        m_nCount = 1
    End Sub
    Public Function Add(ByVal oNewAnrede As Salutation) As Integer
        ' True when a connection was already open on entry. The close steps below run only when it
        ' is False, that is when this method opened the connection itself and must close it again.
        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return -1
        Else
            blnOpenHere = True
        End If
        ' Counts passes from 1. The ninth pass raises it to 10 and returns -1 before the loop
        ' condition is tested, so only the first eight passes can end with a free ID.
        Dim i As Integer = 1

        ' An ID of -1 asks for a new number. The loop repeats while QueryAnrede still finds a
        ' record with that ID, which is then reset to -1 so the next pass asks for a new one.
        Do
            If oNewAnrede.AnredeID = -1 Then
                If Not m_oAdrSrv.SQL.QueryAnredeIdNext Then
                    If Not blnOpenHere Then
                        m_oAdrSrv.SQL.rsNewAnredeID = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                Else
                    ' A result of 0 from the next-ID query is turned into ID 1, so numbering
                    ' starts at 1.
                    If CInt(m_oAdrSrv.SQL.rsNewAnredeID.Field("NewAnredeId")) = 0 Then
                        oNewAnrede.AnredeID = 1
                    Else
                        oNewAnrede.AnredeID = CInt(m_oAdrSrv.SQL.rsNewAnredeID.Field("NewAnredeId"))
                    End If
                End If
            End If
            If Not m_oAdrSrv.SQL.QueryAnrede(oNewAnrede.AnredeID) Then
                If Not blnOpenHere Then
                    m_oAdrSrv.SQL.rsAnrede = Nothing
                    m_oAdrSrv.SQL.rsNewAnredeID = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return -1
            End If
            If m_oAdrSrv.SQL.rsAnrede.RecordCount > 0 Then oNewAnrede.AnredeID = -1
            i += 1
            If i = 10 Then
                If Not blnOpenHere Then
                    m_oAdrSrv.SQL.rsAnrede = Nothing
                    m_oAdrSrv.SQL.rsNewAnredeID = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return -1
            End If
        Loop Until m_oAdrSrv.SQL.rsAnrede.RecordCount = 0

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsNewAnredeID = Nothing
        End If

        ' The insert runs only after the loop has shown the ID is unused; if it fails, nothing is
        ' added to the list.
        If Not m_oAdrSrv.SQL.InsertAnrede(oNewAnrede) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return -1
        End If
        ' The passed object itself is stored, with the assigned AnredeID written into it, and
        ' appended at index Count. For example, with Count 3 the array grows to four slots and the
        ' new entry lands at index 3.
        ReDim Preserve m_Anreden(m_nCount)
        m_Anreden(m_nCount) = oNewAnrede
        m_nCount += 1

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnrede = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        ' Returns the assigned ID, or -1 on any failure, so callers must test for -1 before using
        ' the result.
        Return oNewAnrede.AnredeID
    End Function
    ''' <summary>
    ''' Removes the database row first and changes the list only if that succeeds; nIndex must be
    ''' below Count.
    ''' </summary>
    Public Function Delete(ByVal nIndex As Integer) As Boolean
        Dim i As Integer
        Dim blnOpenHere As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If

        If Not m_oAdrSrv.SQL.DeleteAnrede(m_Anreden(nIndex).AnredeID) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        ' Shifts later entries down by one. For example, with Count 3 and nIndex 0, slot 0 takes
        ' slot 1 and slot 1 takes slot 2; Count then becomes 2 and the array is cut to two slots.
        ' Deleting the only entry leaves a zero-length array.
        For i = nIndex To (m_nCount - 2)
            m_Anreden(i) = m_Anreden(i + 1)
        Next
        m_nCount -= 1
        ReDim Preserve m_Anreden(m_nCount - 1)

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    Public Function Update(ByVal nIndex As Integer, ByVal oNewAnrede As Salutation) As Boolean
        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If
        ' The lookup only has to succeed. Its record count is not checked, so an ID that matches
        ' no row still goes on to UpdateAnrede.
        If Not m_oAdrSrv.SQL.QueryAnrede(oNewAnrede.AnredeID) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        If Not m_oAdrSrv.SQL.UpdateAnrede(oNewAnrede) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        ' The passed object replaces the slot, so the caller and the list share that object
        ' afterwards.
        m_Anreden(nIndex) = oNewAnrede
        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnrede = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function
    ''' <summary>
    ''' Clears the given letter-salutation reference in the database first, then in every loaded
    ''' entry. Matching entries get -1, the same value NewAnrede gives a blank entry.
    ''' </summary>
    Public Function ResetBriefAnredeId(ByVal nBriefAnredeId As Integer) As Boolean
        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If
        If Not m_oAdrSrv.SQL.ResetBriefAnredeId(nBriefAnredeId) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        Dim i As Integer
        For i = 0 To (m_nCount - 1)
            If m_Anreden(i).BriefAnredeID = nBriefAnredeId Then
                m_Anreden(i).BriefAnredeID = -1
            End If
        Next
        If Not blnOpenHere Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reloads one entry from the database by its own ID. A missing row counts as success and
    ''' leaves the entry unchanged.
    ''' </summary>
    Public Function Refresh(ByVal nIndex As Integer) As Boolean
        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If
        If Not m_oAdrSrv.SQL.QueryAnrede(m_Anreden(nIndex).AnredeID) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        If m_oAdrSrv.SQL.rsAnrede.RecordCount = 0 Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If
        ' With a real index, the helper overwrites only that slot, using the first record.
        If Not AnredeDataFromRecordset(m_oAdrSrv.SQL.rsAnrede, nIndex) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnrede = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True
    End Function
    ''' <summary>
    ''' Replaces the whole list with the row matching nAnredeId. NewAnrede and the zero Count run
    ''' before the connection is opened, so even a failed open leaves Count 0 with one blank
    ''' placeholder slot.
    ''' </summary>
    Public Function Find(ByVal nAnredeId As Integer) As Boolean

        NewAnrede()
        m_nCount = 0

        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If
        If Not m_oAdrSrv.SQL.QueryAnrede(nAnredeId) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        If m_oAdrSrv.SQL.rsAnrede.RecordCount = 0 Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If
        ' Index -1 makes the helper size the list to the record count. If reading fails partway,
        ' Count is forced back to 0 so that no half-read entries count as valid.
        If Not AnredeDataFromRecordset(m_oAdrSrv.SQL.rsAnrede, -1) Then
            m_nCount = 0
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnrede = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnrede = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' Same flow as Find(nAnredeId), but loads every row that QueryAnreden places in the shared
    ''' rsAnreden recordset.
    ''' </summary>
    Public Function Find() As Boolean

        NewAnrede()
        m_nCount = 0

        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If
        If Not m_oAdrSrv.SQL.QueryAnreden() Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnreden = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If
        If m_oAdrSrv.SQL.rsAnreden.RecordCount = 0 Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnreden = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return True
        End If
        If Not AnredeDataFromRecordset(m_oAdrSrv.SQL.rsAnreden, -1) Then
            m_nCount = 0
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnreden = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnreden = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return True

    End Function
    ''' <summary>
    ''' Like Find(), but goes through QueryAnredenAll; which rows each query selects is decided by
    ''' the SQL object.
    ''' </summary>
    Public Function FindAll() As Boolean

        NewAnrede()
        m_nCount = 0

        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return False
        Else
            blnOpenHere = True
        End If

        If Not m_oAdrSrv.SQL.QueryAnredenAll() Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAnreden = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return False
        Else
            If m_oAdrSrv.SQL.rsAnreden.RecordCount = 0 Then
                If Not blnOpenHere Then
                    m_oAdrSrv.SQL.rsAnreden = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return True
            Else
                If Not AnredeDataFromRecordset(m_oAdrSrv.SQL.rsAnreden, -1) Then
                    m_nCount = 0
                    If Not blnOpenHere Then
                        m_oAdrSrv.SQL.rsAnreden = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return False
                End If
            End If
        End If

        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAnreden = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' Returns the AnredeID for a salutation text, or -1 when none is found or a database step
    ''' fails, so those two cases cannot be told apart. It returns 0 only for a search type that
    ''' neither case handles.
    ''' </summary>
    Public Function Exists(ByVal sAnrede As String, ByVal nSearchType As enuSearchType) As Integer
        Select Case nSearchType
            Case enuSearchType.SearchArray
                Dim i As Integer
                Dim nReturn As Integer = -1
                For i = 0 To m_nCount - 1
                    ' Comparison ignores case by upper-casing both sides, and the first match in
                    ' list order wins.
                    If m_Anreden(i).Anrede.ToUpper = sAnrede.ToUpper Then
                        nReturn = m_Anreden(i).AnredeID
                        Exit For
                    End If
                Next
                Return nReturn

            Case enuSearchType.SearchDatabase
                Dim blnOpenHere As Boolean
                If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                    If Not m_oAdrSrv.SQL.dbOpenAdress Then Return -1
                Else
                    blnOpenHere = True
                End If
                ' If several rows match, only the AnredeId of the first returned record is used.
                If Not m_oAdrSrv.SQL.QueryAnredeID(sAnrede, clsSQL.enuOperator.opEquals) Then
                    If Not blnOpenHere Then
                        m_oAdrSrv.SQL.rsAnredeID = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Return -1
                End If
                Dim nReturn As Integer
                If m_oAdrSrv.SQL.rsAnredeID.RecordCount = 0 Then
                    nReturn = -1
                Else
                    nReturn = CInt(m_oAdrSrv.SQL.rsAnredeID.Field("AnredeId"))
                End If
                If Not blnOpenHere Then
                    m_oAdrSrv.SQL.rsAnredeID = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Return nReturn
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' Counts the addresses that use the given salutation, read from the Anz field. An empty result
    ''' gives 0 and any failure gives -1.
    ''' </summary>
    Public Function AddressCount(ByVal nAnredeId As Integer) As Integer
        Dim blnOpenHere As Boolean
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then Return -1
        Else
            blnOpenHere = True
        End If
        If Not m_oAdrSrv.SQL.QueryAdressenCountAnrede(nAnredeId) Then
            If Not blnOpenHere Then
                m_oAdrSrv.SQL.rsAdressenCount = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return -1
        End If
        Dim nReturn As Integer
        If m_oAdrSrv.SQL.rsAdressenCount.RecordCount = 0 Then
            nReturn = 0
        Else
            nReturn = CInt(m_oAdrSrv.SQL.rsAdressenCount.Field("Anz"))
        End If
        If Not blnOpenHere Then
            m_oAdrSrv.SQL.rsAdressenCount = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Return nReturn
    End Function
    ''' <summary>
    ''' Linear search over the valid entries only. It returns -1 at once for ID -1, the ID NewAnrede
    ''' gives its blank entry, and also when no entry matches.
    ''' </summary>
    Public Function IndexFromId(ByVal nId As Integer) As Integer
        If nId = -1 Then Return -1
        Dim i As Integer
        For i = 0 To m_nCount - 1
            If m_Anreden(i).AnredeID = nId Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

    ''' <summary>
    ''' Copies records into the list, moving forward one record per slot. With nIndex -1 it sets
    ''' Count to the record count and resizes the array to match, reusing existing Salutation
    ''' objects in place, so references handed out earlier take the new values. Callers reach this
    ''' only after checking that the count is above zero, so the resize never shrinks the array
    ''' below one slot. Any other nIndex fills just that slot from the current record.
    ''' </summary>
    Private Function AnredeDataFromRecordset(ByVal rs As clsConnRS, ByVal nIndex As Integer) As Boolean
        Try

            Dim nStart As Integer
            Dim nEnd As Integer
            If nIndex = -1 Then
                m_nCount = rs.RecordCount
                ReDim Preserve m_Anreden(m_nCount - 1)
                nStart = 0
                nEnd = m_nCount - 1
            Else
                nStart = nIndex
                nEnd = nIndex
            End If

            Dim i As Integer
            For i = nStart To nEnd
                If m_Anreden(i) Is Nothing Then
                    m_Anreden(i) = New Salutation
                End If
                With m_Anreden(i)
                    .AnredeID = CInt(rs.Field("AnredeID"))
                    .Anrede = CStr(rs.Field("Anrede"))
                    ' The stored integer status is cast to Salutation.enuStatus without a range
                    ' check.
                    .Status = CType(CInt(rs.Field("AnredeStatus")), Salutation.enuStatus)
                    .BriefAnredeID = CInt(rs.Field("BriefAnredeID"))
                End With
                rs.MoveNext(1)
            Next
            Return True

        Catch exError As Exception
            ' Errors are logged rather than thrown. The caller sees only False and decides whether
            ' to reset Count.
            ErrorLog(exError, "Fehler beim Auslesen der Anrededaten!", enuLogType.Full, AddressServer.nErrorMessageType, System.Windows.Forms.MessageBoxIcon.Hand, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            Return False
        End Try

    End Function
End Class
