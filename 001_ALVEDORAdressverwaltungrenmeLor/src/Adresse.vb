' Holds one address record: name parts, street and post-box data, contact channels, bank and
' billing values, and audit strings, each exposed through a property for .NET and COM callers. The
' lookup-style parts (salutation, letter salutation, the two places, the two selects, bank,
' contact list) are sub-objects that need the AddressServer, which the server constructor and the
' AdressServer setter pass down to each of them. The six Haupt* properties derive a main contact
' of one kind on every read, first from Kontakt1 to Kontakt3 and then from the Kontakte list.
' Hinweis turns an RTF note into text on read, while HinweisRtf returns the stored value
' unchanged.
Option Strict Off
Option Explicit On

Imports ALVEDOR.Adressverwaltung.renmeLor.Contact
Imports ALVEDOR.Adressverwaltung.bnBasics.clsBasics

''' <summary>
''' Serializable lets the whole object graph, sub-objects included, be serialized. ComClass exposes
''' the class to COM under the three GUID constants below.
''' </summary>
<Serializable()> _
<ComClass(Adresse.ClassId, Adresse.InterfaceId, Adresse.EventsId)> _
Public Class Adresse

#Region "COM-GUIDs"
    ''' <summary>
    ''' Registered COM clients find the class, its interface and its events by these GUIDs, so
    ''' changing any of them breaks existing registrations.
    ''' </summary>
    Public Const ClassId As String = "A24EE813-6C31-4dbd-ADBB-4009C9D682EB"
    Public Const InterfaceId As String = "2927C0EF-CDD0-490c-9B4B-2652B417E5AA"
    Public Const EventsId As String = "C59E0AAB-0206-46c7-A506-4A963F76CEE0"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Shared server reference. It is Nothing while the field initializers below run, so every
    ''' sub-object created in those initializers starts without a server until a constructor or the
    ''' AdressServer setter assigns one.
    ''' </summary>
    Private m_oAdrSrv As AddressServer
    ''' <summary>
    ''' No setter in this class sets this flag, so it changes only when a caller assigns Changed
    ''' explicitly.
    ''' </summary>
    Private m_bChanged As Boolean = False
    Private m_sAdrNrA As String = ""
    ''' <summary>
    ''' Starts at -1, so AddressNumberCombined of a fresh object yields the alpha part followed by
    ''' "-1".
    ''' </summary>
    Private m_nAdrNrN As Integer = -1
    ''' <summary>
    ''' Field initializers run before either constructor body, so m_oAdrSrv is still Nothing here
    ''' and New Anreden receives Nothing.
    ''' </summary>
    Private m_oAnrede As Anreden = New Anreden(m_oAdrSrv)
    Private m_sVorname As String = ""
    Private m_sName As String = ""
    Private m_sZusatz As String = ""
    Private m_sStrasse As String = ""
    Private m_sStrassePstf As String = ""
    ''' <summary>
    ''' The main place and the post-box place are two separate Orte instances, so changing one does
    ''' not affect the other.
    ''' </summary>
    Private m_oOrt As Orte = New Orte(m_oAdrSrv)
    Private m_oOrtPstf As Orte = New Orte(m_oAdrSrv)
    Private m_lDebitKreditNr As Integer = 0
    Private m_oSelekt1 As Selekts = New Selekts(m_oAdrSrv)
    Private m_oSelekt2 As Selekts = New Selekts(m_oAdrSrv)
    Private m_sSperrVermerkText As String = ""
    Private m_nSperrVermerk As Integer = 0
    Private m_sHinweis As String = ""
    Private m_sInfoText As String = ""
    Private m_nAdressArt As Integer = -1
    Private m_oBriefAnrede As BriefAnreden = New BriefAnreden(m_oAdrSrv)
    Private m_Kontakte As Kontakte = New Kontakte(m_oAdrSrv)
    ''' <summary>
    ''' Neither the server constructor nor the AdressServer setter passes the server on to Kontakt1
    ''' to Kontakt3; only m_Kontakte receives it.
    ''' </summary>
    Private m_oKontak1 As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oKontak2 As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oKontak3 As Kontakte = New Kontakte(m_oAdrSrv)
    ''' <summary>
    ''' The six Haupt* fields are replaced on every read of their properties, so the instances
    ''' created here are only initial values.
    ''' </summary>
    Private m_oHauptTelefon As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oHauptFax As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oHauptMail As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oHauptInternet As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oHauptMobil As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_oHauptInfo As Kontakte = New Kontakte(m_oAdrSrv)
    Private m_sBenutzerFeld1 As String = ""
    Private m_sBenutzerFeld2 As String = ""
    Private m_sBenutzerFeld3 As String = ""
    Private m_sBenutzerFeld4 As String = ""
    Private m_sBenutzerFeld5 As String = ""
    Private m_sUmsatzSteuerID As String = ""
    ''' <summary>
    ''' Has no initializer, so it starts as the Boolean default False.
    ''' </summary>
    Private m_nMwStPflicht As Boolean
    Private m_sEigeneKundenNr As String = ""
    Private m_dKreditLimit As Double = 0
    Private m_sKST As String = ""
    Private m_bMahnSperre As Boolean = False
    Private m_oBank As Banken = New Banken(m_oAdrSrv)
    Private m_sKtoNr As String = ""
    ''' <summary>
    ''' Long, unlike the Integer numbers, and starts at -1, while the account number text beside it
    ''' starts empty.
    ''' </summary>
    Private m_nKtoNrN As Long = -1
    Private m_sIBAN As String = ""
    Private m_sWaehrung As String = ""
    Private m_nAbteilungsNr As Integer = 0
    Private m_sUserErfasst As String = ""
    ''' <summary>
    ''' Every date and user audit value here is kept as a plain string, and the class neither parses
    ''' nor checks its format.
    ''' </summary>
    Private m_sDatumErfasst As String = ""
    Private m_sUserÄnderung As String = ""
    Private m_sDatumÄnderung As String = ""
    Private m_sUserLetzterZugriff As String = ""
    Private m_sDatumLetzterZugriff As String = ""
    Private m_sSyncDate As String = ""
    Private m_nSonderFaktor As Integer = -1
    Private m_dGenerellerNachlass As Double = 0
    Private m_sAusgenommeneKostenarten As String = ""
    Private m_nZahlungsKondition As Integer = -1
    ''' <summary>
    ''' Starts at fibuUnchanged, and no property in this class moves it to fibuNew or fibuChanged,
    ''' so callers must set it.
    ''' </summary>
    Private m_nFibuStatus As enuFibuStatus = enuFibuStatus.fibuUnchanged
    Private m_dLatitude As Double = 0
    Private m_dLongitude As Double = 0
    ''' <summary>
    ''' Invoice mail address, kept apart from the contact entries, so the HauptMail lookup never
    ''' returns it.
    ''' </summary>
    Private _rechnungsMail As String = ""

    ''' <summary>
    ''' Members carry explicit numbers 0 to 2, which are the values seen through Integer conversion
    ''' and COM, so renumbering them changes what those callers read and write.
    ''' </summary>
    Public Enum enuFibuStatus
        fibuUnchanged = 0
        fibuNew = 1
        fibuChanged = 2
    End Enum
