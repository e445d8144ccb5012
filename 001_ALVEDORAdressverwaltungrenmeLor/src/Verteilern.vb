' Keeps an in-memory list of AddressDistributor entries in step with the address database, which
' it reaches through the AddressServer's SQL object. Add, Delete, Update and Refresh first write
' to or read from the database, and change the array only after that call succeeds. The two Find
' overloads rebuild the whole list from a query, and Exists looks a name up either in the list or
' in the database. Each database method opens dbAdressen itself when it is Nothing, then closes
' and clears it again on every exit path, but leaves an already open connection untouched. An
' AddressServer must be set, by the constructor or the AdressServer property, before any database
' method is called.
Imports System.Windows.Forms
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

''' <summary>
''' The three GUIDs passed to ComClass fix the COM identity of the class, its interface and its
''' events; changing them breaks COM clients registered against the old values.
''' </summary>
<ComClass(Verteilern.ClassId, Verteilern.InterfaceId, Verteilern.EventsId)>
Public Class Verteilern

    Public Const ClassId As String = "48971DBA-C479-4964-BD8D-0626F4B24406"
    Public Const InterfaceId As String = "6587F68D-D017-46ad-BF0C-9FBE0AF0A5AD"
    Public Const EventsId As String = "9D70E358-CE6A-4c97-95AE-77026B39E6CF"

    ''' <summary>
    ''' Only indexes 0 to m_nCount - 1 hold valid entries; after NewVerteiler followed by a Find
    ''' that finds nothing, the array still has one element while the count is 0.
    ''' </summary>
    Private m_Verteiler() As AddressDistributor
    Private m_oAdrSrv As AddressServer

    ''' <summary>
    ''' Number of valid entries and the only size callers see through Count; it is kept apart from
    ''' the array because the array length can be larger.
    ''' </summary>
    Private m_nCount As Integer

    ''' <summary>
    ''' Leaves the AddressServer unset, so it must be assigned through AdressServer before any call
    ''' that reaches the database.
    ''' </summary>
    Public Sub New()
        m_nCount = 0
    End Sub

    Public Sub New(ByVal oAdrSrv As AddressServer)
        m_nCount = 0
        m_oAdrSrv = oAdrSrv
    End Sub

    Public Property AdressServer() As AddressServer
        Get
            Return m_oAdrSrv
        End Get
        Set(ByVal oAdrSrv As AddressServer)
            m_oAdrSrv = oAdrSrv
        End Set
    End Property

    ''' <summary>
    ''' The index is checked only against the array's length, not against Count, so element 0 can
    ''' still be read while Count is 0.
    ''' </summary>
    Default Public Property Item(ByVal nIndex As Integer) As AddressDistributor
        Get
            Return m_Verteiler(nIndex)
        End Get
        Set(ByVal Value As AddressDistributor)
            m_Verteiler(nIndex) = Value
        End Set
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return m_nCount
        End Get
    End Property

    ''' <summary>
    ''' Resizes the array to one element, keeps any object already at index 0 and resets it to an
    ''' empty name with ID -1, and sets Count to 1; both Find overloads call this and then set Count
    ''' back to 0.
    ''' </summary>
    Public Sub NewVerteiler()

        ReDim Preserve m_Verteiler(0) 'default

        If m_Verteiler(0) Is Nothing Then m_Verteiler(0) = New AddressDistributor

        With m_Verteiler(0)
            .Verteiler = ""
            .VerteilerID = -1
        End With
        m_nCount = 1

    End Sub

    ''' <summary>
    ''' Inserts the distributor into the database and appends it to the array only on success;
    ''' returns -1 if the database cannot be opened or the insert fails, otherwise the object's
    ''' VerteilerID as it stands after InsertVerteiler returned.
    ''' </summary>
    Public Function Add(ByVal oNewVerteiler As AddressDistributor) As Integer

        Dim bOpen As Boolean

        ' bOpen records whether the connection was already open; when it is False this method
        ' opened the connection and must close and clear it before every return.
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Add = -1
                Exit Function
            End If
        Else
            bOpen = True
        End If

        If Not m_oAdrSrv.SQL.InsertVerteiler(oNewVerteiler) Then
            If Not bOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Add = -1
            Exit Function
        End If

        ' Grows the array by one: with Count 2 the upper bound becomes 2, the new entry goes to
        ' index 2 and Count becomes 3.
        ReDim Preserve m_Verteiler(m_nCount)
        m_Verteiler(m_nCount) = oNewVerteiler
        m_nCount = m_nCount + 1

        If Not bOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Add = oNewVerteiler.VerteilerID

    End Function

    ''' <summary>
    ''' Deletes by the stored entry's VerteilerID, so nIndex must lie between 0 and Count - 1; the
    ''' array is compacted only after the database delete succeeds.
    ''' </summary>
    Public Function Delete(ByVal nIndex As Integer) As Boolean

        Dim nPos As Integer
        Dim bOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Delete = False
                Exit Function
            End If
        Else
            bOpen = True
        End If

        If Not m_oAdrSrv.SQL.DeleteVerteiler(m_Verteiler(nIndex).VerteilerID) Then
            If Not bOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Delete = False
            Exit Function
        End If

        ' Shifts later entries down one place: with Count 4 and nIndex 1, positions 1 and 2 take
        ' the entries from 2 and 3, Count drops to 3 and the array is cut to indexes 0 to 2;
        ' removing the only entry leaves a zero-length array.
        For nPos = nIndex To m_nCount - 2
            m_Verteiler(nPos) = m_Verteiler(nPos + 1)
        Next nPos
        m_nCount = m_nCount - 1
        ReDim Preserve m_Verteiler(m_nCount - 1)

        If Not bOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Delete = True

    End Function

    ''' <summary>
    ''' Writes the changes to the database, then replaces the first array entry with the same
    ''' VerteilerID by the passed object; if no entry matches, the array stays as it was and True is
    ''' still returned.
    ''' </summary>
    Public Function Update(ByVal oNewVerteiler As AddressDistributor) As Boolean

        Dim nCount As Integer
        Dim bOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Update = False
                Exit Function
            End If
        Else
            bOpen = True
        End If

        If Not m_oAdrSrv.SQL.UpdateVerteiler(oNewVerteiler) Then
            If Not bOpen Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Update = False
            Exit Function
        End If

        For nCount = 0 To m_nCount - 1
            If m_Verteiler(nCount).VerteilerID = oNewVerteiler.VerteilerID Then
                m_Verteiler(nCount) = oNewVerteiler
                Exit For
            End If
        Next nCount

        If Not bOpen Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Update = True

    End Function

    ''' <summary>
    ''' Re-reads the entry at nIndex from the database by its VerteilerID and overwrites its fields
    ''' in place; when the query returns no record, True is returned and the entry keeps its old
    ''' values.
    ''' </summary>
    Public Function Refresh(ByVal nIndex As Integer) As Boolean

        Dim bOpen As Boolean

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                Refresh = False
                Exit Function
            End If
        Else
            bOpen = True
        End If

        If Not m_oAdrSrv.SQL.QueryVerteiler(m_Verteiler(nIndex).VerteilerID) Then
            If Not bOpen Then
                ' The rsVerteiler recordset is cleared only together with a connection opened
                ' here, so a caller that opened the database keeps access to it.
                m_oAdrSrv.SQL.rsVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Refresh = False
            Exit Function
        End If

        If m_oAdrSrv.SQL.rsVerteiler.RecordCount = 0 Then
            If Not bOpen Then
                m_oAdrSrv.SQL.rsVerteiler = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Refresh = True
            Exit Function
        Else
            ' Passing nIndex copies only the current record into that single element, without
            ' changing Count.
            If Not VerteilerDataFromRecordset(m_oAdrSrv.SQL.rsVerteiler, nIndex) Then
                If Not bOpen Then
                    m_oAdrSrv.SQL.rsVerteiler = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
                Refresh = False
                Exit Function
            End If
        End If

        If Not bOpen Then
            m_oAdrSrv.SQL.rsVerteiler = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Refresh = True

    End Function

    ''' <summary>
    ''' Replaces the whole list with the records QueryVerteiler returns for nVerteilerId; returns
    ''' False if the database cannot be opened, the query fails or loading throws, and True with
    ''' Count 0 when nothing matches.
    ''' </summary>
    Public Function Find(ByVal nVerteilerId As Integer) As Boolean

        Dim bOpen As Boolean                                        '\ True, if Database is already open

        NewVerteiler()                                              '\ reset collection
        ' Count is forced to 0 after the reset so that an early exit leaves the list empty rather
        ' than showing the placeholder entry.
        m_nCount = 0

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then                 '\ is databaseobject 'dbAdressen' opened ?
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then                '\ no, -open it and close it after
                Find = False                                        '\  -executing this function()
                Exit Function
            End If
        Else
            bOpen = True                                            '\ yes, do not close it !
        End If

        If Not m_oAdrSrv.SQL.QueryVerteiler(nVerteilerId) Then      '\ query database for given 'VerteilerId'
            If Not bOpen Then                                       '\ cleanup if databaseobject and recordsets
                m_oAdrSrv.SQL.rsVerteiler = Nothing                 '\ were opened here
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            ' Find has not been assigned on this path, so the function returns the Boolean default
            ' False.
            Exit Function
        End If

        If m_oAdrSrv.SQL.rsVerteiler.RecordCount = 0 Then           '\ No record found
            If Not bOpen Then                                       '\ cleanup if databaseobject and recordsets
                m_oAdrSrv.SQL.rsVerteiler = Nothing                 '\ were opened here
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = True
            Exit Function
        End If

        '\ store recordsetdata to 'Verteiler'-collection
        If Not VerteilerDataFromRecordset(m_oAdrSrv.SQL.rsVerteiler, -1) Then
            m_nCount = 0
            If Not bOpen Then                                       '\ cleanup if databaseobject and recordsets
                m_oAdrSrv.SQL.rsVerteiler = Nothing                 '\ were opened here
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = False
            Exit Function
        End If

        If Not bOpen Then                                           '\ cleanup if databaseobject and recordsets
            m_oAdrSrv.SQL.rsVerteiler = Nothing                     '\ were opened here
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Find = True

    End Function

    ''' <summary>
    ''' Returns the VerteilerID whose name matches sVerteiler, or -1 when none does or a database
    ''' step fails.
    ''' </summary>
    Public Function Exists(ByVal sVerteiler As String, ByVal nSearchType As enuSearchType) As Integer

        Dim nCount As Integer
        Dim bOpen As Boolean

        Select Case nSearchType

            Case enuSearchType.SearchArray

                Exists = -1

                For nCount = 0 To m_nCount - 1

                    ' Case is ignored by upper-casing both sides, and the first match wins: with
                    ' entries 'Presse' ID 4 and 'PRESSE' ID 9, searching 'presse' returns 4.
                    If m_Verteiler(nCount).Verteiler.ToUpper() = sVerteiler.ToUpper() Then
                        Exists = m_Verteiler(nCount).VerteilerID
                        Exit For
                    End If
                Next nCount

            ' Opens and closes the connection by the same rule as the other methods, but uses
            ' rsVerteilerID from QueryVerteilerID and takes the VerteilerId field of its current
            ' record.
            Case enuSearchType.SearchDatabase

                If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
                    If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                        Exists = -1
                        Exit Function
                    End If
                Else
                    bOpen = True
                End If

                If Not m_oAdrSrv.SQL.QueryVerteilerID(sVerteiler) Then
                    If Not bOpen Then
                        m_oAdrSrv.SQL.rsVerteilerID = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Exists = -1
                    Exit Function
                End If

                If m_oAdrSrv.SQL.rsVerteilerID.RecordCount = 0 Then
                    Exists = -1
                Else
                    Exists = CInt(m_oAdrSrv.SQL.rsVerteilerID.Field("VerteilerId"))
                End If

                If Not bOpen Then
                    m_oAdrSrv.SQL.rsVerteilerID = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If

        End Select

    End Function

    ''' <summary>
    ''' Loads every distributor through QueryVerteilern, with the same reset, open and cleanup rules
    ''' as Find(nVerteilerId); the result tells whether loading the records succeeded.
    ''' </summary>
    Public Function Find() As Boolean

        Dim bOpen As Boolean                                        '\ True, if Database is already open

        NewVerteiler()                                              '\ reset collection
        m_nCount = 0

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then                 '\ is databaseobject 'dbAdressen' opened ?
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then                '\ no, -open it and close it after
                Find = False                                        '\  -executing this function()
                Exit Function
            End If
        Else
            bOpen = True                                            '\ yes, do not close it !
        End If

        If Not m_oAdrSrv.SQL.QueryVerteilern() Then                 '\ query database for all records
            If Not bOpen Then                                       '\ cleanup if databaseobject and recordsets
                m_oAdrSrv.SQL.rsVerteilern = Nothing                '\ were opened here
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If m_oAdrSrv.SQL.rsVerteilern.RecordCount = 0 Then          '\ No records found
            If Not bOpen Then                                       '\ cleanup if databaseobject and recordsets
                m_oAdrSrv.SQL.rsVerteilern = Nothing                '\ were opened here
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = True
            Exit Function
        End If

        '\ store recordsetdata to 'Verteiler'-collection
        Dim bLoaded As Boolean = VerteilerDataFromRecordset(m_oAdrSrv.SQL.rsVerteilern, -1)
        ' A failed load can leave the array partly filled, so Count is set to 0 to hide those
        ' entries.
        If Not bLoaded Then m_nCount = 0

        If Not bOpen Then                                           '\ cleanup if databaseobject and recordsets
            m_oAdrSrv.SQL.rsVerteilern = Nothing                    '\ were opened here
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Find = bLoaded

    End Function

    ''' <summary>
    ''' Maps a VerteilerID to its array position by a linear search over the first Count entries;
    ''' returns -1 for ID -1, which is the placeholder ID, and for any ID not in the list.
    ''' </summary>
    Public Function IndexFromId(ByVal nId As Integer) As Integer

        Dim nCount As Integer

        If nId = -1 Then
            IndexFromId = -1
        Else
            IndexFromId = -1
            For nCount = 0 To m_nCount - 1
                If m_Verteiler(nCount).VerteilerID = nId Then
                    IndexFromId = nCount
                    Exit For
                End If
            Next nCount
        End If

    End Function

    ''' <summary>
    ''' With nIndex -1 the array is resized to exactly RecordCount elements and filled in recordset
    ''' order, and Count is set to match; with any other index only that element is filled from the
    ''' current record. Objects already in the array are reused and overwritten rather than
    ''' replaced. Any exception is logged and turned into False, leaving Count at the value it had
    ''' when the failure occurred.
    ''' </summary>
    Private Function VerteilerDataFromRecordset(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean

        Dim nCount As Integer
        Dim nFrom As Integer
        Dim nTo As Integer

        Try

            If nIndex = -1 Then     '\ loop thru rs (collection-values)
                ' For 3 records, Count becomes 3 and the upper bound 2, and the loop fills indexes
                ' 0 to 2.
                m_nCount = RS.RecordCount
                ReDim Preserve m_Verteiler(m_nCount - 1)
                nFrom = 0
                nTo = m_nCount - 1
            Else
                nFrom = nIndex      '\ loop thru indexed values
                nTo = nIndex
            End If

            For nCount = nFrom To nTo
                If m_Verteiler(nCount) Is Nothing Then m_Verteiler(nCount) = New AddressDistributor

                With m_Verteiler(nCount)
                    .VerteilerID = CInt(RS.Field("VerteilerID"))
                    .Verteiler = CStr(RS.Field("Verteiler"))
                End With

                RS.MoveNext(1)
            Next nCount

            VerteilerDataFromRecordset = True

        Catch ex As Exception
            ' Reports failure instead of rethrowing, so callers such as Find can reset Count; the
            ' log file path comes from the AddressServer instance.
            ErrorLog(ex, "Fehler beim Auslesen der Verteilerdaten!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Hand, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            VerteilerDataFromRecordset = False
        End Try

    End Function

End Class
