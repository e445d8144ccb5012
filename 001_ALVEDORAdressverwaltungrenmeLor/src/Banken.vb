' Keeps an in-memory array of Bank objects in step with the bank table, which it reaches through
' the SQL object of an AddressServer. Each database method opens the address database only if no
' connection is open yet. In that case it closes the connection and drops its recordsets again on
' every exit path; a connection that was already open is left open for the caller. The Find
' overloads reset the list and fill it through BankDataFromRecordset. Add, Update and Delete write
' to the database first and change the array only after the write succeeds. An AddressServer must
' be assigned, by constructor or property, before any method that touches the database is called.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ALVEDOR.Basics
Imports ALVEDOR.Common

''' <summary>
''' Exposed to COM with the three identifiers repeated below as constants, so the attribute and the
''' constants must stay identical.
''' </summary>
<Serializable()> <ComClass("553BF2FE-89D7-4c8f-B5A7-9E45BD844B47", "DEA9B0D4-2794-4dde-B1A8-7A2536E06976", "CFE98486-39DE-4039-A209-6D87B07605C3")> Public Class Banken

#Region "COM GUID"
	Public Const ClassId As String = "553BF2FE-89D7-4c8f-B5A7-9E45BD844B47"
	Public Const InterfaceId As String = "DEA9B0D4-2794-4dde-B1A8-7A2536E06976"
	Public Const EventsId As String = "CFE98486-39DE-4039-A209-6D87B07605C3"
#End Region
	
