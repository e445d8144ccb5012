' Keeps a zero-based array of Selection records in step with a database table, using the SQL
' helper of an AddressServer. Each database method opens the address database only when it is not
' yet open, and notes in a local flag whether the connection was already open. In that case it
' leaves the connection open at exit; otherwise it clears the recordset it used and closes the
' database. Add, Delete and Update write to the database first and change the array only after the
' write succeeds. Find and Refresh query rows and copy them into the array through
' SelektDataFromRecordset. An AddressServer must be set, through the constructor or the property,
' before any database method runs.
Option Strict Off
Option Explicit On

Imports ALVEDOR.Common.bnNETBasics
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETDbConn

<Serializable(), ComClass(Selekts.ClassId, Selekts.InterfaceId, Selekts.EventsId)> Public Class Selekts

#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "FB3B68E8-0053-4e90-B20A-2824F945FDE0"
  Public Const InterfaceId As String = "8500F93C-7C00-4adb-8B0A-60A3A14B18A1"
  Public Const EventsId As String = "63CFB605-F661-4dcd-8839-51BE1CD83110"
#End Region

  ' A creatable COM class must have a Public Sub New() 
  ' constructor with no parameters, otherwise, the class
  ' will not be registered in the COM registry and cannot
  ' be created via CreateObject.
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Stored into Selection.SelektIndex, and it is the value Find passes to QuerySelekts to choose
  ''' which rows to load.
  ''' </summary>
  Public Enum enuSelektIndex
    Selekt1 = 1
    Selekt2 = 2
  End Enum

#Region "Member-Variablen"
  ''' <summary>
  ''' Only the first m_nCount entries count as valid; the array can be longer. It stays Nothing
  ''' until NewSelekt, Find or Add gives it elements.
  ''' </summary>
  Dim m_Selekts() As Selection

  Dim m_oAdrSrv As AddressServer
  ''' <summary>
  ''' After Find the array keeps one blank element from NewSelekt while this counter is reset to 0,
  ''' so Count and the array length can differ.
  ''' </summary>
  Dim m_nCount As Integer = 0
#End Region

#Region "Konstruktor"
  ''' <summary>
  ''' Every database method reads m_oAdrSrv.SQL, so the server must not be Nothing when those
  ''' methods are called.
  ''' </summary>
  Public Sub New(ByVal oAdrSrv As AddressServer)
    m_oAdrSrv = oAdrSrv
  End Sub
#End Region

#Region "Instanz-Properties"
  Public Property AdressServer() As AddressServer
    Get
      Return m_oAdrSrv
    End Get

    Set(ByVal oAdrSrv As AddressServer)
      m_oAdrSrv = oAdrSrv
    End Set
  End Property

  Public ReadOnly Property Count() As Integer
    Get
      Return m_nCount
    End Get
  End Property

  ''' <summary>
  ''' Indexes the raw array and is not limited by Count. Any index from 0 to the array's upper bound
  ''' is accepted, and anything else raises IndexOutOfRangeException.
  ''' </summary>
  Default Public Property Item(ByVal nIndex As Integer) As Selection
    Get
      Return m_Selekts(nIndex)
    End Get

    Set(ByVal Value As Selection)
      m_Selekts(nIndex) = Value
    End Set
  End Property
#End Region

