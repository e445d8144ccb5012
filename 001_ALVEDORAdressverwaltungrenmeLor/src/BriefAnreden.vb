Option Strict Off
Option Explicit On
''' <summary>
''' COM-visible list of LetterSalutation entries. The array can hold more slots than Count: after
''' Find or FindAll with an empty result it keeps one placeholder slot while Count is 0.
''' </summary>
<ComClass(BriefAnreden.ClassId, BriefAnreden.InterfaceId, BriefAnreden.EventsId), Serializable()> _
Public Class BriefAnreden

    ''' <summary>
    ''' These GUIDs identify the class and its interfaces to COM clients. Changing them breaks
    ''' clients registered against the current values.
    ''' </summary>
    Public Const ClassId As String = "C1ECA049-172C-402f-87BC-30441B76ACDC"
    Public Const InterfaceId As String = "C62473C1-8EE9-47e9-98EC-B7F7B7CF3F94"
    Public Const EventsId As String = "7656BB3D-3D11-449e-A0BC-6AC3F3EC472F"
	
	'/**
	' * Die Eigenschaft m_BriefAnreden ist der Container der BriefAnreden Objekte.
	' *
	' * @see LetterSalutation
	' */
    Private m_BriefAnreden() As LetterSalutation
	
	'/**
	' * Die Eigenschaft m_oAdrSrv ist das Objekt des Adressensevers.
	' *
	' * @see AddressServer
	' */
    Private m_oAdrSrv As AddressServer
	
	'/**
	' * Die Eigenschaft m_nCount ist die Variable welche die Anzahl der BriefAnreden enthält.
	' */
    Private m_nCount As Integer = 0

    '/**
    ' * Standardkonstruktor.
    ' */
    Public Sub New()
        MyBase.New()
    End Sub

    '/**
    ' * Konstruktor welcher den Datenbankserver definiert.
    ' *
    ' * @see ALVEDOR.Adressverwaltung.renmeLor.AddressServer
    ' */
    Public Sub New(ByVal oAdrSrv As AddressServer)
        ' Every method that touches the database dereferences m_oAdrSrv.SQL, so the server must be
        ' set, here or through AdressServer, before any of them is called.
        m_oAdrSrv = oAdrSrv
    End Sub
	
	'/**
	' * Die Property AdressSever retourniert oder setzt den Datenbankserver.
	' *
	' * @see AddressServer
	' */
    Public Property AdressServer() As AddressServer
        Get
            Return m_oAdrSrv
        End Get
        Set(ByVal Value As AddressServer)
            m_oAdrSrv = Value
        End Set
    End Property
	
	'/**
	' * Die Property Count retourniert die Anzahl der BriefAnreden.
	' */
    Public ReadOnly Property Count() As Integer
        Get
            Return m_nCount
        End Get
    End Property
	
	'/**
	' * Die Public Property Item erlaubt es, die Auflistung mit Index zu indizieren.
	' * Die Index-Nummer ist nullbasierend.
	' *
	' * BEISPIELE:
	'' * ----------
	' * ' BriefAnreden_NET.BriefAnredeItem oBriefAnredeItem
	' *
	' * Objekt einlesen.
	' * oBriefAnredeItem = objBriefAnreden_NET.BriefAnreden_NET(0)
	' * oBriefAnredeItem = objBriefAnreden_NET.BriefAnreden_NET(2)
	' * oBriefAnredeItem = objBriefAnreden_NET.BriefAnreden_NET(objBriefAnreden_NET.Count - 1)
	' *
	' * @see LetterSalutation
	' */
    Default Public Property Item(ByVal nIndex As Integer) As LetterSalutation
        Get
            ' Bounds are checked only against the array, not against Count. Valid indices are 0 to
            ' Count - 1.
            Return m_BriefAnreden(nIndex)
        End Get
        Set(ByVal Value As LetterSalutation)
            m_BriefAnreden(nIndex) = Value
        End Set
    End Property
	
	'/**
	' * Die Public Methode NewBriefAnrede erhöht die Anzahl der BriefAnreden um eins und
	' * erhöht die Objektliste um eins.
	' *
	' * @see T:LetterSalutation
	' */
    Public Sub NewBriefAnrede()
        'neue BriefAnrede
        ReDim Preserve m_BriefAnreden(0)
        ' ReDim Preserve to (0) cuts the list down to one slot. An existing object at index 0 is
        ' reset in place rather than replaced, so other references to it see the reset values.
        If m_BriefAnreden(0) Is Nothing Then
            m_BriefAnreden(0) = New LetterSalutation
        End If
        With m_BriefAnreden(0)
            .Changed = False
            .BriefAnrede = ""
            .BriefAnredeRaw = ""
            ' An ID of -1 means no ID has been assigned yet. Add replaces -1 with the next ID from
            ' the database.
            .BriefAnredeID = -1
            .Status = LetterSalutation.enuStatus.statHide
        End With
        ' The placeholder counts as one entry. Find and FindAll set Count back to 0 right after
        ' calling this.
        m_nCount = 1
    End Sub
	
	'/**
	' * Die Methode Add fügt eine neue BriefAnrede hinzu.
	' *
	' * @return Die Funktion retouniert die neue BriefAnreden Id oder -1, wenn ein Fehler auftritt.
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Add(ByVal oNewBriefAnrede As LetterSalutation) As Integer
		' bDbOpen is True when the caller already had the database open. Only a connection this
		' method opened itself is closed again, on every exit path. The same rule holds in every
		' database method below.
		Dim bDbOpen As Boolean
		
		'öffnen
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Add = -1
				Exit Function
			End If
		Else
			bDbOpen = True
		End If
		
        'prüfen ob BriefAnredeId bereits belegt
		Dim nDurchlauf As Integer = 1
		' nDurchlauf starts at 1, goes up once per pass and aborts with -1 at 10, so the loop runs
		' at most nine passes.
		Do 
			If oNewBriefAnrede.BriefAnredeID = -1 Then
				'letzte Id ermitteln
				If Not m_oAdrSrv.SQL.QueryBriefAnredeIdNext Then
					If Not bDbOpen Then
                        m_oAdrSrv.SQL.rsNewBriefAnredeID = Nothing
						m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
						m_oAdrSrv.SQL.dbAdressen = Nothing
					End If
					Add = -1
					Exit Function
				End If
				'Id ermitteln
                If CInt(m_oAdrSrv.SQL.rsNewBriefAnredeID.Field("NewBriefAnredeId")) = 0 Then
					oNewBriefAnrede.BriefAnredeID = 1
				Else
                    oNewBriefAnrede.BriefAnredeID = CInt(m_oAdrSrv.SQL.rsNewBriefAnredeID.Field("NewBriefAnredeId"))
				End If
			End If
			'Id Abfrage
			If Not m_oAdrSrv.SQL.QueryBriefAnrede(oNewBriefAnrede.BriefAnredeID) Then
				If Not bDbOpen Then
					m_oAdrSrv.SQL.rsBriefAnrede = Nothing
                    m_oAdrSrv.SQL.rsNewBriefAnredeID = Nothing
					m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
					m_oAdrSrv.SQL.dbAdressen = Nothing
				End If
				Add = -1
				Exit Function
			End If
			'Id erhöhen
			If m_oAdrSrv.SQL.rsBriefAnrede.RecordCount > 0 Then oNewBriefAnrede.BriefAnredeID = oNewBriefAnrede.BriefAnredeID + 1
			nDurchlauf = nDurchlauf + 1
			If nDurchlauf = 10 Then
				If Not bDbOpen Then
					m_oAdrSrv.SQL.rsBriefAnrede = Nothing
                    m_oAdrSrv.SQL.rsNewBriefAnredeID = Nothing
					m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
					m_oAdrSrv.SQL.dbAdressen = Nothing
				End If
				Add = -1
				Exit Function
			End If
		Loop Until m_oAdrSrv.SQL.rsBriefAnrede.RecordCount = 0
        ' The next-ID recordset is no longer needed. Only rsBriefAnrede is left to release on the
        ' paths below.
        If Not bDbOpen Then m_oAdrSrv.SQL.rsNewBriefAnredeID = Nothing
        'BriefAnrede hinzufügen
        If Not m_oAdrSrv.SQL.InsertBriefAnrede(oNewBriefAnrede) Then
            If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Add = -1
			Exit Function
		End If
		
        'BriefAnrede in Collection einfügen
        ReDim Preserve m_BriefAnreden(m_nCount)
        m_BriefAnreden(m_nCount) = oNewBriefAnrede
        m_nCount = m_nCount + 1

		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnrede = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		' Returns the ID actually stored, which differs from the passed one when -1 was passed.
		Add = oNewBriefAnrede.BriefAnredeID
	End Function
	
	'/**
	' * Die Methode Delete löscht einen bestehende BriefAnrede.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede wurde erfolgreich gelöscht
	' *    False: BriefAnrede konnte nicht gelöscht werden oder die Funktion wurde ohne Erfolg abgebrochen
	' */
	Public Function Delete(ByVal nIndex As Integer) As Boolean
		Dim i As Integer
		Dim bDbOpen As Boolean
		
		'öfffnen
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Delete = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnrede löschen
		If Not m_oAdrSrv.SQL.DeleteBriefAnrede(m_BriefAnreden(nIndex).BriefAnredeID) Then
            If Not bDbOpen Then
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Delete = False
			Exit Function
		End If
		
		'BriefAnrede aus Auflistung entfernen
		For i = nIndex To m_nCount - 2
			m_BriefAnreden(i) = m_BriefAnreden(i + 1)
		Next 
		m_nCount = m_nCount - 1
		' When the last entry is deleted, Count is 0 and ReDim to (-1) leaves a zero-length array.
		ReDim Preserve m_BriefAnreden(m_nCount - 1)

        If Not bDbOpen Then
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		Delete = True
	End Function
	
	'/**
	' * Die Methode Update aktualisiert eine bestehende BriefAnrede.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede wurde erfolgreich aktualisiert.
	' *    False: BriefAnrede konnte nicht aktualisiert oder die Funktion wurde ohne Erfolg abgebrochen
	' *
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Update(ByVal nIndex As Integer, ByVal oNewBriefAnrede As LetterSalutation) As Boolean
		Dim bDbOpen As Boolean
		
		'öffnen
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Update = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnrede abfragen
		If Not m_oAdrSrv.SQL.QueryBriefAnrede(oNewBriefAnrede.BriefAnredeID) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Update = False
			Exit Function
		End If
		
		'neue Briefanrede aktualisieren
		If Not m_oAdrSrv.SQL.UpdateBriefAnrede(oNewBriefAnrede) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Update = False
			Exit Function
		End If
		
		'objekt updaten
		m_BriefAnreden(nIndex) = oNewBriefAnrede
		
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnrede = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		Update = True
	End Function
	
	'/**
	' * Die Methode Refresh aktualisiert die Daten einer bestehenden BriefAnrede.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede wurde erfolgreich aktualisiert
	' *    False: BriefAnrede wurde nich aktualisiert oder die Funktion wurde ohne Erfolg abgebrochen
	' *
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Refresh(ByVal nIndex As Integer) As Boolean
		Dim bDbOpen As Boolean
		
		'öffnen
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Refresh = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnrede abfragen
		If Not m_oAdrSrv.SQL.QueryBriefAnrede(m_BriefAnreden(nIndex).BriefAnredeID) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Refresh = False
			Exit Function
		End If
		
		' If the row no longer exists, the call still returns True and the entry keeps its old
		' values.
		If m_oAdrSrv.SQL.rsBriefAnrede.RecordCount = 0 Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Refresh = True
			Exit Function
		End If
		'daten lesen
		If Not BriefAnredeDataFromRecordset(m_oAdrSrv.SQL.rsBriefAnrede, nIndex) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Refresh = False
			Exit Function
		End If
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnrede = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		Refresh = True
	End Function
	
	'/**
	' * Die Methode Find sucht die erste BriefAnrede in der Datenbank
	' * Der Filter kann via Filter-String definiert werden.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede erfolgreich gefunden
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Find() As Boolean
		Dim bDbOpen As Boolean
		
		'öffnen
		NewBriefAnrede()
		m_nCount = 0
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Find = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnstelle abfragen
		If Not m_oAdrSrv.SQL.QueryBriefAnreden Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Find = False
			Exit Function
		End If
		' An empty result counts as success with Count 0. Callers must check Count, not only the
		' return value.
		If m_oAdrSrv.SQL.rsBriefAnreden.RecordCount = 0 Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Find = True
			Exit Function
		End If
		'daten lesen
		If Not BriefAnredeDataFromRecordset(m_oAdrSrv.SQL.rsBriefAnreden, -1) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Find = False
			Exit Function
		End If
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnreden = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		Find = True
	End Function
	
	'/**
	' * Die Methode FindAll sucht alle BriefAnreden in der Datenbank
	' * Der Filter kann via Filter-String definiert werden.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnreden erfolgreich gefunden
	' *    False: BriefAnreden nicht gefunden oder die Funktion wurde ohne Erfolg abgebrochen
	' *
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function FindAll() As Boolean
		Dim bDbOpen As Boolean
		
		'öffnen
		NewBriefAnrede()
		m_nCount = 0
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				FindAll = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnstelle abfragen
		If Not m_oAdrSrv.SQL.QueryBriefAnredenAll Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			FindAll = False
			Exit Function
		End If
		If m_oAdrSrv.SQL.rsBriefAnreden.RecordCount = 0 Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			FindAll = True
			Exit Function
		End If
		'daten lesen
		If Not BriefAnredeDataFromRecordset(m_oAdrSrv.SQL.rsBriefAnreden, -1) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnreden = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			FindAll = False
			Exit Function
		End If
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnreden = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		FindAll = True
	End Function
	
	'/**
	' * Die Methode Find sucht BriefAnrede mit der BriefAnredeId in der Datenbank
	' * Der Filter kann via Filter-String definiert werden.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede erfolgreich gefunden
	' *    False: BriefAnrede nicht gefunden oder die Funktion wurde ohne Erfolg abgebrochen
	' *
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Find(ByVal nBriefAnredeId As Integer) As Boolean
		Dim bDbOpen As Boolean
		
		'öffnen
		NewBriefAnrede()
		m_nCount = 0
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Find = False
				Exit Function
			End If
		Else
            bDbOpen = True
		End If
		
		'BriefAnredeId abfragen
		If Not m_oAdrSrv.SQL.QueryBriefAnrede(nBriefAnredeId) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Find = False
			Exit Function
		End If
		If m_oAdrSrv.SQL.rsBriefAnrede.RecordCount = 0 Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			' An unknown ID returns True with Count 0.
			Find = True
			Exit Function
		End If
		'daten lesen
		If Not BriefAnredeDataFromRecordset(m_oAdrSrv.SQL.rsBriefAnrede, -1) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsBriefAnrede = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			Find = False
			Exit Function
		End If
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsBriefAnrede = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		Find = True
	End Function
	
	'/**
	' * Die Methode Exists prüft ob eine BriefAnrede mit dem Name (Anrede) bereits besteht.
	' *
	' * @return Die Funktion retourniert ein Boolean.
	' *    True:  BriefAnrede existiert. oBriefAnrede ist belegt.
	' *    False: BriefAnrede existiert nicht. oBriefAnrede ist nil.
	' *
	' * @see LetterSalutation
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function Exists(ByVal sBriefAnrede As String, ByVal nSearchType As enuSearchType) As Integer
		' Returns an ID, not a Boolean. -1 means not found or failed.
		Dim nBriefAnredeId As Integer
		Dim i As Integer
		Dim bDbOpen As Boolean
		
		Select Case nSearchType
			' Searches only the loaded list and does not access the database. The comparison is
			' case-insensitive through ToUpper, and the first match wins.
			Case enuSearchType.SearchArray
				nBriefAnredeId = -1
				For i = 0 To m_nCount - 1
					If m_BriefAnreden(i).BriefAnrede.ToUpper = sBriefAnrede.ToUpper Then
						nBriefAnredeId = m_BriefAnreden(i).BriefAnredeID
						Exit For
					End If
				Next 
				Exists = nBriefAnredeId
				
				'testen ohne laden komplette collection
			Case enuSearchType.SearchDatabase
				'öffnen
				If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
					If Not m_oAdrSrv.SQL.dbOpenAdress Then
						Exists = - 1
						Exit Function
					End If
				Else
                    bDbOpen = True
				End If
				
				'BriefAnrede abfragen
				If Not m_oAdrSrv.SQL.QueryBriefAnredeID(sBriefAnrede, clsSQL.enuOperator.opEquals) Then
					If Not bDbOpen Then
						m_oAdrSrv.SQL.rsBriefAnredeID = Nothing
						m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
						m_oAdrSrv.SQL.dbAdressen = Nothing
					End If
					Exists = - 1
					Exit Function
				End If
				If m_oAdrSrv.SQL.rsBriefAnredeID.RecordCount = 0 Then
					Exists = - 1
				Else
                    ' With Option Strict Off the field value is converted to Integer implicitly.
                    Exists = m_oAdrSrv.SQL.rsBriefAnredeID.Field("BriefAnredeId")
				End If
				'schliessen
				If Not bDbOpen Then
					m_oAdrSrv.SQL.rsBriefAnredeID = Nothing
					m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
					m_oAdrSrv.SQL.dbAdressen = Nothing
				End If
		End Select
	End Function
	
	'/**
	' * Die Funktion AddressCount retourniert die Anzahl Adressen einer BriefAnrede.
	' *
	' * @return Die Funktion retourniert ein Integer.
	' *    Wert > 0: Die Funktion war erfolgreich. Wert enthält die Anzahl der Adressen dieser BriefAnrede
	' *    Wert = -1: Die Funktion wurde nicht erfolgreich abgearbeitet
	' *    Wert = 0:  Hoppla - Die Funktion war erfolgreich. Es wurde aber keine Adresse dieser BriefAnrede gefunden
	' *
	' * @see clsAdresse
	' * @see clsSQL
	' * @see clsNETDbServer
	' */
	Public Function AddressCount(ByVal nBriefAnredeId As Integer) As Integer
		Dim bDbOpen As Boolean
		
		'öffnen
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress() Then
                AddressCount = -1
                Exit Function
            End If
        Else
            bDbOpen = True
        End If
		
		'Anzahl Adressen dieser Anrede abfragen
		If Not m_oAdrSrv.SQL.QueryAdressenCountBriefAnrede(nBriefAnredeId) Then
			If Not bDbOpen Then
				m_oAdrSrv.SQL.rsAdressenCount = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			AddressCount = -1
			Exit Function
		End If
		' Returns -1 on failure, 0 when no row comes back, otherwise the value of the "Anz" field.
		If m_oAdrSrv.SQL.rsAdressenCount.RecordCount = 0 Then
			AddressCount = 0
		Else
            AddressCount = m_oAdrSrv.SQL.rsAdressenCount.Field("Anz")
		End If
		'schliessen
		If Not bDbOpen Then
			m_oAdrSrv.SQL.rsAdressenCount = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
	End Function
	
	'/**
	' * Die Methode IndexFromId retouniert Index der BriefAnrede Id.
	' */
    Public Function IndexFromId(ByVal nId As Integer) As Integer
        Dim i As Integer

        ' -1 is the unassigned ID and never matches an entry.
        If nId = -1 Then
            IndexFromId = -1
            Exit Function
        End If

        ' Linear search over the loaded entries. The first entry with the ID wins.
        For i = 0 To m_nCount - 1
            If m_BriefAnreden(i).BriefAnredeID = nId Then
                IndexFromId = i
                Exit Function
            End If
        Next

        IndexFromId = -1
    End Function
	
	'/**
	' * Die Methode BriefAnredeDataFromRecordset setzt die Daten des Records ins Objekt.
	' *
    ' * @see bnNETDbConn.clsConnRS
	' * @see bnNETDbConn.clsSQLField
	' */
    Private Function BriefAnredeDataFromRecordset(ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS, ByVal nIndex As Integer) As Boolean
        ' Reads from the current cursor position and moves the cursor forward one record per
        ' entry. With nIndex -1, all RecordCount records are read into slots 0 to RecordCount - 1.
        Try
            Dim e As Integer
            Dim s As Integer

            'collection neu definieren
            If nIndex = -1 Then
                ' Count grows with each record read. If an exception occurs partway through, Count
                ' covers only the records read so far, while the slots after the failure keep
                ' their previous contents or stay empty.
                ReDim Preserve m_BriefAnreden(RS.RecordCount - 1)
                m_nCount = 0
                s = 0
                e = RS.RecordCount - 1
            Else
                s = nIndex
                e = nIndex
            End If

            'daten lesen
            For i As Integer = s To e
                ' Existing objects are overwritten in place. Only empty slots get a new object.
                If m_BriefAnreden(i) Is Nothing Then
                    m_BriefAnreden(i) = New LetterSalutation
                End If
                With m_BriefAnreden(i)
                    .BriefAnredeID = RS.Field("BriefAnredeID")
                    ' Only BriefAnredeRaw is assigned here, never BriefAnrede.
                    .BriefAnredeRaw = RS.Field("BriefAnrede")
                    .Status = RS.Field("BriefAnredeStatus")
                End With
                If nIndex = -1 Then m_nCount = i + 1
                RS.MoveNext(1)
            Next
            BriefAnredeDataFromRecordset = True

        Catch ex As Exception
            'Fehlerbehebung
            'Datenbasis prüfen
            modErrorLog.ErrorLog(ex, "Fehler beim Auslesen der Briefanrededaten aus dem Recordset!", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, System.Windows.Forms.MessageBoxIcon.Error, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
            ' Every exception is logged and turned into False. Nothing is rethrown.
            BriefAnredeDataFromRecordset = False
        End Try
    End Function
End Class
