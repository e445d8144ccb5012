Option Strict Off
Option Explicit On
''' <summary>
''' COM-visible data holder for one payment condition. The setters accept any value: there are no
''' range checks on rates or days, and no check that discount days stay within net days.
''' </summary>
<ComClass(Kondition.ClassId, Kondition.InterfaceId, Kondition.EventsId)> _
Public Class Kondition

    ''' <summary>
    ''' These GUIDs identify the class to COM clients. Changing them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "AC53A85F-2A53-4952-BA7F-7F6393BA20FF"
    Public Const InterfaceId As String = "0FCC2CEE-0D23-4445-A5E6-E092BE374F0A"
    Public Const EventsId As String = "D834A4F4-0A96-4e5b-B34E-341ADD9F2581"
	
	'/**
	' * Die Eigenschaft m_nKonditionsNr gibt die Konditionsnummer an
	' */
    Private m_nKonditionsNr As Integer = -1
	
    '/**
    ' * Die Eigenschaft m_sSkontoKurzText gibt den skonto kurz text
    ' *
    ' * @see T:System.String
    ' */
    Private m_sSkontoKurzText As String = ""
    '/**
    ' * Die Eigenschaft m_dSkonto gibt den skontosatz  an
    ' */
    Private m_dSkonto As Double = 0
    '/**
    ' * Die Eigenschaft m_nSkontoTage gibt die skonto tage an
    ' */
    Private m_nSkontoTage As Integer = 0
    '/**
    ' * Die Eigenschaft m_nNettoTage gibt die netto tage an
    ' */
    Private m_nNettoTage As Integer = 0
	
    '/**
    ' * Die Eigenschaft m_sSkontoText enthält skonto text im boIt
    ' *
    ' * @see T:System.String
    ' */
    Private m_sSkontoText As String = ""
	
    '/**
    ' * Die Eigenschaft m_sSkontoTextAngebot enthält skonto text für angebot
    ' *
    ' * @see T:System.String
    ' */
    Private m_sSkontoTextAngebot As String = ""
	
    '/**
    ' * Die Eigenschaft m_nSkontoArt enthält skonto art lagerort
    ' *
    ' * @see T:System.Int32
    ' */
    Private m_nSkontoArt As Integer = - 1
	
    '/**
    ' * Die Eigenschaft m_nSkontoUmfang enthält skonto umfang
    ' *
    ' * @see T:System.Int32
    ' */
    Private m_nSkontoUmfang As Integer = 0
	
    '/**
    ' * Die Eigenschaft m_bMahnSperre enthält Mahnsperre default aktiviert
    ' *
    ' * @see T:System.Boolean
    ' */
    Private m_bMahnSperre As Boolean = False

    '/**
    ' * Die Eigenschaft m_sNichtSkontoFaehigeKostenArten gibt die Kostenart nummer an
    ' *
    ' * @see T:System.String
    ' */
    Private m_sNichtSkontoFaehigeKostenArten As String = ""

    ''' <summary>
    ''' The Public Property KonditionsNr retourniert oder definiert die Konditionsnummer.
    ''' </summary>
    ''' <value>The konditions nr.</value>
    ''' <returns>m_nKonditionsNr</returns>
    Public Property KonditionsNr() As Integer
        Get
            Return m_nKonditionsNr
        End Get
        Set(ByVal Value As Integer)
            m_nKonditionsNr = Value
        End Set
    End Property

    Public Property SkontoKurzText() As String
        Get
            Return m_sSkontoKurzText
        End Get
        Set(ByVal Value As String)
            m_sSkontoKurzText = Value
        End Set
    End Property

    ''' <summary>
    ''' The unit of the rate is not fixed here. The value is stored exactly as set.
    ''' </summary>
    Public Property Skonto() As Double
        Get
            Return m_dSkonto
        End Get
        Set(ByVal Value As Double)
            m_dSkonto = Value
        End Set
    End Property

    Public Property SkontoTage() As Integer
        Get
            Return m_nSkontoTage
        End Get
        Set(ByVal Value As Integer)
            m_nSkontoTage = Value
        End Set
    End Property

    Public Property NettoTage() As Integer
        Get
            Return m_nNettoTage
        End Get
        Set(ByVal Value As Integer)
            m_nNettoTage = Value
        End Set
    End Property

    Public Property SkontoText() As String
        Get
            Return m_sSkontoText
        End Get
        Set(ByVal Value As String)
            m_sSkontoText = Value
        End Set
    End Property

    Public Property SkontoTextAngebot() As String
        Get
            Return m_sSkontoTextAngebot
        End Get
        Set(ByVal Value As String)
            m_sSkontoTextAngebot = Value
        End Set
    End Property

    Public Property SkontoArt() As Integer
        Get
            Return m_nSkontoArt
        End Get
        Set(ByVal Value As Integer)
            m_nSkontoArt = Value
        End Set
    End Property

    Public Property SkontoUmfang() As Integer
        Get
            Return m_nSkontoUmfang
        End Get
        Set(ByVal Value As Integer)
            m_nSkontoUmfang = Value
        End Set
    End Property

    Public Property MahnSperre() As Boolean
        Get
            Return m_bMahnSperre
        End Get
        Set(ByVal Value As Boolean)
            m_bMahnSperre = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as one plain string. Any splitting into several cost types is left to the code that
    ''' reads it.
    ''' </summary>
    Public Property NichtSkontoFaehigeKostenArten() As String
        Get
            Return m_sNichtSkontoFaehigeKostenArten
        End Get
        Set(ByVal Value As String)
            m_sNichtSkontoFaehigeKostenArten = Value
        End Set
    End Property
End Class