#Region "Instanz-Methoden"
  ''' <summary>
  ''' Shrinks the array to one element and reuses element 0 if it exists. SelektId -1 marks a record
  ''' not yet stored, which Add treats as a request for a new id.
  ''' </summary>
  Public Sub NewSelekt(ByVal nIndex As enuSelektIndex)
    ReDim Preserve m_Selekts(0)
    If m_Selekts(0) Is Nothing Then m_Selekts(0) = New Selection
    With m_Selekts(0)
      .Changed = False
      .SelektId = -1
      .Selekt = ""
      .SelektIndex = CInt(nIndex)
    End With
    m_nCount = 1
  End Sub

  ''' <summary>
  ''' Returns the "Anz" value of the count query for the given selection, 0 when the query yields no
  ''' row, and -1 when opening or querying fails.
  ''' </summary>
  Public Function AddressCount(ByVal nSelektId As Integer, ByVal nSelektIndex As Integer) As Integer
    Dim bDbOpen As Boolean
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        AddressCount = -1
        Exit Function
      End If
    Else
      ' True means the caller already holds the connection, so every exit path below leaves it
      ' open and keeps its recordsets.
      bDbOpen = True
    End If
    If Not (m_oAdrSrv.SQL.QueryAdressenCountSelekt(nSelektId, nSelektIndex)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsAdressenCount = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      AddressCount = -1
      Exit Function
    End If
    If m_oAdrSrv.SQL.rsAdressenCount.RecordCount = 0 Then
      AddressCount = 0
    Else
      AddressCount = CInt(m_oAdrSrv.SQL.rsAdressenCount.Field("Anz"))
    End If
    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsAdressenCount = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
  End Function

  ''' <summary>
  ''' Stores the selection and returns its id, or -1 on failure. A supplied id that already exists
  ''' is replaced by a fresh one, and the caller's object itself is appended to the array with that
  ''' id set.
  ''' </summary>
  Public Function Add(ByVal oNewSelekt As Selection) As Integer
    Dim bDbOpen As Boolean
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Add = -1
        Exit Function
      End If
    Else
      bDbOpen = True
    End If

    Dim nCnt As Integer = 1
    Do
      ' Each pass asks for a candidate id and checks whether a row with that id exists. A taken id
      ' is reset to -1 so the next pass fetches another candidate.
      If oNewSelekt.SelektId = -1 Then
        If Not (m_oAdrSrv.SQL.QuerySelektIdNext()) Then
          If Not (bDbOpen) Then
            m_oAdrSrv.SQL.rsNewSelektId = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
          End If
          Add = -1
          Exit Function
        End If
        ' A next-id value of 0 is turned into 1, so stored ids start at 1.
        If CInt(m_oAdrSrv.SQL.rsNewSelektId.Field("NewSelektId")) = 0 Then
          oNewSelekt.SelektId = 1
        Else
          oNewSelekt.SelektId = CInt(m_oAdrSrv.SQL.rsNewSelektId.Field("NewSelektId"))
        End If
      End If
      If Not (m_oAdrSrv.SQL.QuerySelekt(oNewSelekt.SelektId)) Then
        If Not (bDbOpen) Then
          m_oAdrSrv.SQL.rsSelekt = Nothing
          m_oAdrSrv.SQL.rsNewSelektId = Nothing
          m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
          m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Add = -1
        Exit Function
      End If
      If Not (m_oAdrSrv.SQL.rsSelekt.RecordCount = 0) Then oNewSelekt.SelektId = -1
      nCnt = nCnt + 1
      ' The counter is 2 after the first pass, so the ninth pass returns -1 whatever its query
      ' found. A free id is therefore accepted only within the first eight passes.
      If nCnt = 10 Then
        If Not (bDbOpen) Then
          m_oAdrSrv.SQL.rsSelekt = Nothing
          m_oAdrSrv.SQL.rsNewSelektId = Nothing
          m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
          m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
        Add = -1
        Exit Function
      End If
    Loop While Not (m_oAdrSrv.SQL.rsSelekt.RecordCount = 0)

    ' The next-id recordset is no longer needed once a free id is found.
    If Not bDbOpen Then m_oAdrSrv.SQL.rsNewSelektId = Nothing

    If Not (m_oAdrSrv.SQL.InsertSelekt(oNewSelekt)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Add = -1
      Exit Function
    End If
    ' Appends at index m_nCount. With m_nCount 0 this gives a one-element array, and ReDim
    ' Preserve also handles an array that is still Nothing.
    ReDim Preserve m_Selekts(m_nCount)
    m_Selekts(m_nCount) = oNewSelekt
    m_nCount += 1

    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsSelekt = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If

    Add = oNewSelekt.SelektId
    Exit Function
  End Function

  ''' <summary>
  ''' nIndex must be below Count. Example: with 3 entries, deleting index 0 copies 1 to 0 and 2 to
  ''' 1, sets Count to 2 and trims the array to indices 0 and 1. Deleting the last remaining entry
  ''' leaves an empty array.
  ''' </summary>
  Public Function Delete(ByVal nIndex As Integer) As Boolean
    Dim bDbOpen As Boolean
    Dim i As Integer
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Delete = False
        Exit Function
      End If
    Else
      bDbOpen = True
    End If

    ' The row is deleted first; the array is only compacted after the database delete succeeds.
    If Not (m_oAdrSrv.SQL.DeleteSelekt(m_Selekts(nIndex).SelektId)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Delete = False
      Exit Function
    End If

    For i = nIndex To m_nCount - 2
      m_Selekts(i) = m_Selekts(i + 1)
    Next i

    m_nCount -= 1
    ReDim Preserve m_Selekts(m_nCount - 1)

    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
    Return True
  End Function

  ''' <summary>
  ''' QuerySelekt is checked only for success, not for a matching row, before UpdateSelekt writes.
  ''' </summary>
  Public Function Update(ByVal oNewSelekt As Selection) As Boolean
    Dim bDbOpen As Boolean
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Update = False
        Exit Function
      End If
    Else
      bDbOpen = True
    End If

    If Not (m_oAdrSrv.SQL.QuerySelekt(oNewSelekt.SelektId)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Update = False
      Exit Function
    End If
    If Not (m_oAdrSrv.SQL.UpdateSelekt(oNewSelekt)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Update = False
      Exit Function
    End If
    Dim i As Integer
    ' Replaces the first array entry with the same SelektId by the passed object. If no entry
    ' matches, the array is unchanged but the function still returns True.
    For i = 0 To m_nCount - 1
      If m_Selekts(i).SelektId = oNewSelekt.SelektId Then
        m_Selekts(i) = oNewSelekt
        Exit For
      End If
    Next i

    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsSelekt = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
    Update = True
  End Function

  ''' <summary>
  ''' Reloads the entry at nIndex from its stored row. When the row no longer exists it returns True
  ''' and leaves the entry as it was.
  ''' </summary>
  Public Function Refresh(ByVal nIndex As Integer) As Boolean
    Dim bDbOpen As Boolean
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Refresh = False
        Exit Function
      End If
    Else
      bDbOpen = True
    End If

    If Not (m_oAdrSrv.SQL.QuerySelekt(m_Selekts(nIndex).SelektId)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Refresh = False
      Exit Function
    End If
    If m_oAdrSrv.SQL.rsSelekt.RecordCount = 0 Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Refresh = True
      Exit Function
    End If
    If Not (SelektDataFromRecordset(m_oAdrSrv.SQL.rsSelekt, nIndex)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Refresh = False
      Exit Function
    End If

    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsSelekt = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
    Refresh = True
  End Function

  ''' <summary>
  ''' Returns the matching SelektId or -1. In the database case -1 means either "not found" or
  ''' "failed". A search type that matches neither case returns 0, the default value of an Integer
  ''' function.
  ''' </summary>
  Public Function Exists(ByVal sSelekt As String, ByVal nSelektIndex As Integer, ByVal nSearchType As enuSearchType) As Integer
    Dim bDbOpen As Boolean
    Dim i As Integer
    Select Case nSearchType
      Case enuSearchType.SearchArray
        Dim nSelektId As Integer = -1
        For i = 0 To m_nCount - 1
          ' Names are compared case-insensitively through ToUpper, but the index must match
          ' exactly.
          If (m_Selekts(i).Selekt.ToUpper = sSelekt.ToUpper) And (m_Selekts(i).SelektIndex = nSelektIndex) Then
            nSelektId = m_Selekts(i).SelektId
            Exit For
          End If
        Next i
        Exists = nSelektId
      Case enuSearchType.SearchDatabase
        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
          If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
            Exists = -1
            Exit Function
          End If
        Else
          bDbOpen = True
        End If
        If Not (m_oAdrSrv.SQL.QuerySelektID(sSelekt, nSelektIndex, clsSQL.enuOperator.opEquals, False)) Then
          If Not (bDbOpen) Then
            m_oAdrSrv.SQL.rsSelektId = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
          End If
          Exists = -1
          Exit Function
        End If
        If m_oAdrSrv.SQL.rsSelektId.RecordCount = 0 Then
          Exists = -1
        Else
          Exists = CInt(m_oAdrSrv.SQL.rsSelektId.Field("SelektId"))
        End If
        If Not (bDbOpen) Then
          m_oAdrSrv.SQL.rsSelektId = Nothing
          m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
          m_oAdrSrv.SQL.dbAdressen = Nothing
        End If
    End Select
  End Function

  Public Function Find(ByVal nSelektIndex As enuSelektIndex) As Boolean
    Dim bDbOpen As Boolean
    ' NewSelekt leaves one blank element, and Count is then reset to 0 so the blank is not
    ' counted.
    NewSelekt(nSelektIndex)
    m_nCount = 0
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Find = False
        Exit Function
      End If
    Else
      bDbOpen = True
    End If
    If Not (m_oAdrSrv.SQL.QuerySelekts(nSelektIndex)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekts = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = False
      Exit Function
    End If
    ' An empty result is a success: Count stays 0.
    If m_oAdrSrv.SQL.rsSelekts.RecordCount = 0 Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekts = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = True
      Exit Function
    End If
    ' -1 tells the reader to resize the array to the row count and fill every row.
    If Not (SelektDataFromRecordset(m_oAdrSrv.SQL.rsSelekts, -1)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekts = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = False
      Exit Function
    End If
    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsSelekts = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
    Find = True
  End Function

  ''' <summary>
  ''' Loads just the one selection with the given id. The nSelektIndex argument is only used for the
  ''' blank element NewSelekt sets up.
  ''' </summary>
  Public Function Find(ByVal nSelektIndex As enuSelektIndex, ByVal nSelektID As Integer) As Boolean
    Dim bDbOpen As Boolean
    NewSelekt(nSelektIndex)
    m_nCount = 0
    If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
      If Not (m_oAdrSrv.SQL.dbOpenAdress()) Then
        Find = False
        Exit Function
      End If
    Else
      bDbOpen = True
    End If
    If Not (m_oAdrSrv.SQL.QuerySelekt(nSelektID)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = False
      Exit Function
    End If
    If m_oAdrSrv.SQL.rsSelekt.RecordCount = 0 Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = True
      Exit Function
    End If
    If Not (SelektDataFromRecordset(m_oAdrSrv.SQL.rsSelekt, -1)) Then
      If Not (bDbOpen) Then
        m_oAdrSrv.SQL.rsSelekt = Nothing
        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
      Find = False
      Exit Function
    End If
    If Not (bDbOpen) Then
      m_oAdrSrv.SQL.rsSelekt = Nothing
      m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
      m_oAdrSrv.SQL.dbAdressen = Nothing
    End If
    Find = True
  End Function

  ''' <summary>
  ''' Reads from the recordset's current row forward. With nIndex -1, 3 rows give an array with
  ''' upper bound 2, the loop fills 0 to 2, and Count ends at 3. Any other nIndex overwrites only
  ''' that element from the current row. Existing Selection objects are reused, so references handed
  ''' out earlier see the new values.
  ''' </summary>
  Private Function SelektDataFromRecordset(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean
    Try
      Dim nStart, nStop As Integer
      If nIndex = -1 Then
        ' Count grows with each row read, so after an exception it covers only the rows read
        ' completely.
        ReDim Preserve m_Selekts(RS.RecordCount - 1)
        m_nCount = 0
        nStart = 0
        nStop = RS.RecordCount - 1
      Else
        nStart = nIndex
        nStop = nIndex
      End If
      Dim i As Integer
      For i = nStart To nStop
        If m_Selekts(i) Is Nothing Then m_Selekts(i) = New Selection
        With m_Selekts(i)
          .SelektId = CInt(RS.Field("SelektID"))
          .SelektIndex = CInt(RS.Field("SelektIndex"))
          .Selekt = CStr(RS.Field("Selekt"))
        End With
        If nIndex = -1 Then m_nCount = i + 1
        RS.MoveNext(1)
      Next i
      Return True
    Catch ex As Exception
      ' Logs the exception with full detail and returns False; for a full load, Count keeps the
      ' number of rows read before the failure.
      modErrorLog.ErrorLog(ex, "Fehler beim Auslesen der Selektdaten aus dem Recordset!", _
                           modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, _
                           MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
      Return False
    End Try
  End Function
#End Region
End Class