#End Region

    ' #########################################
    ' NEW, ctor
    ' #########################################
#Region "New, ctor"
    ''' <summary>
    ''' Parameterless constructor, as COM creation requires. Apart from the initial entries of
    ''' Kontakt1 to Kontakt3, it runs none of the New* calls of the other constructor. The
    ''' sub-objects then have no server.
    ''' </summary>
    Public Sub New()
        Kontakt1.NewKontakt(0)
        Kontakt2.NewKontakt(0)
        Kontakt3.NewKontakt(0)
    End Sub
    ''' <summary>
    ''' Server-aware constructor: it stores the server, passes it to the eight sub-objects created
    ''' by the field initializers, and only then calls their New* methods, so those calls already
    ''' see the server.
    ''' </summary>
    Public Sub New(ByVal oAdrSrv As AddressServer)
        m_oAdrSrv = oAdrSrv

        ' Same list as the AdressServer setter, so a sub-object added to one list must be added to
        ' the other.
        m_oAnrede.AdressServer = m_oAdrSrv
        m_oBriefAnrede.AdressServer = m_oAdrSrv
        m_oOrt.AdressServer = m_oAdrSrv
        m_oOrtPstf.AdressServer = m_oAdrSrv
        m_oSelekt1.AdressServer = m_oAdrSrv
        m_oSelekt2.AdressServer = m_oAdrSrv
        m_oBank.AdressServer = m_oAdrSrv
        m_Kontakte.AdressServer = m_oAdrSrv

        ' Kontakt1 to Kontakt3 get a first entry through NewKontakt(0) as in the parameterless
        ' constructor, so the Haupt* getters can read their entry at index 0.
        Kontakt1.NewKontakt(0)
        Kontakt2.NewKontakt(0)
        Kontakt3.NewKontakt(0)

        Anrede.NewAnrede()
        Briefanrede.NewBriefAnrede()
        Ort.NewOrt()
        OrtPstf.NewOrt()
        Bank.NewBank()

        ' The two select objects are told apart only by the enuSelektIndex value passed here.
        Selekt1.NewSelekt(Selekts.enuSelektIndex.Selekt1)
        Selekt2.NewSelekt(Selekts.enuSelektIndex.Selekt2)

        ' The general contact list is started with NewKontakt(-1), an argument different from the
        ' 0 used for Kontakt1 to Kontakt3.
        Me.Kontakte.NewKontakt(-1)
    End Sub
