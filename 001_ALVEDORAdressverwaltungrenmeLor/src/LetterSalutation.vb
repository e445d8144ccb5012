Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' One letter salutation. It starts with ID -1, empty texts, statHide and Changed False.
''' </summary>
<Serializable()> <ComClass("C011673E-CB4E-4fd1-9634-5EF6E0861086", "DD7DC677-0CF5-4551-A161-FDCA9393F96D", "695D2B75-5F77-4253-83D4-4639445F6D31")> Public Class LetterSalutation
	
	#Region "COM GUID"
	Public Const ClassId As String = "C011673E-CB4E-4fd1-9634-5EF6E0861086"
	Public Const InterfaceId As String = "DD7DC677-0CF5-4551-A161-FDCA9393F96D"
	Public Const EventsId As String = "695D2B75-5F77-4253-83D4-4639445F6D31"
#End Region
	
#Region "Enumerationen"
	''' <summary>
	''' Eigenschaften je nach Anrede Validieren
	''' </summary>
	''' <remarks></remarks>
	Public Enum enuStatus
		statHide = 0 ' Anrede wird aus dem Briefanredetext unterdrückt (Herr, Frau)
		statShow = 1 ' Anrede wird zum Briefanredetext hinzugefügt (Hallo)
	End Enum
#End Region
	
#Region "Membervariables"
	
	Private m_nBriefAnredeID As Integer
	Private m_sBriefAnrede As String
	Private m_sBriefAnredeRaw As String
	Private m_nStatus As enuStatus
	Private m_bChanged As Boolean
	
#End Region
	
	Public Sub New()
		
		m_nBriefAnredeID = - 1
        m_sBriefAnrede = ""
        m_sBriefAnredeRaw = ""
        m_nStatus = enuStatus.statHide
        m_bChanged = False

    End Sub
	
	''' <summary>
	''' ID der BriefAnrede in der Datenbank
	''' </summary>
	''' <value></value>
	''' <returns>Interne DB ID</returns>
	''' <remarks></remarks>
	Public Property BriefAnredeID() As Integer
		Get
            BriefAnredeID = m_nBriefAnredeID
		End Get
        Set(ByVal Value As Integer)
            m_nBriefAnredeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Interpretierte Anrede
    ''' </summary>
    ''' <value></value>
    ''' <returns>Text der anredeform</returns>
    ''' <remarks></remarks>
    Public Property BriefAnrede() As String
        Get
            ' An empty interpreted text falls back to the raw text. For example, with Raw "X" and
            ' BriefAnrede "", the getter returns "X", so an empty value cannot be read back while
            ' Raw is set.
            If m_sBriefAnrede = "" Then
                BriefAnrede = m_sBriefAnredeRaw
            Else
                BriefAnrede = m_sBriefAnrede
            End If
        End Get
        Set(ByVal Value As String)
            m_sBriefAnrede = Value
        End Set
    End Property

	''' <summary>
	''' Conditional Text
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property BriefAnredeRaw() As String
		Get
            BriefAnredeRaw = m_sBriefAnredeRaw
		End Get
        Set(ByVal Value As String)
            m_sBriefAnredeRaw = Value
        End Set
    End Property

	''' <summary>
	''' Enum enuStatus: nur statHide oder statShow möglich
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Status() As enuStatus
		Get
            Status = m_nStatus
		End Get
        Set(ByVal Value As enuStatus)
            ' Stores any value as given; nothing here limits it to statHide or statShow.
            m_nStatus = Value
        End Set
    End Property


	''' <summary>
	''' Dieses Flag gibt an, ob sich an der Ansprache etwas geändert hat. Dementsprechend wird
	''' das Objekt in die DB geschrieben
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Property Changed() As Boolean
		Get
            ' None of the setters set this flag, so callers must set it themselves after a change
            ' for the object to be written.
            Changed = m_bChanged
		End Get
        Set(ByVal Value As Boolean)
            m_bChanged = Value
        End Set
    End Property


End Class
