Option Strict Off
Option Explicit On

Imports ALVEDOR.Common.bnNETBasics

''' <summary>
''' Plain data holder for one special cost factor per address. The setters accept any value without
''' checks.
''' </summary>
<ComClass(SpecialFactor.ClassId, SpecialFactor.InterfaceId, SpecialFactor.EventsId)> Public Class SpecialFactor
#Region "COM GUIDs"
  ' These  GUIDs provide the COM identity for this class 
  ' and its COM interfaces. If you change them, existing 
  ' clients will no longer be able to access the class.
  Public Const ClassId As String = "C58BD889-BA8C-444d-9F90-552130D47EE4"
  Public Const InterfaceId As String = "CE1B5CB4-26FC-4346-8C4D-C8FF0856F0CE"
  Public Const EventsId As String = "7B7AC44C-975E-485d-859C-B6661A63A7C5"
#End Region

  ' A creatable COM class must have a Public Sub New() 
  ' constructor with no parameters, otherwise, the class
  ' will not be registered in the COM registry and cannot
  ' be created via CreateObject.
  Public Sub New()
    MyBase.New()
  End Sub

#Region "Eigenschaften"
  ''' <summary>
  ''' String fields start as "" and numbers as 0, so a new instance has no Nothing strings until one
  ''' is assigned.
  ''' </summary>
  Private m_sSonderFaktorKey As String = ""
  Private m_dSonderFaktor As Double = 0
  Private m_sAdrNrGes As String = ""
  Private m_nKostenArt As Integer = 0
  Private m_nMaterial As Integer = 0
  Private m_nLohn As Integer = 0

  Public Property SonderFaktorKey() As String
    Get
      Return m_sSonderFaktorKey
    End Get
    Set(ByVal Value As String)
      m_sSonderFaktorKey = Value
    End Set
  End Property

  ''' <summary>
  ''' The only floating-point member; KostenArt, Material and Lohn are whole numbers.
  ''' </summary>
  Public Property SonderFaktor() As Double
    Get
      Return m_dSonderFaktor
    End Get
    Set(ByVal Value As Double)
      m_dSonderFaktor = Value
    End Set
  End Property

  Public Property AdrNrGes() As String
    Get
      Return m_sAdrNrGes
    End Get
    Set(ByVal sAdrNrGes As String)
      m_sAdrNrGes = sAdrNrGes
    End Set
  End Property

  Public Property KostenArt() As Integer
    Get
      Return m_nKostenArt
    End Get
    Set(ByVal Value As Integer)
      m_nKostenArt = Value
    End Set
  End Property

  Public Property Material() As Integer
    Get
      Return m_nMaterial
    End Get
    Set(ByVal Value As Integer)
      m_nMaterial = Value
    End Set
  End Property

  Public Property Lohn() As Integer
    Get
      Return m_nLohn
    End Get
    Set(ByVal Value As Integer)
      m_nLohn = Value
    End Set
  End Property
#End Region
End Class
