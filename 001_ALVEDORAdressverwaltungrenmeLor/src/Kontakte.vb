Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Common.bnNETBasis

'''<summary>
''' Klasse Kontakte
''' </summary>
<Serializable(), _
ComClass(Kontakte.ClassId, Kontakte.InterfaceId, Kontakte.EventsId)> _
Public Class Kontakte

#Region "COM GUIDs"
  ''' <summary>
  ''' These ids, handed to ComClass, fix the COM identity of the class, so
  ''' changing them breaks registered COM callers.
  ''' </summary>
  Public Const ClassId As String = "E21BC8A3-6C24-4913-9EEE-F5CEBB4EDD08"
  Public Const InterfaceId As String = "36D9C077-7DBE-4d09-A4B6-CEC1A976F4D3"
  Public Const EventsId As String = "EF191621-ED78-4ff0-95CC-6CF25E7863F3"
#End Region

  ''' <summary>
  ''' m_nCount, not the array length, is the number of valid contacts, and the array may hold more
  ''' slots than Count.
  ''' </summary>
  Private m_Kontakte() As Contact
  Private m_oAdrSrv As AddressServer
  Private m_nCount As Integer

  Public Sub New()
    MyBase.New()
    m_nCount = 0
  End Sub

  ''' <summary>
  ''' Only this constructor sets the address server. After the parameterless one, AdressServer
  ''' must be assigned before any database method, since they all read m_oAdrSrv.SQL.
  ''' </summary>
  Public Sub New(ByVal oAdrSrv As AddressServer)
    m_nCount = 0
    m_oAdrSrv = oAdrSrv
  End Sub

  '''<summary>
  ''' Eigentschaften AdressServer
  ''' </summary>
  Public Property AdressServer() As AddressServer
    Get
      AdressServer = m_oAdrSrv
    End Get
    Set(ByVal Value As AddressServer)
      m_oAdrSrv = Value
    End Set
  End Property

  '''<summary>
  ''' Anzahl der Kontakte
  ''' </summary>
  Public ReadOnly Property Count() As Integer
    Get
      Count = m_nCount
    End Get
  End Property

  '''<summary>
  ''' Übergibt einen Kontakt
  ''' </summary>
  ''' <param name="nIndex"></param>
  Public Default Property Item(ByVal nIndex As Integer) As Contact
    Get
      ' Only the array bounds are checked, not Count; after an empty search, index 0 is valid
      ' although Count is 0.
      Item = m_Kontakte(nIndex)
    End Get
    Set(ByVal Value As Contact)
      m_Kontakte(nIndex) = Value
    End Set
  End Property

  '''<summary>
  ''' Bereitet eine neue Instanz von Kontakt zum Speicher befüllen vor.
  ''' </summary>
  ''' <param name="nIndex">Welchen Kontakt ersetzen? -1 zum Hinzufügen.</param>
  Public Sub NewKontakt(ByVal nIndex As Integer)

    ' With nIndex -1, Count becomes 0 and slot 0 is prepared. Any other index sets Count to
    ' nIndex + 1 and resizes the array to that length, dropping entries above it. Example:
    ' nIndex 3 gives Count 4 and slots 0 to 3.
    m_nCount = nIndex + 1
    If nIndex = -1 Then nIndex = 0

    ReDim Preserve m_Kontakte(nIndex)

    ' An existing Contact object is reset in place rather than replaced, so every other
    ' reference to it sees the cleared values.
    If m_Kontakte(nIndex) Is Nothing Then m_Kontakte(nIndex) = New Contact
    With m_Kontakte(nIndex)
      .Changed = False
      .AdrNrGes = ""
      .KontaktID = -1
      .Kontakt = ""
      .Bemerkung = ""
      .Name = ""
      .KontaktArt = Contact.enuKontaktArt.None
      .KontaktArtTyp = Contact.enuKontaktArtTyp.None
      .TelNrN = ""
      .AnsprechpartnerID = -1
    End With

  End Sub

  '''<summary>
  ''' Fügt der Datenbank einen neuen Kontakt hinzu.
  ''' </summary>
  ''' <param name="oNewKontakt">neuer Kontakt</param>
  ''' <returns>Neuer KontaktId oder -1 bei Fehler</returns>
  Public Function Add(ByVal oNewKontakt As Contact) As Integer

    Dim nCount As Integer
    Dim bInTransaction As Boolean

    ' If a database connection is already open, the caller owns it and this method neither
    ' closes it nor clears its recordsets. Otherwise the method opens the connection itself and
    ' must close it and set it to Nothing on every exit path below.
    With m_oAdrSrv.SQL
      If .dbAdressen Is Nothing Then
        If Not .dbOpenAdress() Then Return -1
      Else
        bInTransaction = True
      End If

      'Nächste Kontaktid anfordern
      nCount = 1
      ' An id of -1 means not yet saved, so the next free id is requested, while a free preset id
      ' is kept. Each pass checks that no record with that id exists, else resets it to -1. nCount
      ' starts at 1 and the check fires at 10, so the loop gives up with -1 after 9 passes.
      Do
        If oNewKontakt.KontaktID = -1 Then
          If Not .QueryKontaktIdNext() Then
            If Not bInTransaction Then
              .rsNewKontaktId = Nothing
              .dbAdressen.CloseDatabase()
              .dbAdressen = Nothing
            End If
            Return -1
          End If
          ' A result of 0 is taken as an empty table, so the first contact gets id 1.
          If CInt(.rsNewKontaktId.Field("NewKontaktId")) = 0 Then
            oNewKontakt.KontaktID = 1 'Erster Eintrag -> NewKontaktId = 1
          Else
            oNewKontakt.KontaktID = CInt(.rsNewKontaktId.Field("NewKontaktId"))
          End If
        End If

        If Not .QueryKontakt(oNewKontakt.KontaktID) Then
          If Not bInTransaction Then
            .rsKontakt = Nothing
            .rsNewKontaktId = Nothing
            .dbAdressen.CloseDatabase()
            .dbAdressen = Nothing
          End If
          Return -1
        End If
        If .rsKontakt.RecordCount > 0 Then oNewKontakt.KontaktID = -1

        nCount = nCount + 1
        If nCount = 10 Then
          If Not bInTransaction Then
            .rsKontakt = Nothing
            .rsNewKontaktId = Nothing
            .dbAdressen.CloseDatabase()
            .dbAdressen = Nothing
          End If
          Return -1
        End If

      Loop Until .rsKontakt.RecordCount = 0

      If Not bInTransaction Then .rsNewKontaktId = Nothing

      'Neuer Eintrag
      If Not .InsertKontakt(oNewKontakt) Then
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return -1
      End If

      'Kontakte
      ReDim Preserve m_Kontakte(m_nCount)
      ' The array grows only after the insert succeeded, so a failed insert leaves the
      ' collection unchanged; the new contact is appended after the last valid entry.
      m_Kontakte(m_nCount) = oNewKontakt
      m_nCount += 1

      If Not bInTransaction Then
        .rsKontakt = Nothing
        .dbAdressen.CloseDatabase()
        .dbAdressen = Nothing
      End If

      Return oNewKontakt.KontaktID
    End With

  End Function

  '''<summary>
  ''' Löscht einen Kontakt aus der Datenbank
  ''' </summary>
  ''' <param name="nIndex">Index des zu löschenden Kontaktes</param>
  ''' <returns>Success</returns>
  Public Function Delete(ByVal nIndex As Integer) As Boolean

    Dim nCount As Integer
    Dim bInTransaction As Boolean

    With m_oAdrSrv.SQL
      If .dbAdressen Is Nothing Then
        If Not .dbOpenAdress() Then Return False
      Else
        bInTransaction = True
      End If

      ' The database row is deleted first, so a failed delete leaves the collection as it was.
      If Not .DeleteKontakt(m_Kontakte(nIndex).KontaktID) Then
        If Not bInTransaction Then
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return False
      End If

      'Kontakt entfernen
      For nCount = nIndex To m_nCount - 2
        ' Entries after nIndex move down by one to close the gap.
        m_Kontakte(nCount) = m_Kontakte(nCount + 1)
      Next
      m_nCount -= 1
      ' Removing the last entry makes Count 0 and the upper bound -1, which yields an empty
      ' array.
      ReDim Preserve m_Kontakte(m_nCount - 1)

      If Not bInTransaction Then
        .dbAdressen.CloseDatabase()
        .dbAdressen = Nothing
      End If

      Return True
    End With

  End Function

  '''<summary>
  ''' Aktualisiert einen Kontakt in der Datenbank
  ''' </summary>
  ''' <param name="oNewKontakt">aktualisierter Kontakt</param>
  ''' <returns>Success</returns>
  Public Function Update(ByVal oNewKontakt As Contact) As Boolean

    Dim nCount As Integer
    Dim bInTransaction As Boolean

    With m_oAdrSrv.SQL
      If .dbAdressen Is Nothing Then
        If Not .dbOpenAdress() Then Return False
      Else
        bInTransaction = True
      End If

      If Not .QueryKontakt(oNewKontakt.KontaktID) Then
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return False
      End If

      If Not .UpdateKontakt(oNewKontakt) Then
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return False
      Else
        'Kontakt in Collection aktualisieren
        For nCount = 0 To m_nCount - 1
          ' Only the first entry with the same id is replaced. If none matches, the database is
          ' still updated and the collection stays as it is.
          If m_Kontakte(nCount).KontaktID = oNewKontakt.KontaktID Then
            m_Kontakte(nCount) = oNewKontakt
            Exit For
          End If
        Next
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If

        Return True
      End If
    End With

  End Function

  '''<summary>
  ''' Aktualisiert nur die Ansprechpartner.
  ''' </summary>
  ''' <param name="nIndex">Index des Kontaktes</param>
  ''' <param name="AnsprechpartnerId">Id des neuen Ansprechpartners</param>
  ''' <param name="KontaktArtTyp">Typ des Ansprechpartners</param>
  ''' <returns>Success</returns>
  Public Function UpdateAnsprechpartner(ByVal nIndex As Integer, ByVal AnsprechpartnerId As Integer, ByVal KontaktArtTyp As Contact.enuKontaktArtTyp, ByVal sBezeichnung As String) As Boolean

    Dim bInTransaction As Boolean

    Try
      With m_oAdrSrv.SQL
        If .dbAdressen Is Nothing Then
          If Not .dbOpenAdress() Then Return False
        Else
          bInTransaction = True
        End If

        ' The Finally block closes the connection on this and every other return, so early
        ' returns need no cleanup of their own.
        If Not .UpdateKontaktAnsprechpartner(m_Kontakte(nIndex).KontaktID, AnsprechpartnerId, KontaktArtTyp, sBezeichnung) Then Return False

        'Kontakt in Collection aktualisieren
        m_Kontakte(nIndex).AnsprechpartnerID = AnsprechpartnerId
        m_Kontakte(nIndex).KontaktArtTyp = KontaktArtTyp
        m_Kontakte(nIndex).Name = sBezeichnung

        Return True
      End With

    Finally
      If Not bInTransaction Then
        m_oAdrSrv.SQL.rsKontakt = Nothing
        ' The connection may be Nothing here when dbOpenAdress failed, hence the check before
        ' closing.
        If Not m_oAdrSrv.SQL.dbAdressen Is Nothing Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
    End Try

  End Function

  '''<summary>
  ''' Aktualisiert die Kontakte
  ''' </summary>
  ''' <param name="nIndex">Index des zu Aktualisierenden Kontaktes</param>
  ''' <returns>Success</returns>
  Public Function Refresh(ByVal nIndex As Integer) As Boolean

    Dim bInTransaction As Boolean

    With m_oAdrSrv.SQL
      If .dbAdressen Is Nothing Then
        If Not .dbOpenAdress() Then Return False
      Else
        bInTransaction = True
      End If

      'Kontakt aktualisieren
      If Not .QueryKontakt(m_Kontakte(nIndex).KontaktID) Then
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return False
      End If

      ' No record means the contact was already deleted in the database. This counts as success,
      ' and the cached entry is left unchanged.
      If .rsKontakt.RecordCount = 0 Then
        'Kontakt wurde schon gelöscht
        If Not bInTransaction Then
          .rsKontakt = Nothing
          .dbAdressen.CloseDatabase()
          .dbAdressen = Nothing
        End If
        Return True
      Else
        If Not KontaktDataFromRecordSet(.rsKontakt, nIndex) Then
          If Not bInTransaction Then
            .rsKontakt = Nothing
            .dbAdressen.CloseDatabase()
            .dbAdressen = Nothing
          End If
          Return False
        End If

      End If

      If Not bInTransaction Then
        .rsKontakt = Nothing
        .dbAdressen.CloseDatabase()
        .dbAdressen = Nothing
      End If

      Return True
    End With

  End Function

  '''<summary>
  ''' Sucht die Kontakte nach AdreNrGes
  ''' </summary>
  ''' <param name="sAdrNrGes">Gesuchte AdrNrGes</param>
  ''' <returns>Success</returns>
  Public Function Find(ByVal sAdrNrGes As String) As Boolean

    Dim bInTransaction As Boolean

    Try
      'CleanUp
      m_Kontakte = Nothing
      ' Resetting leaves a one-element array holding a blank contact while Count is 0, so
      ' Item(0) still returns an object when nothing is found.
      NewKontakt(0)
      m_nCount = 0

      With m_oAdrSrv.SQL
        If .dbAdressen Is Nothing Then
          If Not .dbOpenAdress() Then Return False
        Else
          bInTransaction = True
        End If

        'Adressen ermitteln
        If Not .QueryKontakte(sAdrNrGes) Then Return False

        If .rsKontakte.RecordCount = 0 Then Return True

        ' The index -1 rebuilds the whole collection from all records.
        If Not KontaktDataFromRecordSet(.rsKontakte, -1) Then Return False

        Return True
      End With

    Finally
      If Not bInTransaction Then
        m_oAdrSrv.SQL.rsKontakte = Nothing
        If Not m_oAdrSrv.SQL.dbAdressen Is Nothing Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
    End Try

  End Function

  '''<summary>
  ''' Sucht die Kontakte nach Name, Kontakt, TelNrN
  ''' </summary>
  ''' <param name="sName">Gesuchter Name</param>
  ''' <param name="sKontakt">Gesuchter Kontakt</param>
  ''' <param name="sTelNrN">Gesuchte Telefonnummer numerisch</param>
  ''' <returns>Success</returns>
  Public Function Find(ByVal sName As String, ByVal sKontakt As String, ByVal sTelNrN As String) As Boolean

    Dim bInTransaction As Boolean

    Try
      'CleanUp
      m_Kontakte = Nothing
      NewKontakt(0)
      m_nCount = 0

      With m_oAdrSrv.SQL
        If .dbAdressen Is Nothing Then
          If Not .dbOpenAdress() Then Return False
        Else
          bInTransaction = True
        End If

        'Adressen ermitteln
        If Not .QueryKontakte(sName, sKontakt, sTelNrN, clsSQL.enuOperator.opEquals) Then Return False

        If .rsKontaktAdrNrGes.RecordCount = 0 Then Return True

        If Not KontaktDataFromRecordSet(.rsKontaktAdrNrGes, -1) Then Return False

        Return True
      End With

    Finally
      If Not bInTransaction Then
        m_oAdrSrv.SQL.rsKontaktAdrNrGes = Nothing
        If Not m_oAdrSrv.SQL.dbAdressen Is Nothing Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
    End Try

  End Function

  '''<summary>
  ''' Sucht die Kontakte nach Ansprechpartner
  ''' </summary>
  ''' <param name="AnsprechpartnerId">Id des gesuchten Ansprechpartners</param>
  Public Function Find(ByVal AnsprechpartnerId As Integer) As Boolean

    Dim bInTransaction As Boolean

    Try
      'CleanUp
      m_Kontakte = Nothing
      NewKontakt(0)
      m_nCount = 0

      With m_oAdrSrv.SQL
        If .dbAdressen Is Nothing Then
          If Not .dbOpenAdress() Then Return False
        Else
          bInTransaction = True
        End If

        'Adressen ermitteln
        If Not .QueryKontakte(AnsprechpartnerId) Then Return False

        If .rsKontakte.RecordCount = 0 Then Return True

        If Not KontaktDataFromRecordSet(.rsKontakte, -1) Then Return False

        Return True
      End With

    Finally
      If Not bInTransaction Then
        m_oAdrSrv.SQL.rsKontakte = Nothing
        If Not m_oAdrSrv.SQL.dbAdressen Is Nothing Then m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
        m_oAdrSrv.SQL.dbAdressen = Nothing
      End If
    End Try

  End Function

  '''<summary>
  ''' Index aus der Id bestimmen
  ''' </summary>
  ''' <param name="nId">Id</param>
  ''' <returns>Index oder -1 bei Fehler</returns>
  Public Function IndexFromId(ByVal nId As Integer) As Integer
    Dim nCount As Integer

    ' -1 marks a contact that is not yet saved, so it never matches.
    If nId = -1 Then Return -1

    For nCount = 0 To m_nCount - 1
      If m_Kontakte(nCount).KontaktID = nId Then
        Return nCount
      End If
    Next nCount

    Return -1
  End Function

#Region "Private Funktionen"

  ''' <summary>
  ''' With nIndex -1, the array is sized to RecordCount and filled from the current record onward.
  ''' With any other index, only that slot is filled from the current record. The recordset
  ''' advances by one record per filled slot.
  ''' </summary>
  Private Function KontaktDataFromRecordSet(ByVal RS As clsConnRS, ByVal nIndex As Integer) As Boolean
    Try
      Dim nCount, nStart, nEnd As Integer

      If nIndex = -1 Then
        'CleanUp
        m_nCount = 0
        ' Count grows with each record read, so if reading fails partway, Count covers only the
        ' records read.
        ReDim Preserve m_Kontakte(RS.RecordCount - 1)
        nStart = 0
        nEnd = RS.RecordCount - 1
      Else
        nStart = nIndex
        nEnd = nIndex
      End If

      For nCount = nStart To nEnd
        If m_Kontakte(nCount) Is Nothing Then m_Kontakte(nCount) = New Contact
        With m_Kontakte(nCount)
          .KontaktID = CInt(RS.Field("KontaktID"))
          ' Codes outside -1 to 5 leave KontaktArt at its previous value: the value of a reused
          ' object, or the default of a new one.
          Select Case CInt(RS.Field("KontaktArt"))
            Case -1
              .KontaktArt = Contact.enuKontaktArt.None
            Case 0
              .KontaktArt = Contact.enuKontaktArt.Telefon
            Case 1
              .KontaktArt = Contact.enuKontaktArt.Fax
            Case 2
              .KontaktArt = Contact.enuKontaktArt.Mail
            Case 3
              .KontaktArt = Contact.enuKontaktArt.Internet
            Case 4
              .KontaktArt = Contact.enuKontaktArt.Mobil
            Case 5
              .KontaktArt = Contact.enuKontaktArt.Info
          End Select
          .KontaktArtTyp = CInt(RS.Field("KontaktArtTyp"))
          .AdrNrGes = RS.Field("AdrNrGes")
          .Kontakt = RS.Field("Kontakt")
          .Name = RS.Field("KontaktName")
          .Bemerkung = RS.Field("Bemerkung")
          .TelNrN = RS.Field("TelNrN")
          .AnsprechpartnerID = CInt(RS.Field("AnsprechpartnerId"))
        End With
        If nIndex = -1 Then m_nCount = nCount + 1
        RS.MoveNext(1)
      Next

      Return True

    Catch ex As Exception
      ' Errors are logged and reported as False instead of being thrown to the caller.
      ErrorLog(ex, "Fehler beim Auslesen der Kontakte aus dem Recordset!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, modMain.APP_NAME, m_oAdrSrv.sLogFile)
      Return False
    End Try
  End Function

#End Region

End Class

'''<summary>
''' Klasse Location
''' </summary>
<Serializable(), _
ComClass(Location.ClassId, Location.InterfaceId, Location.EventsId)> _
Public Class Location

#Region "COM GUIDs"
  Public Const ClassId As String = "4A7B8CF1-7631-4563-9EBC-CF4417479580"
  Public Const InterfaceId As String = "EE69904D-E26B-448b-924A-1A47D2FA1316"
  Public Const EventsId As String = "2700FD9A-DEE5-469b-8D5E-A9C6B12CFB0E"
#End Region

  Private m_nOrtId As Integer
  Private m_sLand As String
  Private m_sPLZ As String
  Private m_nPLZN As Integer
  Private m_sOrt As String
  Private m_nTyp As LocationType
  Private m_bChanged As Boolean

  Public Sub New()
    MyBase.New()
    ' -1 marks an id and a numeric postcode that are not yet set; a new location defaults to a
    ' street address.
    m_nOrtId = -1
    m_sLand = ""
    m_sPLZ = ""
    m_nPLZN = -1
    m_sOrt = ""
    m_nTyp = LocationType.Strasse
    m_bChanged = False
  End Sub

  '''<summary>
  ''' Id des Ortes
  ''' </summary>
  Public Property OrtId() As Integer
    Get
      OrtId = m_nOrtId
    End Get
    Set(ByVal Value As Integer)
      m_nOrtId = Value
    End Set
  End Property

  '''<summary>
  ''' Land des Ortes
  ''' </summary>
  Public Property Land() As String
    Get
      Land = m_sLand
    End Get
    Set(ByVal Value As String)
      m_sLand = Value
    End Set
  End Property

  '''<summary>
  ''' PLZ des Ortes
  ''' </summary>
  Public Property PLZ() As String
    Get
      PLZ = m_sPLZ
    End Get
    Set(ByVal Value As String)
      m_sPLZ = Value
    End Set
  End Property

  '''<summary>
  ''' PLZN des Ortes
  ''' </summary>
  Public Property PLZN() As Integer
    Get
      PLZN = m_nPLZN
    End Get
    Set(ByVal Value As Integer)
      m_nPLZN = Value
    End Set
  End Property

  '''<summary>
  ''' Ort des Ortes
  ''' </summary>
  Public Property Ort() As String
    Get
      Ort = m_sOrt
    End Get
    Set(ByVal Value As String)
      m_sOrt = Value
    End Set
  End Property

  '''<summary>
  ''' Enum Typ
  ''' </summary>
  Public Enum LocationType
    Strasse = 0
    Postfach = 1
  End Enum

  '''<summary>
  ''' Typ des Ortes (Strasse, Postfach)
  ''' </summary>
  Public Property Typ() As LocationType
    Get
      Typ = m_nTyp
    End Get
    Set(ByVal Value As LocationType)
      m_nTyp = Value
    End Set
  End Property

  '''<summary>
  ''' Gibt an ob Daten innerhalb des Ortes geändert wurden
  ''' </summary>
  Public Property Changed() As Boolean
    Get
      Changed = m_bChanged
    End Get
    Set(ByVal Value As Boolean)
      m_bChanged = Value
    End Set
  End Property

End Class