#Region "Membervariables"
	
	''' <summary>
	''' Slots 0 to m_nCount - 1 hold valid banks; after Find the array can still hold one default
	''' slot while the count is 0.
	''' </summary>
	Private m_Banken() As Bank
	Private m_oAdrSrv As AddressServer
	''' <summary>
	''' Number of valid entries, which can be lower than the array length; Count reports this value.
	''' </summary>
	Private m_nCount As Integer
	
#End Region
	
	''' <summary>
	''' Leaves the AddressServer unset, so AdressServer must be assigned before any database method
	''' is used.
	''' </summary>
	Public Sub New()
		m_nCount = 0
	End Sub
	
	Public Sub New(ByVal oAdrSrv As AddressServer)
		m_nCount = 0
		m_oAdrSrv = oAdrSrv
	End Sub
	
	''' <summary>
	''' Adressserver
	''' </summary>
	''' <value></value>
	''' <returns>Instance of AddressServer</returns>
	''' <remarks></remarks>
	Public Property AdressServer() As AddressServer
		Get
			AdressServer = m_oAdrSrv
		End Get
		Set(ByVal Value As AddressServer)
			m_oAdrSrv = Value
		End Set
	End Property
	
	''' <summary>
	''' Bankenanzahl
	''' </summary>
	''' <value></value>
	''' <returns>Anzahl Banken</returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count() As Integer
		Get
			Count = m_nCount
		End Get
	End Property
	
	''' <summary>
	''' Array der Banken
	''' </summary>
	''' <value></value>
	''' <returns>Instance der Bank an der Stelle nIndex</returns>
	''' <remarks></remarks>
	Default Public Property Item(ByVal nIndex As Integer) As Bank
		Get
			' The index goes straight to the array, so it is bounded by the array, not by Count;
			' after a Find with no rows, index 0 still returns the default bank.
			Item = m_Banken(nIndex)
		End Get
		Set(ByVal Value As Bank)
			m_Banken(nIndex) = Value
		End Set
	End Property
	
	''' <summary>
	''' Bank erstellen mit Default Werten
	''' </summary>
	''' <remarks></remarks>
	Public Sub NewBank()
		' Shrinks the array to one slot and keeps an existing Bank object there, so any other
		' reference to that object also sees the reset values.
		ReDim Preserve m_Banken(0)
		
		If m_Banken(0) Is Nothing Then m_Banken(0) = New Bank
		With m_Banken(0)
			.Changed = False
			.BankID = -1
			.Bank = ""
			.BLZ = ""
			.BLZN = -1
            .BIC = ""
		End With
		
		' Makes the default bank visible as entry 0; the Find overloads set the count back to 0
		' right after calling this.
		m_nCount = 1
		
	End Sub
	
	''' <summary>
	''' Adressenzahl einer Bank herausfinden
	''' </summary>
	''' <param name="nBankId"></param>
	''' <returns>Anzahl Adressen</returns>
	''' <remarks></remarks>
	Public Function AddressCount(ByVal nBankId As Integer) As Integer
		' True means the connection was open before the call and must stay open; False means this
		' method opened it and must close it.
		Dim bDBOpen As Boolean
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				AddressCount = -1
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		' Returns -1 if opening or querying fails, 0 if the query yields no row, and otherwise the
		' Anz field of the first row.
		If Not m_oAdrSrv.SQL.QueryAdressenCountBank(nBankId) Then
			If Not bDBOpen Then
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
            AddressCount = m_oAdrSrv.SQL.rsAdressenCount.Field("Anz")
		End If
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsAdressenCount = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
	End Function
	
	''' <summary>
	''' Bank einfügen
	''' </summary>
	''' <param name="oNewBank"></param>
	''' <returns>Id der Bank</returns>
	''' <remarks></remarks>
	Public Function Add(ByVal oNewBank As Bank) As Integer
		Dim bDBOpen As Boolean
		Dim nLoop As Integer
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Add = -1
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		' The loop ends once QueryBank finds no row for the ID. A new ID is fetched while
		' BankID is -1, which means on the first pass and after a pass that found the ID taken.
		nLoop = 1
		Do 
			
			If oNewBank.BankID = -1 Then
				If Not m_oAdrSrv.SQL.QueryBankIdNext Then
					If Not bDBOpen Then
						m_oAdrSrv.SQL.rsNewBankId = Nothing
						m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
						m_oAdrSrv.SQL.dbAdressen = Nothing
					End If
					
					Add = -1
					
					Exit Function
				End If
				
                ' A NewBankId of 0 is turned into 1, so generated IDs start at 1.
                If m_oAdrSrv.SQL.rsNewBankId.Field("NewBankId") = 0 Then
					oNewBank.BankID = 1
				Else
                    oNewBank.BankID = m_oAdrSrv.SQL.rsNewBankId.Field("NewBankId")
				End If
			End If
			
			If Not m_oAdrSrv.SQL.QueryBank(oNewBank.BankID) Then
				If Not bDBOpen Then
					m_oAdrSrv.SQL.rsBank = Nothing
					m_oAdrSrv.SQL.rsNewBankId = Nothing
					m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
					m_oAdrSrv.SQL.dbAdressen = Nothing
				End If
				
				Add = -1
				
				Exit Function
			End If
			' A taken ID is reset to -1 so the next pass fetches a new one; this also replaces an
			' ID the caller set that is already in use.
			If m_oAdrSrv.SQL.rsBank.RecordCount <> 0 Then oNewBank.BankID = -1
			
			nLoop = nLoop + 1
			' nLoop starts at 1 and this check runs before the loop condition, so the ninth pass
			' reaches 10 and returns -1 even when it found a free ID; at most eight passes can
			' lead to an insert.
			If nLoop = 10 Then
				If Not bDBOpen Then
					m_oAdrSrv.SQL.rsBank = Nothing
					m_oAdrSrv.SQL.rsNewBankId = Nothing
					m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
					m_oAdrSrv.SQL.dbAdressen = Nothing
				End If
				
				Add = -1
				
				Exit Function
			End If
			
		Loop While m_oAdrSrv.SQL.rsBank.RecordCount <> 0
        ' Recordset freigeben, damit NewBankId ein neues bilden kann, ohne dass das aktuelle
        ' blockiert ist.
        If Not bDBOpen Then
            m_oAdrSrv.SQL.rsNewBankId = Nothing
        End If
		
		If Not m_oAdrSrv.SQL.InsertBank(oNewBank) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Add = -1
			
			Exit Function
		End If
		
		' Appends at position m_nCount; after a Find that read no rows this overwrites the default
		' slot 0.
		ReDim Preserve m_Banken(m_nCount)
		m_Banken(m_nCount) = oNewBank
		m_nCount = m_nCount + 1
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsBank = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		' Bank is a reference type, so the caller's object also carries the ID that was assigned
		' here.
		Add = oNewBank.BankID
		
	End Function
	
	''' <summary>
	''' Bank aus DB und Array löschen
	''' </summary>
	''' <param name="nIndex"></param>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Function Delete(ByVal nIndex As Integer) As Boolean
		Dim bDBOpen As Boolean
		Dim i As Integer
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Delete = False
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		' nIndex is an array position, not a BankID; the row is deleted before the array is
		' touched.
		If Not m_oAdrSrv.SQL.DeleteBank(m_Banken(nIndex).BankID) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Delete = False
			Exit Function
		End If
		
        ' Shifts later entries one place left, e.g. with Count 3 and nIndex 0, slots 1 and 2 move
        ' to 0 and 1, the count becomes 2 and the array is trimmed to 0..1.
        For i = nIndex To m_nCount - 2
            m_Banken(i) = m_Banken(i + 1)
        Next i
        m_nCount -= 1
        ' When the last entry is removed the upper bound becomes -1, which leaves a zero-length
        ' array.
        ReDim Preserve m_Banken(m_nCount - 1)
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		Delete = True
		
	End Function
	
	''' <summary>
	''' Bank in DB aktualisieren
	''' </summary>
	''' <param name="oNewBank"></param>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Function Update(ByVal oNewBank As Bank) As Boolean
		Dim bDBOpen As Boolean
		Dim n As Integer
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Update = False
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		' Only the success of the query is checked here; the row count is not looked at before
		' UpdateBank runs.
		If Not m_oAdrSrv.SQL.QueryBank(oNewBank.BankID) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Update = False
			Exit Function
			
		End If
		
		If Not m_oAdrSrv.SQL.UpdateBank(oNewBank) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Update = False
			Exit Function
		End If
		
        ' Replaces the first entry with the same BankID by the passed object; if none matches,
        ' only the database has changed.
        For n = 0 To m_nCount - 1
			If m_Banken(n).BankID = oNewBank.BankID Then
				m_Banken(n) = oNewBank
				Exit For
			End If
		Next n
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsBank = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		Update = True
		
	End Function
	
	''' <summary>
	''' Bank anhand des Array Index ind er DB finden
	''' </summary>
	''' <param name="nIndex"></param>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Function Refresh(ByVal nIndex As Integer) As Boolean
		Dim bDBOpen As Boolean
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Refresh = False
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		' Reloads a single entry by the BankID stored at array position nIndex.
		If Not m_oAdrSrv.SQL.QueryBank(m_Banken(nIndex).BankID) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Refresh = False
			Exit Function
		End If
		
		' A bank that no longer exists in the database counts as success and leaves the entry as
		' it was.
		If m_oAdrSrv.SQL.rsBank.RecordCount = 0 Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Refresh = True
			Exit Function
		End If
		
		' Passing nIndex makes BankDataFromRecordset overwrite only that slot and leave the count
		' unchanged.
		If Not BankDataFromRecordset(m_oAdrSrv.SQL.rsBank, nIndex) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Refresh = False
			Exit Function
		End If
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsBank = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		Refresh = True
		
	End Function
	
	''' <summary>
	''' Alle Banken finden
	''' </summary>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Function Find() As Boolean
		Dim bDBOpen As Boolean
		
		' Resets the list first, so after any failure or an empty result Count is 0 and stale
		' entries are no longer counted.
		NewBank()
		m_nCount = 0
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				' If the database cannot be opened, this overload returns False with Count 0,
				' like the other overloads.
				Find = False
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		If Not m_oAdrSrv.SQL.QueryBanken Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBanken = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = False
			Exit Function
		End If
		
		' An empty table is a success with Count 0.
		If m_oAdrSrv.SQL.rsBanken.RecordCount = 0 Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBanken = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = True
			Exit Function
		End If
		
		If BankDataFromRecordset(m_oAdrSrv.SQL.rsBanken) = False Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBanken = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = False
			Exit Function
		End If
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsBanken = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		Find = True
		
	End Function
	
	''' <summary>
	''' Suche Bank nach ID
	''' </summary>
	''' <param name="nBankID"></param>
	''' <returns>True/False</returns>
	''' <remarks></remarks>
	Public Function Find(ByVal nBankID As Integer) As Boolean
		Dim bDBOpen As Boolean
		
		' Same reset as the other overloads; a missing ID returns True with Count 0.
		NewBank()
		m_nCount = 0
		
		If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
			If Not m_oAdrSrv.SQL.dbOpenAdress Then
				Find = False
				Exit Function
			End If
		Else
			bDBOpen = True
		End If
		
		If Not m_oAdrSrv.SQL.QueryBank(nBankID) Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = False
			Exit Function
		End If
		
		If m_oAdrSrv.SQL.rsBank.RecordCount = 0 Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = True
			Exit Function
		End If
		
		If BankDataFromRecordset(m_oAdrSrv.SQL.rsBank) = False Then
			If Not bDBOpen Then
				m_oAdrSrv.SQL.rsBank = Nothing
				m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
				m_oAdrSrv.SQL.dbAdressen = Nothing
			End If
			
			Find = False
			Exit Function
		End If
		
		If Not bDBOpen Then
			m_oAdrSrv.SQL.rsBank = Nothing
			m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
			m_oAdrSrv.SQL.dbAdressen = Nothing
		End If
		
		Find = True
		
	End Function
	
    ''' <summary>
    ''' Suche Bank nach BIC
    ''' </summary>
    ''' <param name="sBIC"></param>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Function Find(ByVal sBIC As String) As Boolean
        Dim bDBOpen As Boolean

        NewBank()
        m_nCount = 0

        ' An empty BIC returns False after the reset, without opening the database.
        If sBIC = "" Then
            Find = False
            Exit Function
        End If

        If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
            If Not m_oAdrSrv.SQL.dbOpenAdress Then
                Find = False
                Exit Function
            End If
        Else
            bDBOpen = True
        End If

        ' Results come in rsBanken, unlike the ID search, which uses rsBank.
        If Not m_oAdrSrv.SQL.QueryBanken(sBIC) Then
            If Not bDBOpen Then
                m_oAdrSrv.SQL.rsBanken = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Find = False
            Exit Function
        End If

        If m_oAdrSrv.SQL.rsBanken.RecordCount = 0 Then
            If Not bDBOpen Then
                m_oAdrSrv.SQL.rsBanken = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Find = True
            Exit Function
        End If

        If BankDataFromRecordset(m_oAdrSrv.SQL.rsBanken) = False Then
            If Not bDBOpen Then
                m_oAdrSrv.SQL.rsBanken = Nothing
                m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                m_oAdrSrv.SQL.dbAdressen = Nothing
            End If

            Find = False
            Exit Function
        End If

        If Not bDBOpen Then
            m_oAdrSrv.SQL.rsBanken = Nothing
            m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
            m_oAdrSrv.SQL.dbAdressen = Nothing
        End If

        Find = True

    End Function
	
	''' <summary>
	''' Daten aus Recordset in Array speichern
	''' </summary>
	''' <param name="RS"></param>
	''' <param name="nIndex"></param>
	''' <returns>True Bei Erfolg, False bei Fehler</returns>
	''' <remarks></remarks>
	Private Function BankDataFromRecordset(ByVal RS As bnNETDbConn.clsConnRS, Optional ByVal nIndex As Integer = -1) As Boolean
		' With nIndex -1, every row from the current position is read into slots 0 to RecordCount
		' - 1; otherwise only the current row is read into slot nIndex.
		Dim i, nStart, nStop As Integer
		
		Try
			
			If nIndex = -1 Then
				' Count grows with each row read, so after an error it covers only the rows
				' read. Callers never pass a recordset with 0 rows here.
				ReDim Preserve m_Banken(RS.RecordCount - 1)
				m_nCount = 0
				nStart = 0
				nStop = RS.RecordCount - 1
			Else
				nStart = nIndex
				nStop = nIndex
			End If
			
			With RS
				For i = nStart To nStop
					' Existing Bank objects are reused and overwritten, so references to them
					' elsewhere see the new data.
					If m_Banken(i) Is Nothing Then m_Banken(i) = New Bank
					With m_Banken(i)
						.BankID = RS.Field("BankID")
						.Bank = RS.Field("Bank")
						.BLZ = RS.Field("BLZ")
						.BLZN = RS.Field("BLZN")
                        .BIC = RS.Field("BIC")
					End With
					' After 3 rows read, the count is 3; if row 2 throws, the count stays at 1.
					If nIndex = -1 Then m_nCount = i + 1
					' Moves to the next row so the next pass of the loop reads it.
					.MoveNext(1)
					
				Next i
			End With
			BankDataFromRecordset = True
			
			
		Catch exErr As Exception
			
			' Any exception while reading is logged and reported as False, and the caller then
			' drops the list result.
			ErrorLog(exErr, "Fehler beim Auslesen der Bankdaten aus dem Recordset!", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, bnNETBasis.clsBnNETInit.LoginInfo, APP_NAME, m_oAdrSrv.sLogFile)
			BankDataFromRecordset = False
			
		End Try
	End Function
	
	''' <summary>
	''' Bank prüfen und BankID zurückgeben
	''' </summary>
	''' <param name="sBIC"></param>
    ''' <param name="sBank">!! Diesen Parameter niemals verändern!</param>
	''' <param name="nSearchType"></param>
	''' <returns>BankId bei Erfolg, -1 bei nicht gefunden oder Fehler</returns>
	''' <remarks></remarks>
	Public Function Exists(ByVal sBIC As String, ByVal sBank As String, ByVal nSearchType As enuSearchType) As Integer
		' Returns a BankID or -1. Any nSearchType other than the two handled cases returns 0,
		' because the function then never assigns a value.
		Dim nLoop, nRetval As Integer
		Dim bDBOpen As Boolean
		
		Select Case nSearchType
			
			' Case-insensitive match on both bank name and BIC within the first m_nCount entries;
			' the first match wins.
			Case enuSearchType.SearchArray
				nRetval = -1
				For nLoop = 0 To (m_nCount - 1)
					If (m_Banken(nLoop).Bank.ToUpper = sBank.ToUpper) And (m_Banken(nLoop).BIC.ToUpper = sBIC.ToUpper) Then
						nRetval = m_Banken(nLoop).BankID
						Exit For
					End If
				Next
				
				Exists = nRetval
				
			Case enuSearchType.SearchDatabase
				
				If m_oAdrSrv.SQL.dbAdressen Is Nothing Then
					If Not m_oAdrSrv.SQL.dbOpenAdress Then
						Exists = -1
						Exit Function
					End If
				Else
					bDBOpen = True
				End If
				
                ' The database search compares BIC and bank name with the equals operator and
                ' returns the BankId of the first row, or -1 if there is none.
                If Not m_oAdrSrv.SQL.QueryBankID(sBIC, sBank, clsSQL.enuOperator.opEquals) Then
                    If Not bDBOpen Then
                        m_oAdrSrv.SQL.rsBankId = Nothing
                        m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                        m_oAdrSrv.SQL.dbAdressen = Nothing
                    End If

                    Exists = -1
                    Exit Function
                End If

                If m_oAdrSrv.SQL.rsBankId.RecordCount = 0 Then
                    Exists = -1
                Else
                    Exists = m_oAdrSrv.SQL.rsBankId.Field("BankId")
                End If

                If Not bDBOpen Then
                    m_oAdrSrv.SQL.rsBankId = Nothing
                    m_oAdrSrv.SQL.dbAdressen.CloseDatabase()
                    m_oAdrSrv.SQL.dbAdressen = Nothing
                End If
		End Select
	End Function
End Class
