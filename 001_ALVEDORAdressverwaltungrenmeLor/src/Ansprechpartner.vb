' Models one contact person of an address as a COM-visible object. It holds plain fields for the
' address number, ID, names, remark, photo, birthday text and five user fields, plus a salutation
' object and a contact collection that both depend on an AddressServer. The server reaches those
' two children through InitObjects, which runs when the server is passed to the constructor or
' assigned to AdressServer. Before that, the Anrede and Kontakte getters create their objects
' lazily with whatever server is set. NameToString builds the display name from the surname and
' first name.
Imports System.Drawing

''' <summary>
''' The three GUID constants feed the ComClass attribute, so the class, its interface and its events
''' keep fixed identities for COM clients; changing any of them breaks existing registrations.
''' </summary>
<ComClass(Ansprechpartner.ClassId, Ansprechpartner.InterfaceId, Ansprechpartner.EventsId)>
Public Class Ansprechpartner

    Public Const ClassId As String = "5fa20d21-3a87-4c19-bd7b-cd65cc35db3d"
    Public Const InterfaceId As String = "4643a5da-e3d3-4e88-bacc-fcafd912ef17"
    Public Const EventsId As String = "79ad20f6-6c66-4081-a6e2-a62409756946"

    Private _oAdrSrv As AddressServer
    ''' <summary>
    ''' Starts False and changes only through the Changed property; none of the data setters in this
    ''' class set it, so callers must flag edits themselves.
    ''' </summary>
    Private _bChanged As Boolean = False
    Private _sAdrNrGes As String = ""
    ''' <summary>
    ''' Stays -1 until a caller assigns an ID.
    ''' </summary>
    Private _nAnsprechpartnerID As Integer = -1
    Private _oAnrede As Anreden
    Private _sVorname As String = ""
    Private _sNachname As String = ""
    Private _sZusatz As String = ""
    Private _sBemerkung As String = ""
    Private _Foto As Image = Nothing
    ''' <summary>
    ''' Held as free text; nothing here parses or checks it as a date.
    ''' </summary>
    Private _Geburtstag As String = ""
    Private _sBenutzerFeld1 As String = ""
    Private _sBenutzerFeld2 As String = ""
    Private _sBenutzerFeld3 As String = ""
    Private _sBenutzerFeld4 As String = ""
    Private _sBenutzerFeld5 As String = ""
    Private _Kontakte As Kontakte

    ''' <summary>
    ''' Leaves the server unset and creates no child objects; ComClass needs a public parameterless
    ''' constructor, and AdressServer must be assigned afterwards to run InitObjects.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal oAdrSrv As AddressServer)
        ' The server must be stored before InitObjects, because the Anrede and Kontakte getters
        ' read _oAdrSrv when they create their objects.
        _oAdrSrv = oAdrSrv
        InitObjects()
    End Sub

    ''' <summary>
    ''' Reaches both children through their properties, so on the first call the getters create them
    ''' (Kontakte already running NewKontakt(0)) before the server is assigned again and NewAnrede
    ''' and NewKontakt(-1) are called; every later call repeats these calls on the existing objects.
    ''' </summary>
    Private Sub InitObjects()
        Anrede.AdressServer = _oAdrSrv
        Me.Kontakte.AdressServer = _oAdrSrv
        Anrede.NewAnrede()
        Me.Kontakte.NewKontakt(-1)
    End Sub

    ''' <summary>
    ''' Ändert bzw. ermittelt die AddressServer-Instanz.
    ''' </summary>
    Public Property AdressServer() As AddressServer
        Get
            Return _oAdrSrv
        End Get
        Set(ByVal oAdrSrv As AddressServer)
            _oAdrSrv = oAdrSrv
            ' Assigning Nothing only clears the field; Anrede and Kontakte keep the server they
            ' were given before.
            If Not _oAdrSrv Is Nothing Then
                InitObjects()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt ob Änderungen stattgefunden haben.
    ''' </summary>
    Public Property Changed() As Boolean
        Get
            Return _bChanged
        End Get
        Set(ByVal bChanged As Boolean)
            _bChanged = bChanged
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt die Adressnummer.
    ''' </summary>
    Public Property AdrNrGes() As String
        Get
            Return _sAdrNrGes
        End Get
        Set(ByVal sAdrNrGes As String)
            _sAdrNrGes = sAdrNrGes
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt die ID des Ansprechpartners.
    ''' </summary>
    Public Property AnsprechpartnerID() As Integer
        Get
            Return _nAnsprechpartnerID
        End Get
        Set(ByVal nAnsprechpartnerID As Integer)
            _nAnsprechpartnerID = nAnsprechpartnerID
        End Set
    End Property

    Public Property Anrede() As Anreden
        Get
            ' Created on first read, also after the property was set to Nothing, using the server
            ' held at that moment, which is Nothing if none has been assigned yet.
            If _oAnrede Is Nothing Then
                _oAnrede = New Anreden(_oAdrSrv)
                _oAnrede.NewAnrede()
            End If

            Return _oAnrede
        End Get
        Set(ByVal oAnrede As Anreden)
            _oAnrede = oAnrede
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Vornamen.
    ''' </summary>
    Public Property Vorname() As String
        Get
            Return _sVorname
        End Get
        Set(ByVal sVorname As String)
            _sVorname = sVorname
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Nachnamen.
    ''' </summary>
    Public Property Nachname() As String
        Get
            Return _sNachname
        End Get
        Set(ByVal sNachname As String)
            _sNachname = sNachname
        End Set
    End Property

    Public Property Zusatz() As String
        Get
            Return _sZusatz
        End Get
        Set(ByVal sZusatz As String)
            _sZusatz = sZusatz
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt die Bemerkung.
    ''' </summary>
    Public Property Bemerkung() As String
        Get
            Return _sBemerkung
        End Get
        Set(ByVal sBemerkung As String)
            _sBemerkung = sBemerkung
        End Set
    End Property

    Public Property Foto() As Image
        Get
            Return _Foto
        End Get
        Set(ByVal value As Image)
            _Foto = value
        End Set
    End Property

    Public Property Geburtstag() As String
        Get
            Return _Geburtstag
        End Get
        Set(ByVal value As String)
            _Geburtstag = value
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Inhalt des 1. Benutzerfeldes.
    ''' </summary>
    Public Property BenutzerFeld1() As String
        Get
            Return _sBenutzerFeld1
        End Get
        Set(ByVal sBenutzerFeld1 As String)
            _sBenutzerFeld1 = sBenutzerFeld1
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Inhalt des 2. Benutzerfeldes.
    ''' </summary>
    Public Property BenutzerFeld2() As String
        Get
            Return _sBenutzerFeld2
        End Get
        Set(ByVal sBenutzerFeld2 As String)
            _sBenutzerFeld2 = sBenutzerFeld2
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Inhalt des 3. Benutzerfeldes.
    ''' </summary>
    Public Property BenutzerFeld3() As String
        Get
            Return _sBenutzerFeld3
        End Get
        Set(ByVal sBenutzerFeld3 As String)
            _sBenutzerFeld3 = sBenutzerFeld3
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Inhalt des 4. Benutzerfeldes.
    ''' </summary>
    Public Property BenutzerFeld4() As String
        Get
            Return _sBenutzerFeld4
        End Get
        Set(ByVal sBenutzerFeld4 As String)
            _sBenutzerFeld4 = sBenutzerFeld4
        End Set
    End Property

    ''' <summary>
    ''' Ändert bzw. ermittelt den Inhalt des 5. Benutzerfeldes.
    ''' </summary>
    Public Property BenutzerFeld5() As String
        Get
            Return _sBenutzerFeld5
        End Get
        Set(ByVal sBenutzerFeld5 As String)
            _sBenutzerFeld5 = sBenutzerFeld5
        End Set
    End Property

    Public Property Kontakte() As Kontakte
        Get
            ' Created on first read with the current server; the first NewKontakt call here passes
            ' 0, while InitObjects passes -1.
            If _Kontakte Is Nothing Then
                _Kontakte = New Kontakte(_oAdrSrv)
                _Kontakte.NewKontakt(0)
            End If
            Return _Kontakte
        End Get
        Set(ByVal Value As Kontakte)
            _Kontakte = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds "surname, first name" and drops the comma when either part is empty, e.g. Nachname
    ''' "Meier" and Vorname "Anna" give "Meier, Anna", while only Vorname "Anna" gives "Anna".
    ''' </summary>
    Public Function NameToString() As String

        Dim sName As String = ""

        If Not String.IsNullOrEmpty(Nachname) Then
            sName &= Nachname
        End If

        If Not String.IsNullOrEmpty(Vorname) Then
            If Not String.IsNullOrEmpty(sName) Then
                sName &= ", "
            End If
            sName &= Vorname
        End If

        ' The trim runs after joining, so a surname of only spaces with no first name ends up
        ' empty and falls through to "n/a".
        sName = sName.Trim

        If String.IsNullOrEmpty(sName) Then
            sName = "n/a"
        End If

        NameToString = sName

    End Function

End Class
