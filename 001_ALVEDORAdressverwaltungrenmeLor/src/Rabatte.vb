' Keeps an in-memory list of Discount records, plus one general discount with its excluded cost
' types, and mirrors changes into the address database through the SQL object of an AddressServer.
' Add, Delete and Update write to the database first and change the list only when that call
' succeeds. Find, Refresh and the general-discount loaders read recordsets into the list or fields
' through two private readers. Every database method opens the connection itself when dbAdressen
' is Nothing, and in that case closes it and clears the recordset it used before returning. A
' connection that is already open is left alone. AdressServer must be set before any database
' method is called.
Imports ALVEDOR.Common.bnNETBasis
Imports System.Windows.Forms

<ComClass(Rabatte.ClassId, Rabatte.InterfaceId, Rabatte.EventsId)> _
Public Class Rabatte

    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "C8CF6DFE-8BE6-4f13-80A8-8F7F8C015016"
    Public Const InterfaceId As String = "1019D2A4-5730-4563-BE89-9B84AE90B9E2"
    Public Const EventsId As String = "F60E0FAF-2F96-409b-AB95-BAE0C668F5F2"

    ''' <summary>
    ''' Backing array of discounts. Only indices 0 to m_nCount - 1 are valid, and the array can have
    ''' more slots than that, e.g. one blank slot after Find sets the count to 0.
    ''' </summary>
    Private m_Rabatte() As Discount

    Private m_oAdrSrv As AddressServer
    ''' <summary>
    ''' Number of valid entries. Every path that resizes the array keeps its upper bound at m_nCount
    ''' - 1 or higher.
    ''' </summary>
    Private m_nCount As Integer = 0
    ''' <summary>
    ''' Filled only by GenerellerNachlassDataFromRecordset and reset by NewRabatt, together with
    ''' m_sAusgenommeneKostenarten.
    ''' </summary>
    Private m_dGenerellerNachlass As Double = 0
    Private m_sAusgenommeneKostenarten As String = ""

    ''' <summary>
    ''' Leaves the address server unset, so AdressServer must be assigned before any method that
    ''' touches the database.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oAdrSrv As AddressServer)
        MyBase.New()
        m_oAdrSrv = oAdrSrv
    End Sub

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
    ''' Valid indices are 0 to Count - 1. The setter replaces only the in-memory entry and writes
    ''' nothing to the database.
    ''' </summary>
    Public Property Item(ByVal nIndex As Integer) As Discount
        Get
            Return m_Rabatte(nIndex)
        End Get
        Set(ByVal Value As Discount)
            m_Rabatte(nIndex) = Value
        End Set
    End Property

    Public Property GenerellerNachlass() As Double
        Get
            Return m_dGenerellerNachlass
        End Get
        Set(ByVal Value As Double)
            m_dGenerellerNachlass = Value
        End Set
    End Property

    Public Property AusgenommeneKostenarten() As String
        Get
            Return m_sAusgenommeneKostenarten
        End Get
        Set(ByVal Value As String)
            m_sAusgenommeneKostenarten = Value
        End Set
    End Property

    ''' <summary>
    ''' Shrinks the list to one blank entry and sets Count to 1. If a Discount object already exists
    ''' in slot 0, it is reused and its fields are cleared in place. The general discount and
    ''' excluded cost types are cleared as well. Find calls this and then sets Count to 0.
    ''' </summary>
    Public Sub NewRabatt()

        ReDim Preserve m_Rabatte(0)
        If m_Rabatte(0) Is Nothing Then m_Rabatte(0) = New Discount

        With m_Rabatte(0)
            .AdrNrGes = ""
            .RabattKey = ""
            .Rabatt = 0
            .Katalog = ""
            .RabattGruppe = ""
        End With

        m_dGenerellerNachlass = 0
        m_sAusgenommeneKostenarten = ""

        m_nCount = 1

    End Sub

    ''' <summary>
    ''' Inserts the discount into the database and, only on success, appends it to the list.
    ''' </summary>
    Public Function Add(ByVal oNewRabatt As Discount) As String

        Dim bIsOpen As Boolean

        ' If no connection is open, this opens one and leaves bIsOpen False, so the method closes
        ' it again on every exit. An already open connection is left open. The same pattern is
        ' repeated in every database method below.
        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Return ""
            End If
        Else
            bIsOpen = True
        End If

        ' A failed insert returns before the list is touched, so Count and the array stay
        ' unchanged.
        If (Not m_oAdrSrv.SQL.InsertRabatt(oNewRabatt)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Return ""
        End If

        ' Grows the array to m_nCount + 1 slots and appends. With Count 2, the bound becomes 2,
        ' the new item goes to index 2, and Count becomes 3.
        ReDim Preserve m_Rabatte(m_nCount)
        m_Rabatte(m_nCount) = oNewRabatt
        m_nCount += 1

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        ' Returns the RabattKey held by the passed object after the insert. An empty string means
        ' the open or the insert failed.
        Add = oNewRabatt.RabattKey

    End Function

    ''' <summary>
    ''' Deletes the entry at nIndex from the database by its RabattKey, then removes it from the
    ''' list. Returns False (the default) if opening or deleting fails, and the list is then
    ''' untouched.
    ''' </summary>
    Public Function Delete(ByVal nIndex As Integer) As Boolean

        Dim i As Integer
        Dim bIsOpen As Boolean

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.DeleteRabatt(m_Rabatte(nIndex).RabattKey)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        ' Shifts later entries down one slot. With Count 3 and nIndex 0, entry 1 moves to 0 and
        ' entry 2 moves to 1, then Count becomes 2 and the bound 1. Removing the only entry leaves
        ' a zero-length array.
        For i = nIndex To m_nCount - 2
            m_Rabatte(i) = m_Rabatte(i + 1)
        Next i
        m_nCount -= 1
        ReDim Preserve m_Rabatte(m_nCount - 1)

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Delete = True

    End Function

    ''' <summary>
    ''' Writes the discount to the database, then swaps it into the list by key. Returns False (the
    ''' default) if opening or updating fails.
    ''' </summary>
    Public Function Update(ByVal oNewRabatt As Discount) As Boolean

        Dim i As Integer
        Dim bIsOpen As Boolean

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.UpdateRabatt(oNewRabatt)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        ' Replaces the first entry with the same key. If none matches, the list is unchanged but
        ' True is still returned.
        For i = 0 To m_nCount - 1
            If (m_Rabatte(i).RabattKey = oNewRabatt.RabattKey) Then
                m_Rabatte(i) = oNewRabatt
                Exit For
            End If
        Next i

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Update = True

    End Function

    ''' <summary>
    ''' Re-reads the entry at nIndex from the database by its RabattKey, through rsRabatt.
    ''' </summary>
    Public Function Refresh(ByVal nIndex As Integer) As Boolean

        Dim bIsOpen As Boolean

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.QueryRabatt(m_Rabatte(nIndex).RabattKey)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        ' No row for the key: the entry keeps its current values and True is returned.
        If (m_oAdrSrv.SQL.rsRabatt.RecordCount = 0) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Refresh = True
            Exit Function
        End If

        ' Overwrites only slot nIndex, using the first row of the recordset.
        If Not RabattDataFromRecordset(m_oAdrSrv.SQL.rsRabatt, nIndex) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.rsRabatt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Refresh = True

    End Function

    ''' <summary>
    ''' Reloads the general discount and excluded cost types for the address without resetting them
    ''' first. On any failure, including no row (which returns False), the previous values remain.
    ''' </summary>
    Public Function RefreshGenerellerNachlass(ByVal sAdrNrGes As String) As Boolean

        Dim bIsOpen As Boolean

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.QueryGenerellerNachlASs(sAdrNrGes)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (m_oAdrSrv.SQL.rsGenerellerNachlASs.RecordCount = 0) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If Not GenerellerNachlassDataFromRecordset(m_oAdrSrv.SQL.rsGenerellerNachlASs) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        RefreshGenerellerNachlass = True

    End Function

    ''' <summary>
    ''' Replaces the list with all discounts of the address. An empty result returns True. False
    ''' means the database could not be opened, queried or read.
    ''' </summary>
    Public Function Find(ByVal sAdrNrGes As String) As Boolean

        Dim bIsOpen As Boolean

        ' NewRabatt also resets the general-discount fields. Setting Count to 0 here makes the
        ' list empty even if opening or the query fails afterwards.
        Call NewRabatt()
        m_nCount = 0

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.QueryRabatte(sAdrNrGes)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (m_oAdrSrv.SQL.rsRabatte.RecordCount = 0) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = True
            Exit Function
        End If

        ' Passing -1 makes the reader rebuild the whole list from the recordset. If it fails
        ' midway, Count is reset to 0 so partly read entries are hidden.
        If Not RabattDataFromRecordset(m_oAdrSrv.SQL.rsRabatte, -1) Then
            m_nCount = 0
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatte = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = False
            Exit Function
        End If

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.rsRabatte = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Find = True

    End Function

    ''' <summary>
    ''' Works like Find(sAdrNrGes) but limited to one discount group. It reads through rsRabatt, the
    ''' same recordset Refresh uses.
    ''' </summary>
    Public Function Find(ByVal sAdrNrGes As String, ByVal sRabattGruppe As String) As Boolean

        Dim bIsOpen As Boolean

        Call NewRabatt()
        m_nCount = 0

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        ' Finds the discounts of this address and group in every catalog.
        If (Not m_oAdrSrv.SQL.QueryRabatt(sAdrNrGes, sRabattGruppe)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (m_oAdrSrv.SQL.rsRabatt.RecordCount = 0) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = True
            Exit Function
        End If

        If Not RabattDataFromRecordset(m_oAdrSrv.SQL.rsRabatt, -1) Then
            m_nCount = 0
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsRabatt = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Find = False
            Exit Function
        End If

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.rsRabatt = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Find = True

    End Function

    ''' <summary>
    ''' Sets the general discount to 0 first, so a failed or empty lookup leaves 0. The excluded
    ''' cost types are not reset here and keep their previous value in those cases. An empty result
    ''' returns False.
    ''' </summary>
    Public Function FindGenerellerNachlass(ByVal sAdrNrGes As String) As Boolean

        Dim bIsOpen As Boolean

        m_dGenerellerNachlass = 0

        If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
            If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                Exit Function
            End If
        Else
            bIsOpen = True
        End If

        If (Not m_oAdrSrv.SQL.QueryGenerellerNachlASs(sAdrNrGes)) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If (m_oAdrSrv.SQL.rsGenerellerNachlASs.RecordCount = 0) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            Exit Function
        End If

        If Not GenerellerNachlassDataFromRecordset(m_oAdrSrv.SQL.rsGenerellerNachlASs) Then
            If (Not bIsOpen) Then
                m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If
            FindGenerellerNachlass = False
            Exit Function
        End If

        If (Not bIsOpen) Then
            m_oAdrSrv.SQL.rsGenerellerNachlASs = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        FindGenerellerNachlass = True

    End Function

    ''' <summary>
    ''' Returns the key for an address, group and catalog, taken either from the loaded list or from
    ''' the database. Returns empty when nothing matches, on failure, or for any other nSearchType.
    ''' </summary>
    Public Function Exists(ByVal sAdrNrGes As String, ByVal sRabattGruppe As String, ByVal sKatalog As String, ByVal nSearchType As enuSearchType) As String

        Dim bIsOpen As Boolean
        Dim i As Integer

        Exists = ""

        Select Case nSearchType
            Case enuSearchType.SearchArray

                Exists = ""
                For i = 0 To m_nCount - 1
                    ' Compares all three values case-insensitively via ToUpper, and the first
                    ' match wins.
                    If (m_Rabatte(i).AdrNrGes.ToUpper = sAdrNrGes.ToUpper) And _
                    (m_Rabatte(i).RabattGruppe.ToUpper = sRabattGruppe.ToUpper) And _
                    (m_Rabatte(i).Katalog.ToUpper = sKatalog.ToUpper) Then
                        Exists = m_Rabatte(i).RabattKey
                        Exit For
                    End If
                Next i
                Exit Function

            Case enuSearchType.SearchDatabase

                If (m_oAdrSrv.SQL.dbAdressen Is Nothing) Then
                    If (Not m_oAdrSrv.SQL.dbOpenAdress) Then
                        Exit Function
                    End If
                Else
                    bIsOpen = True
                End If

                If (Not m_oAdrSrv.SQL.QueryRabattKey(sAdrNrGes, sRabattGruppe, sKatalog)) Then
                    If (Not bIsOpen) Then
                        m_oAdrSrv.SQL.rsRabattKey = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If
                    Exit Function
                End If

                ' If several rows match, only the first row's key is returned.
                If (m_oAdrSrv.SQL.rsRabattKey.RecordCount = 0) Then
                    Exists = ""
                Else
                    Exists = m_oAdrSrv.SQL.rsRabattKey.Field("RabattKey")
                End If

                If (Not bIsOpen) Then
                    m_oAdrSrv.SQL.rsRabattKey = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If


        End Select

    End Function

    ''' <summary>
    ''' Exact, case-sensitive search over the loaded entries. An empty key or no match gives -1.
    ''' </summary>
    Public Function IndexFromKey(ByVal sKey As String) As Integer

        Dim i As Integer

        If (sKey = "") Then
            IndexFromKey = -1
            Exit Function
        End If

        For i = 0 To m_nCount - 1
            If (m_Rabatte(i).RabattKey = sKey) Then
                IndexFromKey = i
                Exit Function
            End If
        Next i

        IndexFromKey = -1

    End Function

    ''' <summary>
    ''' With nIndex -1, resizes the list to RecordCount and reads every row in order. Any other
    ''' value reads only the current row into that slot. Existing Discount objects are overwritten
    ''' in place, so references taken earlier from Item see the new values. Errors are logged and
    ''' give False, possibly after some slots were already filled.
    ''' </summary>
    Private Function RabattDataFromRecordset(ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS, ByVal nIndex As Integer) As Boolean

        Try
            Dim nFrom As Integer
            Dim nTo As Integer

            If (nIndex = -1) Then
                ' With RecordCount 3, Count becomes 3 and the bound 2, and the loop reads rows
                ' into slots 0, 1 and 2.
                m_nCount = RS.RecordCount
                ReDim Preserve m_Rabatte(m_nCount - 1)
                nFrom = 0
                nTo = m_nCount - 1
            Else
                nFrom = nIndex
                nTo = nIndex
            End If

            ' The loop reuses nIndex as its counter. MoveNext advances the recordset so each slot
            ' gets the next row.
            For nIndex = nFrom To nTo
                If m_Rabatte(nIndex) Is Nothing Then m_Rabatte(nIndex) = New Discount
                With m_Rabatte(nIndex)
                    .AdrNrGes = RS.Field("AdrNrGes")
                    .RabattKey = RS.Field("RabattKey")
                    .Rabatt = RS.Field("Rabatt")
                    .RabattGruppe = RS.Field("RabattGruppe")
                    .Katalog = RS.Field("Katalog")
                End With
                RS.MoveNext()
            Next

            RabattDataFromRecordset = True

        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Auslesen der Rabattdaten!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            RabattDataFromRecordset = False
        End Try

    End Function

    ''' <summary>
    ''' Reads both general-discount values from the current row. On error it logs and returns False,
    ''' and the general discount may already have been assigned by then.
    ''' </summary>
    Private Function GenerellerNachlassDataFromRecordset(ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS) As Boolean

        Try

            m_dGenerellerNachlass = RS.Field("GenerellerNachlass")
            m_sAusgenommeneKostenarten = RS.Field("AusgenommeneKostenarten")

            GenerellerNachlassDataFromRecordset = True

        Catch ex As Exception
            modErrorLog.ErrorLog(ex, "Fehler beim Auslesen des generellen Nachlasses!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            GenerellerNachlassDataFromRecordset = False
        End Try

    End Function

End Class
