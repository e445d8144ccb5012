''' <summary>
''' Holds the state of one selection as a serializable, COM-visible object with an id, an index, the
''' selection text and a changed flag, exposed only through plain get and set properties.
''' </summary>
<Serializable()> _
<ComClass(Selection.ClassId, Selection.InterfaceId, Selection.EventsId)> _
Public Class Selection

    ' These GUIDs provide the COM identity for this class
    ' and its COM interfaces. If you change them, existing
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "64C4313A-6C1A-4630-A631-C350165A4004"
    Public Const InterfaceId As String = "803A9B7F-A5BE-4923-958C-C321B25013F6"
    Public Const EventsId As String = "C6EE1968-0AE4-4808-8549-FD2C6A11AEF6"

    Private m_nSelektId As Integer
    Private m_nSelektIndex As Integer
    Private m_sSelekt As String
    ''' <summary>
    ''' No other setter touches this flag, so callers must set Changed themselves when they modify a
    ''' selection.
    ''' </summary>
    Private m_bChanged As Boolean

    ''' <summary>
    ''' A new instance starts with id -1, index 0, empty text and Changed False.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_nSelektId = -1
        m_nSelektIndex = 0
        m_sSelekt = ""
        m_bChanged = False
    End Sub

    Public Property SelektId() As Integer
        Get
            Return m_nSelektId
        End Get
        Set(ByVal Value As Integer)
            m_nSelektId = Value
        End Set
    End Property

    Public Property SelektIndex() As Integer
        Get
            Return m_nSelektIndex
        End Get
        Set(ByVal Value As Integer)
            m_nSelektIndex = Value
        End Set
    End Property

    Public Property Selekt() As String
        Get
            Return m_sSelekt
        End Get
        Set(ByVal Value As String)
            m_sSelekt = Value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return m_bChanged
        End Get
        Set(ByVal Value As Boolean)
            m_bChanged = Value
        End Set
    End Property

End Class
