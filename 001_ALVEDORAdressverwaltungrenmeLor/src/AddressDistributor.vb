''' <summary>
''' Exposes to COM clients a plain holder that pairs an AddressServer reference with a Verteiler ID
''' and name, each property storing and returning its value unchecked.
''' </summary>
<ComClass(AddressDistributor.ClassId, AddressDistributor.InterfaceId, AddressDistributor.EventsId)> _
Public Class AddressDistributor

    ''' <summary>
    ''' These GUIDs give the COM class, interface and events their identities, so changing them
    ''' breaks clients registered against them.
    ''' </summary>
    Public Const ClassId As String = "C612107D-F387-466c-8C32-36B5934834FB"
    Public Const InterfaceId As String = "C1B007D7-3F0F-404c-B0F3-A0140256FB91"
    Public Const EventsId As String = "8B778307-9539-4030-9FEF-51A06B8A8CF1"

    Private m_oAdrSrv As AddressServer
    ''' <summary>
    ''' Stays -1 until VerteilerID is set.
    ''' </summary>
    Private m_nVerteilerID As Integer = -1
    Private m_sVerteiler As String = ""

    Public Property AdressServer As AddressServer
        Get
            Return m_oAdrSrv
        End Get
        Set

            m_oAdrSrv = Value
        End Set
    End Property

    Public Property VerteilerID As Integer
        Get
            Return m_nVerteilerID
        End Get
        Set

            m_nVerteilerID = Value
        End Set
    End Property

    Public Property Verteiler As String
        Get
            Return m_sVerteiler
        End Get
        Set

            m_sVerteiler = Value
        End Set
    End Property
End Class