#End Region

    ' #########################################
    ' Eigenschaften setzen / holen
    ' #########################################
#Region "Eigenschaften setzen / holen"

    ''' <summary>
    ''' Setting the server passes it down to the eight sub-objects held in their fields at that
    ''' moment. A sub-object replaced through its own setter afterwards gets no server, so assign
    ''' replacements first and the server last.
    ''' </summary>
    Property AdressServer() As AddressServer
        Get
            Return m_oAdrSrv
        End Get
        Set(ByVal Value As AddressServer)
            m_oAdrSrv = Value
            m_oAnrede.AdressServer = m_oAdrSrv
            m_oBriefAnrede.AdressServer = m_oAdrSrv
            m_oOrt.AdressServer = m_oAdrSrv
            m_oOrtPstf.AdressServer = m_oAdrSrv
            m_oSelekt1.AdressServer = m_oAdrSrv
            m_oSelekt2.AdressServer = m_oAdrSrv
            m_oBank.AdressServer = m_oAdrSrv
            m_Kontakte.AdressServer = m_oAdrSrv
        End Set
    End Property

    ''' <summary>
    ''' Plain flag with no side effects; nothing else in this class reads it.
    ''' </summary>
    Public Property Changed() As Boolean
        Get
            Changed = m_bChanged
        End Get
        Set(ByVal Value As Boolean)
            m_bChanged = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins the alpha and numeric parts with no separator, e.g. alpha "K" and numeric 42 give
    ''' "K42", and alpha "" with numeric -1 gives "-1".
    ''' </summary>
    Public ReadOnly Property AddressNumberCombined() As String
        Get
            AddressNumberCombined = m_sAdrNrA & m_nAdrNrN.ToString
        End Get
    End Property
    Public Property AddressNumberAlpha() As String
        Get
            AddressNumberAlpha = m_sAdrNrA
        End Get
        Set(ByVal Value As String)
            m_sAdrNrA = Value
        End Set
    End Property
    Public Property AddressNumberNumeric() As Integer
        Get
            AddressNumberNumeric = m_nAdrNrN
        End Get
        Set(ByVal Value As Integer)
            m_nAdrNrN = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter stores the given object as it is and passes no server to it, unlike AdressServer.
    ''' </summary>
    Public Property Anrede() As Anreden
        Get
            Anrede = m_oAnrede
        End Get
        Set(ByVal Value As Anreden)
            m_oAnrede = Value
        End Set
    End Property
    Public Property Vorname() As String
        Get
            Vorname = m_sVorname
        End Get
        Set(ByVal Value As String)
            m_sVorname = Value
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
    Public Property Zusatz() As String
        Get
            Zusatz = m_sZusatz
        End Get
        Set(ByVal Value As String)
            m_sZusatz = Value
        End Set
    End Property

    Public Property Strasse() As String
        Get
            Strasse = m_sStrasse
        End Get
        Set(ByVal Value As String)
            m_sStrasse = Value
        End Set
    End Property
    Public Property StrassePstf() As String
        Get
            StrassePstf = m_sStrassePstf
        End Get
        Set(ByVal Value As String)
            m_sStrassePstf = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live Orte instance, so callers change this address's place in place; the setter
    ''' swaps the instance without giving it a server.
    ''' </summary>
    Public Property Ort() As Orte
        Get
            Ort = m_oOrt
        End Get
        Set(ByVal Value As Orte)
            m_oOrt = Value
        End Set
    End Property
    Public Property OrtPstf() As Orte
        Get
            OrtPstf = m_oOrtPstf
        End Get
        Set(ByVal Value As Orte)
            m_oOrtPstf = Value
        End Set
    End Property


    Public Property DebitKreditNr() As Integer
        Get
            DebitKreditNr = m_lDebitKreditNr
        End Get
        Set(ByVal Value As Integer)
            m_lDebitKreditNr = Value
        End Set
    End Property
    Public Property Selekt1() As Selekts
        Get
            Selekt1 = m_oSelekt1
        End Get
        Set(ByVal Value As Selekts)
            m_oSelekt1 = Value
        End Set
    End Property
    Public Property Selekt2() As Selekts
        Get
            Selekt2 = m_oSelekt2
        End Get
        Set(ByVal Value As Selekts)
            m_oSelekt2 = Value
        End Set
    End Property
    Public Property SperrVermerkText() As String
        Get
            SperrVermerkText = m_sSperrVermerkText
        End Get
        Set(ByVal Value As String)
            m_sSperrVermerkText = Value
        End Set
    End Property
    Public Property SperrVermerk() As Integer
        Get
            SperrVermerk = m_nSperrVermerk
        End Get
        Set(ByVal Value As Integer)
            m_nSperrVermerk = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored note exactly as held, RTF markup included, while Hinweis below reads the
    ''' same field.
    ''' </summary>
    Public Property HinweisRtf() As String
        Get
            HinweisRtf = m_sHinweis
        End Get
        Set(ByVal Value As String)
            m_sHinweis = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads as plain text: a value whose first five characters, lower-cased, equal "{\rtf" is
    ''' converted, and any other value is returned unchanged.
    ''' </summary>
    Public Property Hinweis() As String
        Get
            ' Left returns fewer characters for short strings, so notes shorter than five
            ' characters just fail the test and are returned as they are.
            If Left(m_sHinweis, 5).ToLower = "{\rtf" Then
                Dim sText As String = ""
                ' Every RTF read creates and disposes a frmConvertRtf through Using, so repeated
                ' reads of an RTF note repeat the conversion each time.
                Using oConv As New frmConvertRtf
                    sText = oConv.ConvertRtf(m_sHinweis)
                End Using
                Return sText
            Else
                Return m_sHinweis
            End If
        End Get
        Set(ByVal value As String)
            ' Writes the same field as HinweisRtf, so plain text set here replaces any stored RTF,
            ' and a later HinweisRtf read returns that text.
            m_sHinweis = value
        End Set
    End Property
    Public Property InfoText() As String
        Get
            InfoText = m_sInfoText
        End Get
        Set(ByVal Value As String)
            m_sInfoText = Value
        End Set
    End Property
    Public Property AdressArt() As Integer
        Get
            AdressArt = m_nAdressArt
        End Get
        Set(ByVal Value As Integer)
            m_nAdressArt = Value
        End Set
    End Property

    Public Property Briefanrede() As BriefAnreden
        Get
            Briefanrede = m_oBriefAnrede
        End Get
        Set(ByVal Value As BriefAnreden)
            m_oBriefAnrede = Value
        End Set
    End Property

    ''' <summary>
    ''' General contact list scanned by the Haupt* getters when none of Kontakt1 to Kontakt3
    ''' matches; the setter replaces it without giving it a server.
    ''' </summary>
    Public Property Kontakte() As Kontakte
        Get
            Kontakte = m_Kontakte
        End Get
        Set(ByVal value As Kontakte)
            m_Kontakte = value
        End Set
    End Property

    ''' <summary>
    ''' One of three fixed contact slots checked in order 1, 2, 3 by the Haupt* getters before the
    ''' general list.
    ''' </summary>
    Public Property Kontakt1() As Kontakte
        Get
            Kontakt1 = m_oKontak1
        End Get
        Set(ByVal Value As Kontakte)
            m_oKontak1 = Value
        End Set
    End Property
    Public Property Kontakt2() As Kontakte
        Get
            Kontakt2 = m_oKontak2
        End Get
        Set(ByVal Value As Kontakte)
            m_oKontak2 = Value
        End Set
    End Property
    Public Property Kontakt3() As Kontakte
        Get
            Kontakt3 = m_oKontak3
        End Get
        Set(ByVal Value As Kontakte)
            m_oKontak3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Derives the main phone on each read. Each slot Kontakt1 to Kontakt3 is taken when it is not
    ''' Nothing, its entry 0 has KontaktID above -1 and is of kind Telefon. Otherwise the first
    ''' Telefon in Kontakte is wrapped in a new object, and failing that a new object with one entry
    ''' from NewKontakt(0). Example: Kontakt1 holds Mail with ID 5, Kontakt2 has ID -1, Kontakt3
    ''' holds Fax, and Kontakte is [Fax, Telefon], so the result wraps Kontakte item 1.
    ''' </summary>
    Public ReadOnly Property HauptTelefon As Kontakte
        Get
            ' Reset on every read, so no earlier result is cached. The new object comes from the
            ' parameterless constructor and is given no server.
            m_oHauptTelefon = New Kontakte
            If Not Kontakt1 Is Nothing Then
                ' An ID of -1 or below makes the slot be skipped even when its kind matches.
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Telefon Then
                        ' Returns the slot object itself, so changes made through the result
                        ' change Kontakt1 directly.
                        m_oHauptTelefon = Kontakt1
                        Return m_oHauptTelefon
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Telefon Then
                        m_oHauptTelefon = Kontakt2
                        Return m_oHauptTelefon
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Telefon Then
                        m_oHauptTelefon = Kontakt3
                        Return m_oHauptTelefon
                    End If
                End If
            End If
            ' The list scan does not check KontaktID, unlike the slot checks above, and the first
            ' match by index wins.
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Telefon Then
                        ' The wrapper first gets an entry through NewKontakt(0), which Item(0)
                        ' then replaces with the found entry.
                        m_oHauptTelefon.NewKontakt(0)
                        m_oHauptTelefon.Item(0) = Kontakte.Item(i)
                        Return m_oHauptTelefon
                    End If
                Next i
            End If
            ' No match anywhere still returns an object with one new entry, so callers always get
            ' a result they can index at 0.
            m_oHauptTelefon.NewKontakt(0)
            Return m_oHauptTelefon
        End Get
    End Property
    ''' <summary>
    ''' Same order and rules as HauptTelefon, for kind Fax: slots 1 to 3 returned by reference when
    ''' their entry 0 has ID above -1, then the first Fax in Kontakte wrapped, else a new entry.
    ''' </summary>
    Public ReadOnly Property HauptFax As Kontakte
        Get
            m_oHauptFax = New Kontakte
            If Not Kontakt1 Is Nothing Then
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Fax Then
                        m_oHauptFax = Kontakt1
                        Return m_oHauptFax
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Fax Then
                        m_oHauptFax = Kontakt2
                        Return m_oHauptFax
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Fax Then
                        m_oHauptFax = Kontakt3
                        Return m_oHauptFax
                    End If
                End If
            End If
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Fax Then
                        m_oHauptFax.NewKontakt(0)
                        m_oHauptFax.Item(0) = Kontakte.Item(i)
                        Return m_oHauptFax
                    End If
                Next i
            End If
            m_oHauptFax.NewKontakt(0)
            Return m_oHauptFax
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as HauptTelefon for kind Mail; the returned object may be one of Kontakt1 to
    ''' Kontakt3 itself, so editing it edits that slot.
    ''' </summary>
    Public ReadOnly Property HauptMail As Kontakte
        Get
            m_oHauptMail = New Kontakte
            If Not Kontakt1 Is Nothing Then
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Mail Then
                        m_oHauptMail = Kontakt1
                        Return m_oHauptMail
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Mail Then
                        m_oHauptMail = Kontakt2
                        Return m_oHauptMail
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Mail Then
                        m_oHauptMail = Kontakt3
                        Return m_oHauptMail
                    End If
                End If
            End If
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Mail Then
                        m_oHauptMail.NewKontakt(0)
                        m_oHauptMail.Item(0) = Kontakte.Item(i)
                        Return m_oHauptMail
                    End If
                Next i
            End If
            m_oHauptMail.NewKontakt(0)
            Return m_oHauptMail
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as HauptTelefon for kind Internet, rebuilt from scratch on each read.
    ''' </summary>
    Public ReadOnly Property HauptInternet As Kontakte
        Get
            m_oHauptInternet = New Kontakte
            If Not Kontakt1 Is Nothing Then
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Internet Then
                        m_oHauptInternet = Kontakt1
                        Return m_oHauptInternet
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Internet Then
                        m_oHauptInternet = Kontakt2
                        Return m_oHauptInternet
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Internet Then
                        m_oHauptInternet = Kontakt3
                        Return m_oHauptInternet
                    End If
                End If
            End If
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Internet Then
                        m_oHauptInternet.NewKontakt(0)
                        m_oHauptInternet.Item(0) = Kontakte.Item(i)
                        Return m_oHauptInternet
                    End If
                Next i
            End If
            m_oHauptInternet.NewKontakt(0)
            Return m_oHauptInternet
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as HauptTelefon for kind Mobil; a slot whose entry 0 has ID -1 is skipped even
    ''' if its kind is Mobil.
    ''' </summary>
    Public ReadOnly Property HauptMobil As Kontakte
        Get
            m_oHauptMobil = New Kontakte
            If Not Kontakt1 Is Nothing Then
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Mobil Then
                        m_oHauptMobil = Kontakt1
                        Return m_oHauptMobil
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Mobil Then
                        m_oHauptMobil = Kontakt2
                        Return m_oHauptMobil
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Mobil Then
                        m_oHauptMobil = Kontakt3
                        Return m_oHauptMobil
                    End If
                End If
            End If
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Mobil Then
                        m_oHauptMobil.NewKontakt(0)
                        m_oHauptMobil.Item(0) = Kontakte.Item(i)
                        Return m_oHauptMobil
                    End If
                Next i
            End If
            m_oHauptMobil.NewKontakt(0)
            Return m_oHauptMobil
        End Get
    End Property
    ''' <summary>
    ''' Same lookup as HauptTelefon for kind Info, ending in a new entry when neither the slots nor
    ''' the list match.
    ''' </summary>
    Public ReadOnly Property HauptInfo As Kontakte
        Get
            m_oHauptInfo = New Kontakte
            If Not Kontakt1 Is Nothing Then
                If Kontakt1(0).KontaktID > -1 Then
                    If Kontakt1(0).KontaktArt = enuKontaktArt.Info Then
                        m_oHauptInfo = Kontakt1
                        Return m_oHauptInfo
                    End If
                End If
            End If
            If Not Kontakt2 Is Nothing Then
                If Kontakt2(0).KontaktID > -1 Then
                    If Kontakt2(0).KontaktArt = enuKontaktArt.Info Then
                        m_oHauptInfo = Kontakt2
                        Return m_oHauptInfo
                    End If
                End If
            End If
            If Not Kontakt3 Is Nothing Then
                If Kontakt3(0).KontaktID > -1 Then
                    If Kontakt3(0).KontaktArt = enuKontaktArt.Info Then
                        m_oHauptInfo = Kontakt3
                        Return m_oHauptInfo
                    End If
                End If
            End If
            If Not Me.Kontakte Is Nothing Then
                For i As Integer = 0 To Kontakte.Count - 1
                    If Kontakte(i).KontaktArt = enuKontaktArt.Info Then
                        m_oHauptInfo.NewKontakt(0)
                        m_oHauptInfo.Item(0) = Kontakte.Item(i)
                        Return m_oHauptInfo
                    End If
                Next i
            End If

            m_oHauptInfo.NewKontakt(0)
            Return m_oHauptInfo
        End Get
    End Property
    ''' <summary>
    ''' The five free user fields are plain strings with no checks, each starting empty.
    ''' </summary>
    Public Property BenutzerFeld1() As String
        Get
            BenutzerFeld1 = m_sBenutzerFeld1
        End Get
        Set(ByVal Value As String)
            m_sBenutzerFeld1 = Value
        End Set
    End Property
    Public Property BenutzerFeld2() As String
        Get
            BenutzerFeld2 = m_sBenutzerFeld2
        End Get
        Set(ByVal Value As String)
            m_sBenutzerFeld2 = Value
        End Set
    End Property
    Public Property BenutzerFeld3() As String
        Get
            BenutzerFeld3 = m_sBenutzerFeld3
        End Get
        Set(ByVal Value As String)
            m_sBenutzerFeld3 = Value
        End Set
    End Property
    Public Property BenutzerFeld4() As String
        Get
            BenutzerFeld4 = m_sBenutzerFeld4
        End Get
        Set(ByVal Value As String)
            m_sBenutzerFeld4 = Value
        End Set
    End Property
    Public Property BenutzerFeld5() As String
        Get
            BenutzerFeld5 = m_sBenutzerFeld5
        End Get
        Set(ByVal Value As String)
            m_sBenutzerFeld5 = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; the class checks neither its format nor whether it agrees with MwStPflicht.
    ''' </summary>
    Public Property UmsatzSteuerID() As String
        Get
            UmsatzSteuerID = m_sUmsatzSteuerID
        End Get
        Set(ByVal Value As String)
            m_sUmsatzSteuerID = Value
        End Set
    End Property
    Public Property MwStPflicht() As Boolean
        Get
            MwStPflicht = m_nMwStPflicht
        End Get
        Set(ByVal Value As Boolean)
            m_nMwStPflicht = Value
        End Set
    End Property

    Public Property EigeneKundenNr() As String
        Get
            EigeneKundenNr = m_sEigeneKundenNr
        End Get
        Set(ByVal Value As String)
            m_sEigeneKundenNr = Value
        End Set
    End Property
    ''' <summary>
    ''' Double with no range check, so negative values are accepted as given.
    ''' </summary>
    Public Property KreditLimit() As Double
        Get
            KreditLimit = m_dKreditLimit
        End Get
        Set(ByVal Value As Double)
            m_dKreditLimit = Value
        End Set
    End Property
    Public Property KST() As String
        Get
            KST = m_sKST
        End Get
        Set(ByVal Value As String)
            m_sKST = Value
        End Set
    End Property
    Public Property MahnSperre() As Boolean
        Get
            MahnSperre = m_bMahnSperre
        End Get
        Set(ByVal Value As Boolean)
            m_bMahnSperre = Value
        End Set
    End Property

    ''' <summary>
    ''' Bank sub-object, created with the other lookups and passed the server by the constructor and
    ''' AdressServer; a replacement set here gets no server until AdressServer is set again.
    ''' </summary>
    Public Property Bank() As Banken
        Get
            Bank = m_oBank
        End Get
        Set(ByVal Value As Banken)
            m_oBank = Value
        End Set
    End Property


    Public Property KtoNr() As String
        Get
            KtoNr = m_sKtoNr
        End Get
        Set(ByVal Value As String)
            m_sKtoNr = Value
        End Set
    End Property
    ''' <summary>
    ''' Numeric account number kept apart from the KtoNr text; the class keeps the two values
    ''' independent and never syncs them.
    ''' </summary>
    Public Property KtoNrN() As Long
        Get
            KtoNrN = m_nKtoNrN
        End Get
        Set(ByVal Value As Long)
            m_nKtoNrN = Value
        End Set
    End Property
    Public Property IBAN() As String
        Get
            IBAN = m_sIBAN
        End Get
        Set(ByVal Value As String)
            m_sIBAN = Value
        End Set
    End Property
    Public Property Waehrung() As String
        Get
            Waehrung = m_sWaehrung
        End Get
        Set(ByVal Value As String)
            m_sWaehrung = Value
        End Set
    End Property
    Public Property AbteilungsNr() As Integer
        Get
            AbteilungsNr = m_nAbteilungsNr
        End Get
        Set(ByVal Value As Integer)
            m_nAbteilungsNr = Value
        End Set
    End Property
    Public Property UserErfasst() As String
        Get
            UserErfasst = m_sUserErfasst
        End Get
        Set(ByVal Value As String)
            m_sUserErfasst = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as a string, so any date format written here is returned unchanged.
    ''' </summary>
    Public Property DatumErfasst() As String
        Get
            DatumErfasst = m_sDatumErfasst
        End Get
        Set(ByVal Value As String)
            m_sDatumErfasst = Value
        End Set
    End Property
    Public Property UserÄnderung() As String
        Get
            UserÄnderung = m_sUserÄnderung
        End Get
        Set(ByVal Value As String)
            m_sUserÄnderung = Value
        End Set
    End Property
    Public Property DatumÄnderung() As String
        Get
            DatumÄnderung = m_sDatumÄnderung
        End Get
        Set(ByVal Value As String)
            m_sDatumÄnderung = Value
        End Set
    End Property
    Public Property UserLetzterZugriff() As String
        Get
            UserLetzterZugriff = m_sUserLetzterZugriff
        End Get
        Set(ByVal Value As String)
            m_sUserLetzterZugriff = Value
        End Set
    End Property
    Public Property DatumLetzterZugriff() As String
        Get
            DatumLetzterZugriff = m_sDatumLetzterZugriff
        End Get
        Set(ByVal Value As String)
            m_sDatumLetzterZugriff = Value
        End Set
    End Property
    Public Property SyncDate() As String
        Get
            SyncDate = m_sSyncDate
        End Get
        Set(ByVal Value As String)
            m_sSyncDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at -1, like ZahlungsKondition and AdressArt, while the other Integer values start at
    ''' 0.
    ''' </summary>
    Public Property SonderFaktor() As Integer
        Get
            SonderFaktor = m_nSonderFaktor
        End Get
        Set(ByVal Value As Integer)
            m_nSonderFaktor = Value
        End Set
    End Property
    Public Property GenerellerNachlass() As Double
        Get
            GenerellerNachlass = m_dGenerellerNachlass
        End Get
        Set(ByVal Value As Double)
            m_dGenerellerNachlass = Value
        End Set
    End Property
    Public Property AusgenommeneKostenarten() As String
        Get
            AusgenommeneKostenarten = m_sAusgenommeneKostenarten
        End Get
        Set(ByVal Value As String)
            m_sAusgenommeneKostenarten = Value
        End Set
    End Property
    Public Property ZahlungsKondition() As Integer
        Get
            ZahlungsKondition = m_nZahlungsKondition
        End Get
        Set(ByVal Value As Integer)
            m_nZahlungsKondition = Value
        End Set
    End Property
    ''' <summary>
    ''' Only changes when a caller sets it; assigning other properties does not mark the record as
    ''' fibuNew or fibuChanged.
    ''' </summary>
    Public Property FibuStatus() As enuFibuStatus
        Get
            FibuStatus = m_nFibuStatus
        End Get
        Set(ByVal Value As enuFibuStatus)
            m_nFibuStatus = Value
        End Set
    End Property
    ''' <summary>
    ''' Set is declared before Get here, which does not matter in VB; the value starts at 0 and is
    ''' not range-checked.
    ''' </summary>
    Public Property Latitude As Double
        Set(ByVal Value As Double)
            m_dLatitude = Value
        End Set
        Get
            Return m_dLatitude
        End Get
    End Property
    Public Property Longitude As Double
        Set(ByVal Value As Double)
            m_dLongitude = Value
        End Set
        Get
            Return m_dLongitude
        End Get
    End Property

    ''' <summary>
    ''' Kept as given with no format check; this value is separate from the contact entries read by
    ''' HauptMail.
    ''' </summary>
    Public Property RechnungsMail() As String
        Get
            Return _rechnungsMail
        End Get
        Set(ByVal value As String)
            _rechnungsMail = value
        End Set
    End Property

#End Region

End Class
