' Keeps an in-memory list of Adresse records, exposed to COM, and writes single addresses through
' the SQL layer of the AddressServer given to the constructor or to AdressServer. Save is the full
' entry point: AddressSave turns each lookup text (salutation, letter salutation, places,
' selections, bank) into a database ID, then adds or updates the address and rewrites its
' contacts. Add and Update write the main address row, then the general address fields through
' their helpers, and only after that change the list. Add, Update and the three single-field
' updates share one connection on the server: if it is already open they leave it as found,
' otherwise they open it and close and clear it in Finally.
Option Explicit On

Imports System.Windows.Forms
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETDBConnect

<Serializable()> _
<ComClass(Adressen.ClassId, Adressen.InterfaceId, Adressen.EventsId)> _
Partial Public Class Adressen

#Region "COM-GUIDs"
    ''' <summary>
    ''' These three GUIDs, passed to the ComClass attribute, fix the COM identity of the class, its
    ''' interface and its event interface; changing any of them breaks COM clients registered
    ''' against the current values.
    ''' </summary>
    Public Const ClassId As String = "3D069D5F-5225-4c60-A31D-521D495CEA4C"
    Public Const InterfaceId As String = "EF2FEAD3-7B50-4eeb-BDEF-27B46A8670F1"
    Public Const EventsId As String = "54DC63C3-5FD1-46c8-BD03-2434E6B4BC88"
#End Region

#Region "Locale Members Adresse"
    ''' <summary>
    ''' Backing array of the list, resized with ReDim Preserve so that after NewAdresse or Add its
    ''' upper bound is m_nCount - 1; Item indexes it directly and does not compare with m_nCount.
    ''' </summary>
    Private m_Adressen() As Adresse
    Private _currentIndex As Integer = -1
    ''' <summary>
    ''' Supplies the SQL connection, file paths, settings and log file for every database method,
    ''' and is handed to each Adresse and lookup collection created here; it stays Nothing until a
    ''' constructor or AdressServer sets it.
    ''' </summary>
    Private _addressService As AddressServer
    'Anzahl Adressen in der Liste
    Private m_nCount As Integer = 0
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Leaves the address server unset, so AdressServer has to be assigned before any method that
    ''' touches the database or creates an Adresse.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(oAdrSrv As AddressServer)
        MyBase.New()
        _addressService = oAdrSrv
    End Sub

#End Region

#Region "Public Events"
    Public Event TextRechCreating As TextRechCreatingEventHandler
    Public Event TextRechCreated As TextRechCreatedEventHandler
#End Region

#Region "Public Properties Adresse"

    Public Property AdressServer As AddressServer
        Get
            Return _addressService
        End Get
        Set(ByVal oAdrSrv As AddressServer)
            _addressService = oAdrSrv
        End Set
    End Property
    ' Anzahl der Elemente (Set nicht möglich)
    ' ========================================
    Public ReadOnly Property Count() As Integer
        Get
            Return m_nCount
        End Get
    End Property

    ' Liefert das Element am angegebenen Index
    ' ========================================
    Default Public Property Item(ByVal nIndex As Integer) As Adresse
        Get
            ' Any index up to the array's upper bound is accepted; a larger one raises
            ' IndexOutOfRangeException, and before the first NewAdresse or Add the array is
            ' Nothing, so access raises NullReferenceException.
            Return m_Adressen(nIndex)
        End Get

        Set(ByVal Value As Adresse)
            m_Adressen(nIndex) = Value
        End Set
    End Property

#End Region

#Region "Public Methods Adresse"
    ''' <summary>
    ''' Resets the list to one blank address. ReDim Preserve keeps element 0 if the array already
    ''' had one, so NewAdresse(0) clears that existing object in place instead of replacing it; any
    ''' reference taken earlier through Item(0) sees the cleared fields, while elements beyond index
    ''' 0 are dropped.
    ''' </summary>
    Public Sub NewAdresse()
        ' Liste auf ein Element setzen
        ' ===========================================
        ReDim Preserve m_Adressen(0)
        ' Neue Funktionskopie aufsetzen
        ' =============================
        NewAdresse(0)
        ' Anzahl der "gefüllten Felder"
        ' in der Liste auf 1 setzen
        ' =============================
        m_nCount = 1
    End Sub
    ''' <summary>
    ''' Puts one slot into the blank state: -1 marks numbers, IDs and choices as unassigned and
    ''' empty strings mark unset text, which are the values AddressSave and Add test for later.
    ''' </summary>
    Private Sub NewAdresse(ByVal nIndex As Integer)

        ' Kontrolle, Initialisierung nur bei Bedarf
        ' =========================================
        If m_Adressen(nIndex) Is Nothing Then
            ' A new object is created only for an empty slot and gets the list's address server;
            ' an existing object is reused.
            m_Adressen(nIndex) = New Adresse(_addressService)
        End If

        With m_Adressen(nIndex)
            .Changed = False
            .AdressArt = -1

            .AddressNumberAlpha = ""
            ' A numeric address number of -1 is what Add and AddressSave treat as "no number yet",
            ' so a new number is requested on saving.
            .AddressNumberNumeric = -1


            .Name = ""
            .Vorname = ""
            .Zusatz = ""
            .Strasse = ""
            .StrassePstf = ""

            .DebitKreditNr = 0
            .EigeneKundenNr = ""
            .HinweisRtf = ""
            .InfoText = ""

            ' The sub-collections are reset through their own New methods rather than replaced, so
            ' they must already exist on the Adresse.
            .Kontakt1.NewKontakt(0)
            .Kontakt2.NewKontakt(0)
            .Kontakt3.NewKontakt(0)

            .Anrede.NewAnrede()
            .Briefanrede.NewBriefAnrede()
            .Ort.NewOrt()
            .OrtPstf.NewOrt()
            .Bank.NewBank()

            .KtoNr = ""
            .KtoNrN = -1

            ' Each selection list is reset with its own index, keeping Selekt1 and Selekt2 bound
            ' to the first and second selection.
            .Selekt1.NewSelekt(Selekts.enuSelektIndex.Selekt1)
            .Selekt2.NewSelekt(Selekts.enuSelektIndex.Selekt2)

            .Kontakte.NewKontakt(-1)

            .GenerellerNachlass = 0
            .AusgenommeneKostenarten = ""
            .KreditLimit = 0
            .KST = ""
            .KtoNr = ""
            .KtoNrN = -1
            .IBAN = ""
            .MahnSperre = False
            .MwStPflicht = True
            .SonderFaktor = -1
            .SperrVermerk = 0
            .SperrVermerkText = ""
            .ZahlungsKondition = -1
            .UmsatzSteuerID = ""
            .Waehrung = ""

            .AbteilungsNr = 0

            .BenutzerFeld1 = ""
            .BenutzerFeld2 = ""
            .BenutzerFeld3 = ""
            .BenutzerFeld4 = ""
            .BenutzerFeld5 = ""
            .DatumErfasst = ""
            .UserErfasst = ""
            .DatumÄnderung = ""
            .UserÄnderung = ""
            .DatumLetzterZugriff = ""
            .UserLetzterZugriff = ""
            .SyncDate = ""
        End With

    End Sub
    ''' <summary>
    ''' Inserts a new address and, once all database writes succeeded, appends it to the list.
    ''' Returns False at the first failed step; exceptions are not caught here and reach the caller
    ''' after Finally has run. The letter salutation is recomputed first, so the stored BriefAnrede
    ''' is derived from BriefAnredeRaw and the address as they are at this moment.
    ''' </summary>
    Public Function Add(ByVal oNewAdresse As Adresse, ByVal nRange As enuAddressSave, ByVal bTextRech As Boolean) As Boolean
        Dim bDbOpen As Boolean

        Try
            ' Name BriefAnrede übernehmen
            ' ===========================
            oNewAdresse.Briefanrede.Item(0).BriefAnrede = ReplaceBriefAnredeShortCut(oNewAdresse.Briefanrede.Item(0).BriefAnredeRaw, oNewAdresse)

            ' Datenbank ist geöffnet?
            ' =======================
            If _addressService.SQL.dbAdressen Is Nothing Then

                ' Versuch den Kontakt zu öffnen
                ' =============================
                If Not _addressService.SQL.dbOpenAdress() Then
                    ' Nothing was opened, yet Finally still runs and clears the connection fields.
                    Return False
                End If
            Else
                ' True means the caller already owns an open connection, so Finally leaves the
                ' connection and its recordsets alone.
                bDbOpen = True
            End If

            'Neue AdresseNr N ermitteln
            ' ==========================
            If oNewAdresse.AddressNumberNumeric = -1 Then
                ' Asks the database for the next numeric number for the given AddressNumberAlpha;
                ' the result is read from rsNewAdrNrN.
                If Not _addressService.SQL.QueryAdrNrNNext(oNewAdresse.AddressNumberAlpha) Then
                    Return False
                Else
                    ' A result of 0 is mapped to 1, so numbering starts at 1; any other value,
                    ' e.g. 57, is used as it is.
                    If CInt(_addressService.SQL.rsNewAdrNrN.Field("NewAdrNrN")) = 0 Then
                        oNewAdresse.AddressNumberNumeric = 1
                    Else
                        oNewAdresse.AddressNumberNumeric = CInt(_addressService.SQL.rsNewAdrNrN.Field("NewAdrNrN"))
                    End If
                End If
            End If

            ' Also runs for a number the caller supplied, so a number already taken is moved on to
            ' the next free one instead of overwriting a stored address; e.g. 57 found in the
            ' database becomes 58 and is queried again, and the loop ends only when the query for
            ' AddressNumberCombined returns no records.
            Do 'Falls im Duplikat die AdrNrN bereits existiert, dann wird AdrNrN um 1 erhöht und nochmals geprüft
                If Not _addressService.SQL.QueryAdresse(oNewAdresse.AddressNumberCombined, enuAddressRange.AdrNrGesOnly) Then
                    Return False
                Else
                    ' The Loop While condition reads RecordCount again from the same recordset, so
                    ' a pass that incremented the number always runs once more.
                    If _addressService.SQL.rsAdresse.RecordCount > 0 Then
                        oNewAdresse.AddressNumberNumeric += 1
                    End If
                End If
            Loop While (_addressService.SQL.rsAdresse.RecordCount <> 0)

            ' The number recordset is dropped only when this method opened the connection; on a
            ' caller-owned connection it stays set.
            If Not bDbOpen Then _addressService.SQL.rsNewAdrNrN = Nothing

            ' The two inserts each follow their own query on the final number with the
            ' AddressInsertUpdate range; keep these query-and-insert pairs together and in this
            ' order when changing the write sequence.
            If Not _addressService.SQL.QueryAdresse(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            If Not _addressService.SQL.InsertAdresseNew(oNewAdresse) Then
                Return False
            End If

            'Adresse von oNewAdresse:
            If Not _addressService.SQL.QueryAdresse(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            If Not _addressService.SQL.InsertAdresse(oNewAdresse) Then
                Return False
            End If
            ' Writes the general address fields, which may switch the connection to the base-data
            ' database; see AddAllgemeineAdressfelder.
            If Not AddAllgemeineAdressfelder(oNewAdresse) Then
                Return False
            End If

            ' Anzahl der "Felder" in der Liste um 1 erweitern
            ' ===============================================
            ReDim Preserve m_Adressen(m_nCount)
            'Zum Adressen array hinzufügen
            m_Adressen(m_nCount) = oNewAdresse

            ' The list grows only after every database write above succeeded; e.g. with Count 3
            ' the array was resized to upper bound 3, the address stored at index 3, and Count
            ' becomes 4.
            m_nCount += 1

            ' A failed text search makes Add return False even though the address is already in
            ' the database and in the list.
            If bTextRech Then
                If Not TextRecherche(oNewAdresse) Then
                    Return False
                End If
            End If
            Return True
        Finally
            ' Runs on every exit, including the early Return False paths and exceptions; rsAdresse
            ' and the connection are closed and cleared only when this method opened the
            ' connection itself.
            If Not bDbOpen Then
                With _addressService.SQL
                    .rsAdresse = Nothing

                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the new address a second time for the general address fields, and returns True
    ''' without touching the database when the server does not use them. When the address and
    ''' base-data databases have different paths it works on the base-data connection, otherwise on
    ''' the address connection in the same way as Add.
    ''' </summary>
    Private Function AddAllgemeineAdressfelder(oNewAdresse As Adresse) As Boolean
        Dim bDbOpen As Boolean
        Dim bReopenAdress As Boolean

        If Not _addressService.AllgemeineAdressFelderVerwenden Then Return True

        Try
            ' In this branch bDbOpen stays False, so the Finally block always closes
            ' and clears dbAdressen; a connection the caller had open is opened again.
            If _addressService.oFilePath.GetDBPfad(DBArten.dbAdr) <> _addressService.oFilePath.GetDBPfad(DBArten.dbGrund) Then
                ' The address connection the caller had open is closed here and flagged, so
                ' Finally can open it again after the base-data write.
                If Not _addressService.SQL.dbAdressen Is Nothing Then
                    bReopenAdress = True
                    _addressService.SQL.dbAdressen.CloseDatabase()
                End If
                If Not _addressService.SQL.dbOpenGrunddaten() Then Return False
            Else
                ' Datenbank ist geöffnet?
                ' =======================
                If _addressService.SQL.dbAdressen Is Nothing Then

                    ' Versuch den Kontakt zu öffnen
                    ' =============================
                    If Not _addressService.SQL.dbOpenAdress() Then
                        Return False
                    End If
                Else
                    bDbOpen = True
                End If
            End If

            'Adresse von oNewAdresse:
            If Not _addressService.SQL.QueryAdresseAllgemeineAdressfelder(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            ' Same query-and-insert pairs as in Add, with the queries made through
            ' QueryAdresseAllgemeineAdressfelder.
            If Not _addressService.SQL.InsertAdresseNew(oNewAdresse) Then
                Return False
            End If

            'Adresse von oNewAdresse:
            If Not _addressService.SQL.QueryAdresseAllgemeineAdressfelder(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            If Not _addressService.SQL.InsertAdresse(oNewAdresse) Then
                Return False
            End If

            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    .rsAdresse = Nothing

                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
            ' Runs after the connection fields were cleared above, restoring the address
            ' connection that was open on entry.
            If bReopenAdress Then _addressService.SQL.dbOpenAdress()
        End Try

    End Function

    ''' <summary>
    ''' Writes an existing address: the main row is inserted when no row is found for its number and
    ''' updated otherwise, then the general fields are updated and the matching list entry replaced.
    ''' Exceptions are not caught here; Finally still releases a connection this method opened.
    ''' </summary>
    Public Function Update(ByVal oNewAdresse As Adresse, ByVal nRange As enuAddressSave, ByVal bTextRech As Boolean) As Boolean
        Dim bDbOpen As Boolean
        Dim i As Integer

        Try
            ' Name BriefAnrede übernehmen
            ' ===========================
            oNewAdresse.Briefanrede.Item(0).BriefAnrede = ReplaceBriefAnredeShortCut(oNewAdresse.Briefanrede.Item(0).BriefAnredeRaw, oNewAdresse)

            ' Datenbank ist geöffnet?
            ' =======================
            If _addressService.SQL.dbAdressen Is Nothing Then

                ' Versuch den Kontakt zu öffnen
                ' =============================
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bDbOpen = True
            End If

            'Adresse von oNewAdresse:
            If Not _addressService.SQL.QueryAdresse(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            ' Zero records for the number means the row is missing, so Update falls back to an
            ' insert instead of failing.
            If _addressService.SQL.rsAdresse.RecordCount = 0 Then
                If Not _addressService.SQL.InsertAdresse(oNewAdresse) Then
                    Return False
                End If
            Else
                If Not _addressService.SQL.UpdateAdresse(oNewAdresse) Then
                    Return False
                End If
            End If
            ' Runs before the list is touched, so a failure here leaves the in-memory entry at its
            ' old state.
            If Not UpdateAllgemeineAdressfelder(oNewAdresse) Then
                Return False
            End If

            ' Liste durchsuchen
            ' =================
            For i = 0 To m_nCount - 1

                ' Eintrag gefunden?
                ' =================
                If m_Adressen(i).AddressNumberCombined = oNewAdresse.AddressNumberCombined Then

                    ' Inhalt des Eintrages in der Liste
                    ' auf den neuen Stand bringen
                    ' =================================
                    m_Adressen(i) = oNewAdresse

                    ' Stops at the first match, so later entries with the same number keep their
                    ' old objects; when no entry matches the list is left unchanged, since Update
                    ' never appends.
                    Exit For
                End If
            Next i

            ' As in Add, a failed text search returns False after the database and the list were
            ' already updated.
            If bTextRech Then
                If Not TextRecherche(oNewAdresse) Then
                    Return False
                End If
            End If
            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    .rsAdresse = Nothing

                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
        End Try
    End Function
    ''' <summary>
    ''' Counterpart of AddAllgemeineAdressfelder that updates instead of inserting, with the same
    ''' connection switching; it returns True at once when the general address fields are not used.
    ''' </summary>
    Public Function UpdateAllgemeineAdressfelder(oNewAdresse As Adresse) As Boolean
        Dim bDbOpen As Boolean
        Dim bReopenAdress As Boolean

        If Not _addressService.AllgemeineAdressFelderVerwenden Then Return True

        Try
            ' Different paths mean the general fields live in the base-data database: the open
            ' address connection is closed, flagged for reopening in Finally, and the base-data
            ' connection is opened.
            If _addressService.oFilePath.GetDBPfad(DBArten.dbAdr) <> _addressService.oFilePath.GetDBPfad(DBArten.dbGrund) Then
                If Not _addressService.SQL.dbAdressen Is Nothing Then
                    bReopenAdress = True
                    _addressService.SQL.dbAdressen.CloseDatabase()
                End If
                If Not _addressService.SQL.dbOpenGrunddaten() Then Return False
            Else
                ' Datenbank ist geöffnet?
                ' =======================
                If _addressService.SQL.dbAdressen Is Nothing Then

                    ' Versuch den Kontakt zu öffnen
                    ' =============================
                    If Not _addressService.SQL.dbOpenAdress() Then
                        Return False
                    End If
                Else
                    bDbOpen = True
                End If
            End If

            'Adresse von oNewAdresse:
            If Not _addressService.SQL.QueryAdresseAllgemeineAdressfelder(oNewAdresse.AddressNumberCombined, enuAddressRange.AddressInsertUpdate) Then
                Return False
            End If
            If Not _addressService.SQL.UpdateAdresse(oNewAdresse) Then
                Return False
            End If

            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    .rsAdresse = Nothing

                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
            If bReopenAdress Then _addressService.SQL.dbOpenAdress()
        End Try

    End Function

    ''' <summary>
    ''' Stores last-access user and date for the entry at nIndex, first in the database and then on
    ''' the object, so a failed write leaves the entry unchanged. nIndex must be a valid array
    ''' index; it is not compared with Count.
    ''' </summary>
    Public Function UpdateLetzterZugriff(ByVal nIndex As Integer, ByVal sUser As String, ByVal dtDate As Date) As Boolean
        Dim bDbOpen As Boolean

        Try
            ' Datenbank ist geöffnet?
            ' =======================
            If _addressService.SQL.dbAdressen Is Nothing Then

                ' Versuch den Kontakt zu öffnen
                ' =============================
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bDbOpen = True
            End If


            'Adresse von oNewAdresse
            If Not _addressService.SQL.UpdateAdressLetzterZugriff(m_Adressen(nIndex).AddressNumberCombined, sUser, dtDate) Then
                Return False
            End If

            ' The in-memory fields are set only after the database write succeeded, keeping the
            ' list in step with the stored row.
            m_Adressen(nIndex).UserLetzterZugriff = sUser
            m_Adressen(nIndex).DatumLetzterZugriff = dtDate
            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as UpdateLetzterZugriff, for the user and date of the last change.
    ''' </summary>
    Public Function UpdateLetzteAenderung(ByVal nIndex As Integer, ByVal sUser As String, ByVal dtDate As Date) As Boolean
        Dim bDbOpen As Boolean

        Try
            ' Datenbank ist geöffnet?
            ' =======================
            If _addressService.SQL.dbAdressen Is Nothing Then

                ' Versuch den Kontakt zu öffnen
                ' =============================
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bDbOpen = True
            End If


            'Adresse von oNewAdresse
            If Not _addressService.SQL.UpdateAdressAenderung(m_Adressen(nIndex).AddressNumberCombined, sUser, dtDate) Then
                Return False
            End If

            m_Adressen(nIndex).UserÄnderung = sUser
            m_Adressen(nIndex).DatumÄnderung = dtDate
            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for the sync date, which is passed on and stored as a string.
    ''' </summary>
    Public Function UpdateSyncDate(ByVal nIndex As Integer, ByVal sDate As String) As Boolean
        Dim bDbOpen As Boolean

        Try
            ' Datenbank ist geöffnet?
            ' =======================
            If _addressService.SQL.dbAdressen Is Nothing Then

                ' Versuch den Kontakt zu öffnen
                ' =============================
                If Not _addressService.SQL.dbOpenAdress() Then
                    Return False
                End If
            Else
                bDbOpen = True
            End If


            'Adresse von oNewAdresse
            If Not _addressService.SQL.UpdateAdressSyncDate(m_Adressen(nIndex).AddressNumberCombined, sDate) Then
                Return False
            End If
            m_Adressen(nIndex).SyncDate = sDate
            Return True
        Finally
            If Not bDbOpen Then
                With _addressService.SQL
                    If Not .dbAdressen Is Nothing Then
                        .dbAdressen.CloseDatabase()
                    End If
                    .dbAdressen = Nothing
                End With
            End If
        End Try
    End Function
    ' Neue Adresse speichern
    ' ======================
    Public Function Save(ByVal oNewAdresse As Adresse, ByVal nRange As enuAddressSave, ByVal bTextRech As Boolean) As Boolean
        ' Public entry point; AddressSave logs and catches exceptions, so callers see only True or
        ' False.
        Return AddressSave(oNewAdresse, nRange, bTextRech)
    End Function

    ''' <summary>
    ''' Full save in a fixed order: lookup texts are turned into IDs, the address row is added or
    ''' updated, then its contacts are deleted and written again and the main contact IDs stored.
    ''' The first failed step returns False without rolling back earlier steps; t names the current
    ''' step for the error log.
    ''' </summary>
    Private Function AddressSave(ByVal oNewAdresse As Adresse, ByVal nRange As enuAddressSave, ByVal bTextRech As Boolean) As Boolean

        ' Step label for the error log; it stays empty until the address row is written, so
        ' exceptions during the lookups are logged with an empty step.
        Dim t As String = ""
        Try

            With oNewAdresse
                Dim oAnreden As New Anreden(_addressService)
                Dim oBriefanreden As BriefAnreden
                Dim oOrte As Orte
                Dim oBanken As Banken
                Dim oSelekts As Selekts

                Dim oKontakte As Kontakte
                Dim i As Integer
                Dim nKontaktID, nKontakt1ID, nKontakt2ID, nKontakt3ID As Integer
                ' Pattern used for each lookup below: empty text gives ID -1; otherwise Exists
                ' searches the database, and when it returns -1 the entry is added and the ID
                ' returned by Add is used. E.g. a salutation not yet stored gets -1 from Exists,
                ' Add stores it and its new ID goes into AnredeID.
                With .Anrede.Item(0)
                    If .Anrede = "" Then
                        .AnredeID = -1
                    Else
                        .AnredeID = oAnreden.Exists(.Anrede, enuSearchType.SearchDatabase)
                        If .AnredeID = -1 And .Anrede <> "" Then
                            .AnredeID = oAnreden.Add(oNewAdresse.Anrede.Item(0))
                        End If
                    End If
                End With
                ' Letter salutations are matched by BriefAnredeRaw, not by the BriefAnrede text
                ' that Add and Update derive from it.
                oBriefanreden = New BriefAnreden(_addressService)
                With .Briefanrede.Item(0)
                    If .BriefAnredeRaw = "" Then
                        .BriefAnredeID = -1
                    Else
                        .BriefAnredeID = oBriefanreden.Exists(.BriefAnredeRaw, enuSearchType.SearchDatabase)
                        If .BriefAnredeID = -1 And .BriefAnredeRaw <> "" Then
                            .BriefAnredeID = oBriefanreden.Add(oNewAdresse.Briefanrede.Item(0))

                        End If
                    End If
                End With


                ' Neue Ort Speichern Strasse
                ' ======================
                oOrte = New Orte(_addressService)
                ' Street and post-office-box places share one Orte instance; Typ is set on the
                ' record before Exists and Add, and Exists is given the same type, so each place
                ' is matched only within its own type.
                With .Ort.Item(0)
                    If .Ort = "" Then
                        .OrtId = -1
                    Else
                        .Typ = Location.LocationType.Strasse
                        .OrtId = oOrte.Exists(.Land, .PLZ, .Ort, Location.LocationType.Strasse, enuSearchType.SearchDatabase)
                        If .OrtId = -1 And .Ort <> "" Then
                            .OrtId = oOrte.Add(oNewAdresse.Ort.Item(0))
                        End If
                    End If
                End With

                ' Neue Ort Speichern Postfach
                ' ======================
                With .OrtPstf.Item(0)
                    If .Ort = "" Then
                        .OrtId = -1
                    Else
                        .Typ = Location.LocationType.Postfach
                        .OrtId = oOrte.Exists(.Land, .PLZ, .Ort, Location.LocationType.Postfach, enuSearchType.SearchDatabase)
                        If .OrtId = -1 And .Ort <> "" Then
                            .OrtId = oOrte.Add(oNewAdresse.OrtPstf.Item(0))
                        End If
                    End If
                End With
                ' enuSelektIndex.Selekt1
                ' ======================
                oSelekts = New Selekts(_addressService)
                With .Selekt1.Item(0)
                    If .Selekt = "" Then
                        .SelektId = -1
                    Else
                        ' SelektIndex and the index passed to Exists are both 1 here and both 2
                        ' for Selekt2; keep them in step when changing either.
                        .SelektIndex = 1
                        .SelektId = oSelekts.Exists(.Selekt, 1, enuSearchType.SearchDatabase)
                        If .SelektId = -1 And .Selekt <> "" Then
                            .SelektId = oSelekts.Add(oNewAdresse.Selekt1.Item(0))
                        End If
                    End If
                End With
                ' enuSelektIndex.Selekt2
                ' ======================
                With .Selekt2.Item(0)
                    If .Selekt = "" Then
                        .SelektId = -1
                    Else
                        .SelektIndex = 2
                        .SelektId = oSelekts.Exists(.Selekt, 2, enuSearchType.SearchDatabase)
                        If .SelektId = -1 And .Selekt <> "" Then
                            .SelektId = oSelekts.Add(oNewAdresse.Selekt2.Item(0))
                        End If
                    End If
                End With

                oBanken = New Banken(_addressService)
                With .Bank.Item(0)
                    If .Bank = "" Then
                        .BankID = -1
                    Else
                        ' The branch depends only on the bank name, while the lookup uses BIC and
                        ' name; a bank with a BIC but no name gets BankID -1.
                        .BankID = oBanken.Exists(.BIC, .Bank, enuSearchType.SearchDatabase)
                        If .BankID = -1 And .Bank <> "" Then
                            .BankID = oBanken.Add(oNewAdresse.Bank.Item(0))
                        End If
                    End If
                End With

                ' Adresse Speichern
                ' ==================
                If .AddressNumberNumeric = -1 Then
                    'Unbekannte Adresse einfügen. Adresse existiert also noch nicht
                    If Not AddressAdd(oNewAdresse, bTextRech) Then
                        Return False
                    End If
                Else
                    ' A set number does not prove the row exists, so Exists checks the database:
                    ' e.g. an address numbered 57 with no stored row is added rather than updated.
                    If Exists(oNewAdresse.AddressNumberCombined, enuSearchType.SearchDatabase) Then
                        If Not AddressUpdate(oNewAdresse, bTextRech) Then
                            Return False
                        End If
                    Else
                        If Not AddressAdd(oNewAdresse, bTextRech) Then
                            Return False
                        End If
                    End If
                End If

                ' Contacts are replaced rather than merged: all stored contacts of the address are
                ' removed first, then each contact in Kontakte is written again.
                t = "Kontakte zur Adresse löschen"

                ' Kontakte Speichern
                ' ==================
                ' Alle Kontakte zur Adresse im Datentyp löschen
                If Not KontakteDel(.AddressNumberCombined) Then
                    Return False
                End If

                t = "Kontakte speichern"
                ' The main contact IDs are read before the loop because each Add below gives its
                ' contact a new ID, and the comparison must use the IDs from before this save.
                oKontakte = New Kontakte(_addressService)
                ' Indizes der Hauptkontakte zwischenspeichern, wichtig, wenn Kontakte zugefügt werden!
                ' =====================================================================================
                nKontakt1ID = oNewAdresse.Kontakt1.Item(0).KontaktID
                nKontakt2ID = oNewAdresse.Kontakt2.Item(0).KontaktID
                nKontakt3ID = oNewAdresse.Kontakt3.Item(0).KontaktID

                With .Kontakte
                    For i = 0 To .Count - 1

                        ' Neuen Kontakt anlegen
                        ' =====================
                        t = "Kontakt speichern"
                        nKontaktID = .Item(i).KontaktID
                        ' The old ID is kept in nKontaktID and the contact goes to Add with -1;
                        ' the ID read back from Item(i) afterwards is the one the main contacts
                        ' are remapped to.
                        .Item(i).KontaktID = -1

                        .Item(i).AdrNrGes = oNewAdresse.AddressNumberCombined

                        ' A result of -1 counts as failure and ends the save with the earlier
                        ' contacts already deleted and only those before index i written again.
                        If oKontakte.Add(.Item(i)) = -1 Then
                            Return False
                        End If

                        ' Index korrigieren
                        t = "Id der Hauptkontakte updaten"
                        ' E.g. Kontakt1 held ID 12; the contact at index 2 also had 12 and
                        ' receives 40 from Add, so Kontakt1 becomes 40. The -1 check stops a
                        ' contact without an ID from matching an empty main slot that is -1 too.
                        If (nKontaktID <> -1) And (nKontakt1ID = nKontaktID) Then
                            oNewAdresse.Kontakt1.Item(0).KontaktID = .Item(i).KontaktID
                        End If

                        If (nKontaktID <> -1) And (nKontakt2ID = nKontaktID) Then
                            oNewAdresse.Kontakt2.Item(0).KontaktID = .Item(i).KontaktID
                        End If

                        If (nKontaktID <> -1) And (nKontakt3ID = nKontaktID) Then
                            oNewAdresse.Kontakt3.Item(0).KontaktID = .Item(i).KontaktID
                        End If
                    Next
                End With
                t = "Hauptkontakte speichern"
                ' Stores the remapped main contact IDs for the address once every contact exists
                ' under its new ID.
                If Not UpdateHauptKontakte(oNewAdresse.AddressNumberCombined, oNewAdresse.Kontakt1.Item(0).KontaktID, oNewAdresse.Kontakt2.Item(0).KontaktID, oNewAdresse.Kontakt3.Item(0).KontaktID) Then
                    Return False
                End If

            End With

        Catch ex As Exception
            ' Only exceptions reach this log, with t naming the step; steps that return False
            ' above are not logged here.
            Call ErrorLog(ex, "Fehler beim Speichern der Adresse!" & vbCrLf & _
                          "Bei: '" & t & "'", enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, clsBnNETInit.LoginInfo, APP_NAME, _addressService.sLogFile)
            Return False
        End Try
        Return True
    End Function

#End Region


End Class
