'***************************************************************************************************************
' Projekt  : renmeLor
' Datei    : clsSonderPreisObj.vb
' Class    : SpecialPrice
'***************************************************************************************************************

<ComClass(SpecialPrice.ClassId, SpecialPrice.InterfaceId, SpecialPrice.EventsId)> _
Public Class SpecialPrice

#Region "Properties:"
    '***********************************************************************************************************
    ' Eigenschaft SonderPreisKey
    '***********************************************************************************************************
    Public Property SonderPreisKey() As String
        Get
            SonderPreisKey = m_sSonderPreisKey
        End Get
        Set(ByVal Value As String)
            ' Stored as given; this class does no check for empty or duplicate keys.
            m_sSonderPreisKey = Value
        End Set
    End Property
    '***********************************************************************************************************
    ' Eigenschaft SonderPreis
    '***********************************************************************************************************
    Public Property SonderPreis() As Double
        Get
            SonderPreis = m_dSonderPreis
        End Get
        Set(ByVal Value As Double)
            ' Any Double is accepted, including 0 and negative values.
            m_dSonderPreis = Value
        End Set
    End Property

    '***********************************************************************************************************
    ' Eigenschaft AdrNrGes
    '***********************************************************************************************************
    Public Property AdrNrGes() As String
        Get
            AdrNrGes = m_sAdrNrGes
        End Get
        Set(ByVal Value As String)
            m_sAdrNrGes = Value
        End Set
    End Property
    '***********************************************************************************************************
    ' Eigenschaft VerarbKZ (Verarbeitungskennzeichen)
    '***********************************************************************************************************
    Public Property VerarbKZ() As Integer
        Get
            ' Holds whatever flag value the caller stores; a new object starts at -1, not at 0.
            VerarbKZ = m_nVerarbKZ
        End Get
        Set(ByVal Value As Integer)
            m_nVerarbKZ = Value
        End Set
    End Property

    '***********************************************************************************************************
    ' Eigenschaft Artikelnummer
    '***********************************************************************************************************
    Public Property ArtikelNr() As String
        Get
            ArtikelNr = m_sArtikelNr
        End Get
        Set(ByVal Value As String)
            ' Kept as plain text, with no lookup or format check in this class.
            m_sArtikelNr = Value
        End Set
    End Property

    '***********************************************************************************************************
    ' Eigenschaft GültigBis
    '***********************************************************************************************************
    Public Property GueltigBis() As String
        Get
            ' The validity limit is kept as text, not as a date, and nothing here parses or checks
            ' it, so every reader and writer must use the same format.
            GueltigBis = m_stGueltigBis
        End Get
        Set(ByVal Value As String)
            m_stGueltigBis = Value
        End Set
    End Property

#End Region

#Region "Variables:"
    'Lokale Variablen
    Dim m_sSonderPreisKey As String
    ''' <summary>
    ''' Backing fields for the properties above; the constructor gives each string an empty value,
    ''' so no property returns Nothing on a new object.
    ''' </summary>
    Dim m_dSonderPreis As Double
    Dim m_sAdrNrGes As String
    Dim m_nVerarbKZ As Integer
    Dim m_sArtikelNr As String
    Dim m_stGueltigBis As String
#End Region

    '***********************************************************************************************************
    ' Creation
    '***********************************************************************************************************
    Public Sub New()
        ' Sets every field so a new object starts blank: empty strings, a price of 0 and a
        ' processing flag of -1.
        m_sSonderPreisKey = ""
        m_dSonderPreis = 0
        m_sAdrNrGes = ""
        ' -1 is the starting value here instead of the 0 an Integer field would otherwise hold.
        m_nVerarbKZ = -1
        m_sArtikelNr = ""
        m_stGueltigBis = ""
    End Sub

    ''' <summary>
    ''' COM identifiers read by the ComClass attribute, which exposes this class, its interface and
    ''' its events interface to COM clients; changing them breaks existing COM references.
    ''' </summary>
    Public Const ClassId As String = "2DD2AFAB-2B3C-4b5d-B3F2-BB835A537CCE"
    Public Const InterfaceId As String = "2D600D17-6583-467a-97A4-ABE3675945D0"
    Public Const EventsId As String = "D302D873-7CCF-4976-A13F-243B12454054"
End Class
