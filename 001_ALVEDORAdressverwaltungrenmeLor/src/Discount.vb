''' <summary>
''' Holds one discount record as five read/write properties with no validation, each backed by a
''' private field, so a new instance reads as empty strings and a rate of 0 until values are set.
''' The ComClass attribute exposes the class to COM under the same three identifiers that the
''' constants below repeat.
''' </summary>
<ComClass("E2F68837-1C48-4c0a-83A0-4D6E09CB11E8", "1FDF12DC-D419-4f3b-9FBE-337603F70138", "1CA37CA7-610F-4ca3-B4EA-AE957960064B")> _
Public Class Discount

    ''' <summary>
    ''' These three constants must match the identifiers in the ComClass attribute above; changing
    ''' one without the other makes them disagree.
    ''' </summary>
    Public Const ClassId As String = "E2F68837-1C48-4c0a-83A0-4D6E09CB11E8"
    Public Const InterfaceId As String = "1FDF12DC-D419-4f3b-9FBE-337603F70138"
    Public Const EventsId As String = "1CA37CA7-610F-4ca3-B4EA-AE957960064B"

    ' Lokale Variablen
    Private m_sRabattKey As String = ""
    Private m_dRabatt As Double = 0
    Private m_sAdrNrGes As String = ""
    Private m_sKatalog As String = ""
    Private m_sRabattGruppe As String = ""

    ''' <summary>
    ''' COM creation needs a public constructor without parameters, so this one must stay even
    ''' though it is empty.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Property RabattKey() As String
        Get
            RabattKey = m_sRabattKey
        End Get
        Set(ByVal Value As String)
            m_sRabattKey = Value
        End Set
    End Property

    Public Property Rabatt() As Double
        Get
            Rabatt = m_dRabatt
        End Get
        Set(ByVal Value As Double)
            m_dRabatt = Value
        End Set
    End Property

    Public Property AdrNrGes() As String
        Get
            AdrNrGes = m_sAdrNrGes
        End Get
        Set(ByVal Value As String)
            m_sAdrNrGes = Value
        End Set
    End Property

    Public Property Katalog() As String
        Get
            Katalog = m_sKatalog
        End Get
        Set(ByVal Value As String)
            m_sKatalog = Value
        End Set
    End Property

    Public Property RabattGruppe() As String
        Get
            RabattGruppe = m_sRabattGruppe
        End Get
        Set(ByVal Value As String)
            m_sRabattGruppe = Value
        End Set
    End Property

End Class
