' Holds one contact entry of an address record, such as a phone number or mail address with its
' kind, private or business use and a remark. The class is serializable and exposed to COM. Each
' property is a plain get/set over a private field, with no checks and no side effects. The
' Changed flag is never set by the other setters, so callers must set it themselves after an edit.
Option Strict Off
Option Explicit On

''' <summary>
''' ComClass takes the three GUID constants below as the COM class, interface and events identities.
''' </summary>
<Serializable(), ComClass(Contact.ClassId, Contact.InterfaceId, Contact.EventsId)> Public Class Contact

    ''' <summary>
    ''' Registered COM clients find the class by these GUIDs, so changing them breaks those clients.
    ''' </summary>
    Public Const ClassId As String = "6BB50215-AF05-4355-8E12-DAA4F77F47B7"
    Public Const InterfaceId As String = "C1888C15-A7A6-4d54-B9A6-681E4017600E"
    Public Const EventsId As String = "67478EE1-B628-4dac-9CA5-BD8FFE995764"
	
    ''' <summary>
    ''' None (-1) marks an unset kind, and the real kinds count up from 0; stored integer values
    ''' depend on these numbers.
    ''' </summary>
    Public Enum enuKontaktArt As Integer
        None = -1
        Telefon = 0
        Fax = 1
        Mail = 2
        Internet = 3
        Mobil = 4
        Info = 5
    End Enum
	Public Enum enuKontaktArtTyp As Integer
		None = -1
		privat = 0
        geschäftlich = 1
	End Enum
	''' <summary>
	''' A new object starts with empty strings, -1 IDs and None kinds until a caller assigns real
	''' values.
	''' </summary>
	Private m_sAdrNrGes As String = ""
	Private m_nKontaktID As Integer = -1
	Private m_sName As String = ""
	Private m_sKontakt As String = ""
	Private m_nKontaktArt As enuKontaktArt = enuKontaktArt.None
	Private m_nKontaktArtTyp As enuKontaktArtTyp = enuKontaktArtTyp.None
	Private m_sBemerkung As String = ""
	Private m_sTelNrN As String = ""
	''' <summary>
	''' Nothing in this class sets this flag when a property changes; it only reflects what callers
	''' write.
	''' </summary>
	Private m_bChanged As Boolean = False
	
    Private _nAnsprechpartnerID As Integer = -1
	
	
	Public Property AdrNrGes() As String
		Get
			AdrNrGes = m_sAdrNrGes
		End Get
		Set(ByVal Value As String)
			m_sAdrNrGes = Value
			
		End Set
	End Property
	
    Public Property KontaktID() As Integer
        Get
            KontaktID = m_nKontaktID
        End Get
        Set(ByVal Value As Integer)
            m_nKontaktID = Value
        End Set
    End Property
	
    Public Property Name() As String
        Get
            Name = m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property
	
    ''' <summary>
    ''' The contact value: the number, mail address or other text of the entry.
    ''' </summary>
    Public Property Kontakt() As String
        Get
            Return m_sKontakt
        End Get
        Set(ByVal Value As String)
            m_sKontakt = Value
        End Set
    End Property
	
    Public Property KontaktArt() As enuKontaktArt
        Get
            KontaktArt = m_nKontaktArt
        End Get
        Set(ByVal Value As enuKontaktArt)
            m_nKontaktArt = Value
        End Set
    End Property
	
    Public Property KontaktArtTyp() As enuKontaktArtTyp
        Get
            KontaktArtTyp = m_nKontaktArtTyp
        End Get
        Set(ByVal Value As enuKontaktArtTyp)
            m_nKontaktArtTyp = Value
        End Set
    End Property
	
    Public Property Bemerkung() As String
        Get
            Bemerkung = m_sBemerkung
        End Get
        Set(ByVal Value As String)
            m_sBemerkung = Value
        End Set
    End Property
	
    Public Property TelNrN() As String
        Get
            TelNrN = m_sTelNrN
        End Get
        Set(ByVal Value As String)
            m_sTelNrN = Value
        End Set
    End Property
	
    Public Property Changed() As Boolean
        Get
            Changed = m_bChanged
        End Get
        Set(ByVal Value As Boolean)
            m_bChanged = Value
        End Set
    End Property

    Public Property AnsprechpartnerID() As Integer
        Get
            AnsprechpartnerID = _nAnsprechpartnerID
        End Get
        Set(ByVal Value As Integer)
            _nAnsprechpartnerID = Value
        End Set
    End Property
	
	''' <summary>
	''' COM creation needs a public parameterless constructor, so this one must stay.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub
	
End Class
