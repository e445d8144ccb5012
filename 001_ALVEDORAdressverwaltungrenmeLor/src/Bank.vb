''' <summary>
''' Holds one bank's data as plain serializable properties, also exposed to COM through the three
''' GUIDs below. It has no logic of its own: numeric fields start at -1 and text fields at an empty
''' string. Nothing here sets Changed when another property is assigned, so callers must maintain
''' that flag themselves.
''' </summary>
<Serializable(), _
    ComClass(Bank.ClassId, Bank.InterfaceId, Bank.EventsId)> _
Public Class Bank

    Public Const ClassId As String = "C9D5E1A0-8E73-43fb-9CD2-E86A1ADEEF50"
    Public Const InterfaceId As String = "4A11A2D4-AF27-4c86-BE84-52D71A4025C8"
    Public Const EventsId As String = "0EE50B99-4AD5-4225-A93C-DF7BDA30F0F8"

#Region "Properties"
    Private m_nBankID As Integer = -1
    Private m_sBank As String = ""
    ''' <summary>
    ''' The bank code is kept twice, as text in BLZ and as a number in BLZN. The setters do not keep
    ''' the two in step.
    ''' </summary>
    Private m_sBLZ As String = ""
    Private m_nBLZN As Integer = -1
    Private m_sBIC As String = ""
    Private m_bChanged As Boolean = False

#End Region

#Region "Eigenschaften"

    Public Property BankID() As Integer
        Get
            Return m_nBankID
        End Get
        Set(ByVal Value As Integer)
            m_nBankID = Value
        End Set
    End Property
    Public Property Bank() As String
        Get
            Return m_sBank
        End Get
        Set(ByVal Value As String)
            m_sBank = Value
        End Set
    End Property
    Public Property BLZ() As String
        Get
            Return m_sBLZ
        End Get
        Set(ByVal Value As String)
            m_sBLZ = Value
        End Set
    End Property
    Public Property BLZN() As Integer
        Get
            Return m_nBLZN
        End Get
        Set(ByVal Value As Integer)
            m_nBLZN = Value
        End Set
    End Property
    Public Property BIC() As String
        Get
            Return m_sBIC
        End Get
        Set(ByVal Value As String)
            m_sBIC = Value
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
#End Region

End Class
