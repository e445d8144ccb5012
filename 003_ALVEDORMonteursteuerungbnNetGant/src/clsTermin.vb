' Holds one appointment for technician scheduling as a COM-visible object. Most members are plain
' get/set wrappers over private fields that other code fills and reads. Four getters do real work
' and query the database on every read: oUsers reloads the user list for the current TerminID, and
' SollZeit sums target hours from project, Regie or maintenance-contract data keyed by TypNr.
' IstZeit and IstZeitAktuell add up the working time of each technician on each stored appointment
' that has the same TypNr. Typ, Art and TypNr must be set before SollZeit is read, and TerminID
' before oUsers. The setters of the three time properties ignore the value, so these figures
' cannot be assigned from outside.
Imports ALVEDOR.Basics
Imports ALVEDOR.Basics.bnNETDbConn
Imports ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv

''' <summary>
''' ComClass exposes the class to COM, using the three GUIDs below as class, interface and events
''' identifiers. COM clients registered against them depend on these exact values, so they must not
''' change while such clients exist.
''' </summary>
<ComClass(clsTermin.ClassId, clsTermin.InterfaceId, clsTermin.EventsId)> _
Public Class clsTermin

#Region "COM-GUIDs"
    Public Const ClassId As String = "87DA808B-E953-4f83-B912-B63DBB289139"
    Public Const InterfaceId As String = "0E8DB47A-57DE-4182-A7A8-8EFAE1F7F5E3"
    Public Const EventsId As String = "63DF98B3-1AB4-4014-A322-6C7E79F4FEF3"
#End Region

    ''' <summary>
    ''' Backing fields for the properties below. Despite the bln prefix they hold strings, integers,
    ''' dates and singles as declared, and most properties read and write exactly one of them.
    ''' </summary>
    Private mvar_blnTerminID As Integer
    Private mvar_blnArt As String '  vbString
    Private mvar_blnTyp As String  'vbString
    Private mvar_blnStatus As String 'vbString
    Private mvar_blnTypNr As String 'vbString
    Private mvar_blnTerminArt As String  'vbString
    Private mvar_blnWV As Boolean 'vbBoolean
    Private mvar_blnPrivate As Boolean ' vbBoolean
    Private mvar_blnInternExtern As Boolean ' vbBoolean
    Private mvar_blnKurzbezeichnung As String ' vbString
    Private mvar_blnBeschreibung As String ' vbString
    Private mvar_blnTerminDauertermin As String ' vbString
    Private mvar_blnAdresse As String ' vbString
    Private mvar_blnWartMK As Integer ' vbInteger
    Private mvar_blnWartTerminNr As String ' vbString
    Private mvar_blnTerminVon As Date ' vbDate
    Private mvar_blnTerminBis As Date ' vbDate
    Private mvar_blnWVDatum As Date ' vbDate
    Private mvar_blnPersNr As String
    ''' <summary>
    ''' This field is public and created eagerly, so callers can reach the list directly. Only a
    ''' read of oUsers runs Init and Find on it, and that property recreates it if it was set to
    ''' Nothing.
    ''' </summary>
    Public mvar_oUsers As New clsUsers
    Private mvar_blnFlag As Boolean
    Private mvar_blnBStatus As Integer
    Private mvar_blnBTyp As Integer
    Private mvar_blnTerminSerieID As Integer
    Private mvar_blnBenutzerIDCre As String
    Private mvar_blnZeitCre As Date
    Private mvar_blnBenutzerIDEdit As String
    Private mvar_blnZeitEdit As Date
    Private mvar_blnalterUser As String
    ''' <summary>
    ''' SollZeit, IstZeit and IstZeitAktuell store their last computed result here and in the next
    ''' two fields. Their getters always recompute instead of returning a stored value.
    ''' </summary>
    Private mvar_blnSollZeit As Single
    Private mvar_blnIstZeit As Single
    Private mvar_blnIstZeitAktuell As Single
    Private mvar_blnPictureIndex As Integer
    Private mvar_blnIDSerie As Integer
    Private mvar_blnausSerieEntfernt As Boolean
    Private mvar_blnSyncDate As Date
    Private mvar_blnSyncItemID As String
    Private mvar_blnKundenterminerinnerungAktiv As Boolean
    Private mvar_blnKundenterminerinnerungArt As Integer
    Private mvar_blnKundenterminerinnerungEmpfaenger As String
    Private mvar_blnKundenterminerinnerungDatum As Date
    Private mvar_blnKundenterminerinnerungErfolgreichVersendet As String

    ''' <summary>
    ''' A public parameterless constructor lets COM clients create the object. All fields keep their
    ''' type defaults: strings are Nothing, numbers 0 and dates the minimum Date value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Users"
    ''' <summary>
    ''' Each read re-initialises the shared list with the application path, login info and
    ''' master-data flag, then calls Find with the current TerminID. Set TerminID first, and expect
    ''' a lookup on every access, including repeated reads inside a loop.
    ''' </summary>
    Public Property oUsers() As clsUsers
        Get

            ' Recreates the list if a caller cleared the public field or assigned Nothing through
            ' the setter.
            If mvar_oUsers Is Nothing Then mvar_oUsers = New clsUsers

            mvar_oUsers.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten, False)
            'Terminnummer muss als Filter übergeben werden

            mvar_oUsers.Find(Me.TerminID)

            Return mvar_oUsers
        End Get
        Set(value As clsUsers)
            ' The assigned list is kept, but the next read still calls Init and Find on it with
            ' this TerminID.
            mvar_oUsers = value
        End Set
    End Property

    Public Property Flag() As Boolean
        Get
            Flag = mvar_blnFlag
        End Get
        Set(ByVal RHS As Boolean)
            mvar_blnFlag = RHS
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Key of the appointment. oUsers passes it to Find, while IstZeit and IstZeitAktuell do not
    ''' use it and match rows by TypNr instead.
    ''' </summary>
    Public Property TerminID() As Integer
        Get
            TerminID = mvar_blnTerminID
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnTerminID = RHS
        End Set
    End Property
    ''' <summary>
    ''' Art selects which position table SollZeit sums: "P" reads Position and "R" reads RegiePos.
    ''' Any other value runs neither query.
    ''' </summary>
    Public Property Art() As String ' vbString
        Get
            Art = mvar_blnArt
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnArt = RHS
        End Set
    End Property
    ''' <summary>
    ''' Typ drives SollZeit. Empty gives -1; "P", "R" and "W" choose the project, Regie or
    ''' maintenance database; "W" also takes the contract's Kalkstunden as the result.
    ''' </summary>
    Public Property Typ() As String ' vbString

        Get
            Typ = mvar_blnTyp
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnTyp = RHS
        End Set
    End Property
    Public Property Status() As String ' vbString

        Get
            Status = mvar_blnStatus
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnStatus = RHS
        End Set
    End Property
    ''' <summary>
    ''' Lookup key for SollZeit (PosProj in the position queries, AnlagenNr for maintenance
    ''' contracts) and for IstZeit/IstZeitAktuell (TypNr column of MontStrgTermine). If it is empty,
    ''' SollZeit returns -1 and both actual times return 0.
    ''' </summary>
    Public Property TypNr() As String ' vbString

        Get
            TypNr = mvar_blnTypNr
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnTypNr = RHS
        End Set
    End Property
    Public Property TerminArt() As String ' vbString

        Get
            TerminArt = mvar_blnTerminArt
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnTerminArt = RHS
        End Set
    End Property
    Public Property WV() As Boolean ' vbBoolean

        Get
            WV = mvar_blnWV
        End Get
        Set(ByVal RHS As Boolean) 'vbBoolean)
            mvar_blnWV = RHS
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Privat but stored in mvar_blnPrivate.
    ''' </summary>
    Public Property Privat() As Boolean ' vbBoolean

        Get
            Privat = mvar_blnPrivate
        End Get
        Set(ByVal RHS As Boolean) 'vbBoolean)
            mvar_blnPrivate = RHS
        End Set
    End Property
    Public Property InternExtern() As Boolean ' vbBoolean

        Get
            InternExtern = mvar_blnInternExtern
        End Get
        Set(ByVal RHS As Boolean) 'vbBoolean)
            mvar_blnInternExtern = RHS
        End Set
    End Property
    Public Property Kurzbezeichnung() As String ' vbString

        Get
            Kurzbezeichnung = mvar_blnKurzbezeichnung
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnKurzbezeichnung = RHS
        End Set
    End Property
    Public Property Beschreibung() As String ' vbString

        Get
            Beschreibung = mvar_blnBeschreibung
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnBeschreibung = RHS
        End Set
    End Property
    Public Property TerminDauertermin() As String ' vbString

        Get
            TerminDauertermin = mvar_blnTerminDauertermin
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnTerminDauertermin = RHS
        End Set
    End Property
    Public Property Adresse() As String ' vbString

        Get
            Adresse = mvar_blnAdresse
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnAdresse = RHS
        End Set
    End Property
    Public Property WartMK() As Integer ' vbInteger

        Get
            WartMK = mvar_blnWartMK
        End Get
        Set(ByVal RHS As Integer) 'vbInteger)
            mvar_blnWartMK = RHS
        End Set
    End Property
    Public Property WartTerminNr() As String ' vbString

        Get
            WartTerminNr = mvar_blnWartTerminNr
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnWartTerminNr = RHS
        End Set
    End Property

    ''' <summary>
    ''' TerminVon and TerminBis hold this object's own period. IstZeit and IstZeitAktuell do not
    ''' read them; they take the period of each stored row instead.
    ''' </summary>
    Public Property TerminVon() As Date ' vbDate

        Get
            TerminVon = mvar_blnTerminVon
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnTerminVon = RHS
        End Set
    End Property
    Public Property TerminBis() As Date ' vbDate

        Get
            TerminBis = mvar_blnTerminBis
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnTerminBis = RHS
        End Set
    End Property

    Public Property WVDatum() As Date ' vbDate

        Get
            WVDatum = mvar_blnWVDatum
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnWVDatum = RHS
        End Set
    End Property
    Public Property PersNr() As String ' echte Personalnummer statt User / bei Termine ZEITRAUM
        Get
            PersNr = mvar_blnPersNr
        End Get
        Set(ByVal RHS As String)
            mvar_blnPersNr = RHS
        End Set

    End Property
    Public Property BTyp() As Integer ' vbInteger
        Get
            BTyp = mvar_blnBTyp
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnBTyp = RHS
        End Set
    End Property
    Public Property BStatus() As Integer ' vbInteger
        Get
            BStatus = mvar_blnBStatus
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnBStatus = RHS
        End Set
    End Property
    ''' <summary>
    ''' TerminSerieID and IDSerie further down are separate fields, and nothing in this class keeps
    ''' them in step.
    ''' </summary>
    Public Property TerminSerieID() As Integer
        Get
            TerminSerieID = mvar_blnTerminSerieID
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnTerminSerieID = RHS
        End Set
    End Property
    ''' <summary>
    ''' DatumCre and DatumEdit map to fields named ZeitCre and ZeitEdit. The full Date, including
    ''' its time part, is stored as given.
    ''' </summary>
    Public Property DatumCre() As Date ' vbDate

        Get
            DatumCre = mvar_blnZeitCre
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnZeitCre = RHS
        End Set
    End Property
    Public Property BenutzerIDCre() As String ' vbString

        Get
            BenutzerIDCre = mvar_blnBenutzerIDCre
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnBenutzerIDCre = RHS
        End Set
    End Property
    Public Property DatumEdit() As Date ' vbDate

        Get
            DatumEdit = mvar_blnZeitEdit
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnZeitEdit = RHS
        End Set
    End Property
    Public Property BenutzerIDEdit() As String ' vbString

        Get
            BenutzerIDEdit = mvar_blnBenutzerIDEdit
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnBenutzerIDEdit = RHS
        End Set
    End Property
    ''' <summary>
    ''' Wird beim Konvertieren benötigt, um Zugriff auf die Monteur-Tabelle zu erhalten
    ''' Füllung ist ohne  Funktion
    ''' </summary>
    ''' <value>Beliebiger String</value>
    ''' <returns>Beliebiger String</returns>
    Public Property Konvertierungsuser() As String
        Get
            Konvertierungsuser = mvar_blnalterUser
        End Get
        Set(ByVal value As String)
            mvar_blnalterUser = value
        End Set
    End Property
    ''' <summary>
    ''' Computed on every read. It returns -1 when Typ or TypNr is empty or no maintenance contract
    ''' matches; otherwise it returns site plus workshop hours. On an open or query error it calls
    ''' ErrorLog and returns whatever was assigned so far, which is 0 if nothing was. The database
    ''' follows Typ but the position table follows Art, so both must be set to match the TypNr being
    ''' used. The setter discards its value.
    ''' </summary>
    Public Property SollZeit() As Single
        Get
            '31.10.2008
            'Holt sich jetzt die Zeiten aus dem Projekt der Kundennummer oder
            'aus der Amlangennummer bei Wartvertragstermine.

            '02.12.2008
            If Typ = "" Then
                ' With no Typ there is no database to choose, so -1 is returned, which differs
                ' from a computed 0.
                SollZeit = -1
            Else
                If TypNr <> "" Then
                    ' Connection, recordset and the two running sums: vdblZB for site (Baustelle)
                    ' hours and vdblZW for workshop (Werkstatt) hours.
                    Dim lCon As New clsConnDB
                    Dim vrs As New clsConnRS
                    Dim sstrSQL As String
                    Dim vdblZW As Double
                    Dim vdblZB As Double

                    ' iErrOpen receives the open status from OpenDatabase. It stays 0 when Typ is
                    ' not P, R or W, because then no branch below opens a database.
                    Dim iErrOpen As Short
                    Dim oDBConn As New bnNETDBConnect.DBConnect
                    ' Initialised with the current login so that GetDBPfad can map each DBArten
                    ' value to a database path.
                    oDBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                    Try
                        If Typ = "P" Then
                            lCon.OpenDatabase(oDBConn.GetDBPfad(bnNETDBConnect.DBArten.Projekt), iErrOpen, False, "", "")
                        End If
                        If Typ = "R" Then
                            lCon.OpenDatabase(oDBConn.GetDBPfad(bnNETDBConnect.DBArten.Regie), iErrOpen, False, "", "")
                        End If
                        If Typ = "W" Then
                            lCon.OpenDatabase(oDBConn.GetDBPfad(bnNETDBConnect.DBArten.Wartung), iErrOpen, False, "", "")
                        End If
                    Catch ex As Exception
                        ErrorLog(ex, "Fehler beim öffnen der Datenbank (getStunden) [frmGantt]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        ' Exit Property returns the implicit SollZeit value, which is still 0 here
                        ' because nothing has been assigned yet.
                        Exit Property
                    End Try

                    ' A non-zero open status shows a message box and ends the read, again
                    ' returning 0.
                    If iErrOpen <> 0 Then
                        MsgBox("Datenbank öffnen - - Fehler")
                        Exit Property
                    End If

                    vrs.Database = lCon

                    Try
                        If Art = "P" Then
                            ' Minute-based positions: each time is divided by 60 and multiplied by
                            ' the quantity, so PosAztB 90 with PosMenge 2 adds 90/60*2 = 3 hours
                            ' to the site sum. Only rows with PosSAKZ 'P', PosSASZ other than 'A'
                            ' and no PosUNr count. Single quotes in TypNr are doubled so the value
                            ' stays inside the SQL literal.
                            sstrSQL = "SELECT SUM([PosAztW] / 60 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 60 * [PosMenge]) AS ZeitenBaustelle FROM [Position] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Minuten'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            ' This first query assigns both sums, and the next three add to them
                            ' through CDbl. The total is minutes/60 + hours + units/100, kept
                            ' separately for the site and workshop columns.
                            vdblZB = vrs.Field("ZeitenBaustelle")
                            vdblZW = vrs.Field("ZeitenWerkstatt")
                            'Stunden
                            sstrSQL = "SELECT SUM([PosAztW] * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] * [PosMenge]) AS ZeitenBaustelle FROM [Position] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Stunden'"
                            ' Hour-based positions are taken as stored, with a factor of 1.
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            'ARB.Einh.
                            sstrSQL = "SELECT SUM([PosAztW] / 100 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 100 * [PosMenge]) AS ZeitenBaustelle FROM [Position] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Arb.Einh'"
                            ' Positions in 'Arb.Einh' are divided by 100, so 250 units at quantity
                            ' 1 add 2.5 hours.
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            'Sätze ohne Einheit
                            sstrSQL = "SELECT SUM([PosAztW] / 60 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 60 * [PosMenge]) AS ZeitenBaustelle FROM [Position] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'Z' AND [PosAztEH] = 'Minuten'"
                            ' Rows with PosSAKZ 'Z' in minutes are added using only the project
                            ' and unit filters. The PosSASZ and PosUNr conditions of the other
                            ' three queries do not apply to them.
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            ' The result is site plus workshop hours, each narrowed to Single
                            ' before adding. For example, 3 site hours and 1.5 workshop hours give
                            ' 4.5.
                            SollZeit = CSng(vdblZB) + CSng(vdblZW)
                        End If

                        If Art = "R" Then
                            ' Same four-step sum as for Art "P", but read from RegiePos instead of
                            ' Position, with identical filters and unit factors.
                            sstrSQL = "SELECT SUM([PosAztW] / 60 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 60 * [PosMenge]) AS ZeitenBaustelle FROM [RegiePos] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Minuten'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB = vrs.Field("ZeitenBaustelle")
                            vdblZW = vrs.Field("ZeitenWerkstatt")
                            'Stunden
                            sstrSQL = "SELECT SUM([PosAztW] * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] * [PosMenge]) AS ZeitenBaustelle FROM [RegiePos] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Stunden'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            'ARB.Einh.
                            sstrSQL = "SELECT SUM([PosAztW] / 100 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 100 * [PosMenge]) AS ZeitenBaustelle FROM [RegiePos] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'P' AND [PosSASZ] <> 'A' AND [PosUNr] IS NULL AND [PosAztEH] = 'Arb.Einh'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            'Sätze ohne Einheit
                            sstrSQL = "SELECT SUM([PosAztW] / 60 * [PosMenge]) AS ZeitenWerkstatt, SUM([PosAztB] / 60 * [PosMenge]) AS ZeitenBaustelle FROM [RegiePos] WHERE [PosProj] = '" & Replace(TypNr, "'", "''") & "' AND [PosSAKZ] = 'Z' AND [PosAztEH] = 'Minuten'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            vdblZB += CDbl(vrs.Field("ZeitenBaustelle"))
                            vdblZW += CDbl(vrs.Field("ZeitenWerkstatt"))
                            SollZeit = CSng(vdblZB) + CSng(vdblZW)
                        End If

                        '02.12.2008
                        'Kalkstunden aus Wartvertragstabelle
                        If Typ = "W" Then
                            ' For maintenance contracts the target hours come straight from
                            ' Kalkstunden of the contract whose AnlagenNr equals TypNr. This runs
                            ' after the Art branches, so it replaces any sum they produced.
                            sstrSQL = "select Wartvertraege.Kalkstunden from Wartvertraege where Wartvertraege.AnlagenNr = '" & Replace(TypNr, "'", "''") & "'"
                            vrs.SQL(sstrSQL, "GetPersonal", iErrOpen, 0)
                            ' When rows exist, Kalkstunden is read from the recordset's current
                            ' row. No matching contract gives -1.
                            If vrs.RecordCount > 0 Then
                                SollZeit = vrs.Field("Kalkstunden")
                                mvar_blnSollZeit = SollZeit
                            Else
                                SollZeit = -1
                            End If
                        End If
                    Catch ex As Exception
                        ErrorLog(ex, "Fehler beim abstellen des SQL Statements (getStunden) [frmGantt]", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageAndError, System.Windows.Forms.MessageBoxIcon.Exclamation, LoginInfo, AppPath, "Monteursteuerung.log")
                        ' Exit Property here returns whatever SollZeit held when the error
                        ' occurred: 0, or a sum already assigned by an Art branch before a later
                        ' query failed.
                        Exit Property
                    End Try

                    vrs = Nothing
                    lCon.Dispose()

                    vrs = Nothing

                Else
                    ' Typ is set but TypNr is empty, so there is nothing to look up and the result
                    ' is -1.
                    SollZeit = -1
                End If

                mvar_blnSollZeit = SollZeit
            End If

        End Get
        Set(ByVal value As Single)

        End Set

    End Property
    ''' <summary>
    ''' Enthält die aktuell geleistete Zeit.
    ''' Dieser Wert errechnet sich über alle MonteurTermine, für die Wartungsposition
    ''' </summary>
    ''' <value>[TermVon] [TermBis]</value>
    ''' <returns>[TermVon] [TermBis]</returns>
    Public Property IstZeit() As Single
        Get
            ' Sums the working time of each technician on each MontStrgTermine row whose TypNr
            ' equals this one, across all dates and not only this appointment. Each read queries
            ' again. For example, two rows, the first with two technicians at 8 hours each and the
            ' second with one at 4 hours, give 20.
            Dim lCon As bnNETDbConn.clsConnDB
            Dim lrs As bnNETDbConn.clsConnRS
            Dim errConn As Short
            Dim i As Integer, i2 As Integer
            Dim olst As clsSollRAZermitteln
            Dim strErr As String
            Dim iraz As Single

            Dim _strSQL As String

            Dim strDBPath As String

            Dim sReturn As Single
            Dim oDBConn As bnNETDBConnect.DBConnect
            ' Running total that is returned at the end. It starts at 0, so no matching rows or an
            ' empty TypNr yield 0.
            sReturn = 0

            If TypNr <> "" Then
                lrs = New bnNETDbConn.clsConnRS

                lCon = New bnNETDbConn.clsConnDB

                ' Selects all appointments that share TypNr. ORDER BY only fixes the visiting
                ' order and does not change the sum, and doubled quotes keep TypNr inside the
                ' literal.
                _strSQL = "select * from MontStrgTermine where TypNr = '" & Replace(TypNr, "'", "''") & "' ORDER BY TerminID;"

                lCon = New bnNETDbConn.clsConnDB

                'Path vom MonteurtermineDbPath
                oDBConn = New bnNETDBConnect.DBConnect
                ' The appointment table lives in its own database, so its path is fetched
                ' separately and the helper is released before the connection opens.
                oDBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                strDBPath = oDBConn.GetDBPfad(bnNETDBConnect.DBArten.MonteurtermineDb)
                oDBConn.Dispose()
                oDBConn = Nothing

                lCon.OpenDatabase(strDBPath, errConn, False, "", "")

                lrs.Database = lCon
                lrs.SQL(_strSQL, "findTermine", errConn, 0)

                ' With no matching rows the time is 0 and the loop is skipped.
                If lrs.RecordCount = 0 Then
                    sReturn = 0
                    mvar_blnIstZeit = 0
                Else
                    i = 0
                    Do While Not lrs.EOF()
                        'Wartvertragstermine betreffende Istzeiten müssen kumuliert werden
                        Dim oUsers As New clsUsers
                        ' Technicians are looked up by the stored row's terminID column, not by
                        ' this object's TerminID.
                        oUsers.FindMonteure(CInt(lrs.Field("terminID")))
                        For i2 = 0 To oUsers.Count - 1
                            Dim _PersNr As Integer
                            _PersNr = oUsers(i2).PersNr
                            ' A fresh calculator is created and initialised for every technician.
                            ' ermittleRAZ gets the row's TerminVon and TerminBis and the person
                            ' number, and afterwards iraz is read as the result, with any message
                            ' in strErr.
                            olst = New clsSollRAZermitteln()
                            strErr = ""
                            olst.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                            olst.ermittleRAZ(lrs.Field("TerminVon"), lrs.Field("TerminBis"), _PersNr, iraz, strErr)
                            ' A negative value is ermittleRAZ's error code (no such technician or no
                            ' working time), not hours.
                            If iraz >= 0 Then sReturn = sReturn + iraz
                            ' The field is updated after each technician, so at any point it holds
                            ' the partial sum reached so far.
                            mvar_blnIstZeit = sReturn
                            ' Reset so that a call which leaves iraz unchanged cannot add the
                            ' previous technician's time again.
                            iraz = 0
                        Next
                        ' Advances one row; without it the Do loop would never reach EOF.
                        lrs.MoveNext(1)

                    Loop
                End If

                lrs = Nothing
                lCon.Dispose()

            Else
                ' An empty TypNr has no appointments to match, so the actual time is 0 and no
                ' database is opened.
                mvar_blnIstZeit = 0
            End If

            ' Returns the sum just computed; the setter below discards any assigned value.
            IstZeit = mvar_blnIstZeit

        End Get
        Set(ByVal value As Single)

        End Set
    End Property

    ''' <summary>
    ''' Enthält die geleistete Zeit bis "Heute". 
    ''' Wird u.a. berechnet bei "Sollzeit und Istzeit Anzeige. Obere Terminbalken bis Statuszeile."
    ''' bis Heute = mvar_blnIstZeitAktuell
    ''' </summary>
    ''' <value>[TermVon] [TermBis]</value>
    Public Property IstZeitAktuell() As Single
        Get
            ' Same summation as IstZeit, but limited to stored rows whose terminbis is not after
            ' today. Appointments ending later, and all their hours, are left out even if part of
            ' the work is already done.
            Dim TagHeute As String
            Dim lCon As bnNETDbConn.clsConnDB
            Dim lrs As bnNETDbConn.clsConnRS
            Dim errConn As Short
            Dim i As Integer, i2 As Integer
            Dim olst As clsSollRAZermitteln
            Dim strErr As String
            Dim iraz As Single

            Dim _strSQL As String

            Dim strDBPath As String

            Dim sReturn As Single
            Dim oDBConn As bnNETDBConnect.DBConnect
            sReturn = 0

            If TypNr <> "" Then
                lrs = New bnNETDbConn.clsConnRS


                lCon = New bnNETDbConn.clsConnDB

                ' Builds a month/day/year literal inside # signs from separate Format calls, so
                ' the system's date separator and order cannot change it. Today has no time part,
                ' so a row ending later today with a stored time compares greater and is excluded.
                TagHeute = "#" & Format(Today, "MM") & "/" & Format(Today, "dd") & "/" & Format(Today, "yyyy") & "#"

                ' Apart from the terminbis condition, this matches the query in IstZeit.
                _strSQL = "select * from MontStrgTermine where TypNr = '" & Replace(TypNr, "'", "''") & "' and terminbis <= " & TagHeute & " ORDER BY TerminID;"

                lCon = New bnNETDbConn.clsConnDB

                'Path vom MonteurtermineDbPath
                oDBConn = New bnNETDBConnect.DBConnect
                oDBConn.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                strDBPath = oDBConn.GetDBPfad(bnNETDBConnect.DBArten.MonteurtermineDb)
                oDBConn.Dispose()
                oDBConn = Nothing

                lCon.OpenDatabase(strDBPath, errConn, False, "", "")

                lrs.Database = lCon
                lrs.SQL(_strSQL, "findTermine", errConn, 0)

                If lrs.RecordCount = 0 Then
                    sReturn = 0
                    mvar_blnIstZeitAktuell = 0
                Else
                    i = 0
                    Do While Not lrs.EOF()
                        'Wartvertragstermine betreffende Istzeiten müssen kumuliert werden
                        Dim oUsers As New clsUsers
                        ' Technician lookup, per-person calculation, skipping of negative results
                        ' and resetting of iraz all work as in IstZeit.
                        oUsers.FindMonteure(CInt(lrs.Field("terminID")))
                        For i2 = 0 To oUsers.Count - 1
                            Dim _PersNr As Integer
                            _PersNr = oUsers(i2).PersNr
                            olst = New clsSollRAZermitteln()
                            strErr = ""
                            olst.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)
                            olst.ermittleRAZ(lrs.Field("TerminVon"), lrs.Field("TerminBis"), _PersNr, iraz, strErr)
                            If iraz >= 0 Then sReturn = sReturn + iraz
                            mvar_blnIstZeitAktuell = sReturn
                            iraz = 0
                        Next
                        lrs.MoveNext(1)

                    Loop
                End If

                lrs = Nothing
                lCon.Dispose()

            Else
                ' An empty TypNr again gives 0 without any query.
                mvar_blnIstZeitAktuell = 0
            End If

            IstZeitAktuell = mvar_blnIstZeitAktuell

        End Get
        Set(ByVal value As Single)

        End Set
    End Property
    ''' <summary>
    ''' Stored as given; no range check is made here.
    ''' </summary>
    Public Property PictureIndex() As Integer
        Get
            PictureIndex = mvar_blnPictureIndex
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnPictureIndex = RHS
        End Set
    End Property

    Public Property IDSerie() As Integer
        Get
            IDSerie = mvar_blnIDSerie
        End Get
        Set(ByVal RHS As Integer)
            mvar_blnIDSerie = RHS
        End Set
    End Property

    ''' <summary>
    ''' A plain flag; setting it does not change IDSerie or TerminSerieID.
    ''' </summary>
    Public Property ausSerieEntfernt() As Boolean
        Get
            ausSerieEntfernt = mvar_blnausSerieEntfernt
        End Get
        Set(ByVal RHS As Boolean)
            mvar_blnausSerieEntfernt = RHS
        End Set
    End Property

    ''' <summary>
    ''' SyncDate and SyncItemID are stored values only; this class contains no synchronisation
    ''' logic.
    ''' </summary>
    Public Property SyncDate() As Date ' vbDate
        Get
            SyncDate = mvar_blnSyncDate
        End Get
        Set(ByVal RHS As Date) 'vbDate)
            mvar_blnSyncDate = RHS
        End Set
    End Property

    Public Property SyncItemID() As String ' vbString
        Get
            SyncItemID = mvar_blnSyncItemID
        End Get
        Set(ByVal RHS As String) ' vbString)
            mvar_blnSyncItemID = RHS
        End Set
    End Property

    ''' <summary>Kundenterminerinnerung für diesen Termin aktiv/inaktiv</summary>
    ''' <value>Wert für Kundenterminerinnerung für diesen Termin aktiv/inaktiv</value>
    ''' <returns>Kundenterminerinnerung für diesen Termin aktiv/inaktiv</returns>
    Public Property KundenterminerinnerungAktiv() As Boolean
        Get
            KundenterminerinnerungAktiv = mvar_blnKundenterminerinnerungAktiv
        End Get
        Set(ByVal value As Boolean)
            mvar_blnKundenterminerinnerungAktiv = value
        End Set
    End Property

    ''' <summary>Kundenterminerinnerung Art</summary>
    ''' <value>Wert für Kundenterminerinnerung Art</value>
    ''' <returns>Kundenterminerinnerung Art</returns>
    Public Property KundenterminerinnerungArt() As Integer
        Get
            ' A plain Integer; the class does not check which values are valid.
            KundenterminerinnerungArt = mvar_blnKundenterminerinnerungArt
        End Get
        Set(ByVal value As Integer)
            mvar_blnKundenterminerinnerungArt = value
        End Set
    End Property

    ''' <summary>Kundenterminerinnerung Empfänger</summary>
    ''' <value>Wert für Kundenterminerinnerung Empfänger</value>
    ''' <returns>Kundenterminerinnerung Empfänger</returns>
    Public Property KundenterminerinnerungEmpfaenger() As String
        Get
            KundenterminerinnerungEmpfaenger = mvar_blnKundenterminerinnerungEmpfaenger
        End Get
        Set(ByVal value As String)
            mvar_blnKundenterminerinnerungEmpfaenger = value
        End Set
    End Property

    ''' <summary>Kundenterminerinnerung Datum</summary>
    ''' <value>Wert für Kundenterminerinnerung Datum</value>
    ''' <returns>Kundenterminerinnerung Datum</returns>
    Public Property KundenterminerinnerungDatum() As Date
        Get
            KundenterminerinnerungDatum = mvar_blnKundenterminerinnerungDatum
        End Get
        Set(ByVal value As Date)
            mvar_blnKundenterminerinnerungDatum = value
        End Set
    End Property

    ''' <summary>Kundenterminerinnerung erfolgreich versendet</summary>
    ''' <value>Wert für Kundenterminerinnerungen Empfänger</value>
    ''' <returns>Kundenterminerinnerung erfolgreich versendet</returns>
    Public Property KundenterminerinnerungErfolgreichVersendet() As String
        Get
            ' Kept as a String, not a Boolean, so any text assigned is stored and returned
            ' unchanged.
            KundenterminerinnerungErfolgreichVersendet = mvar_blnKundenterminerinnerungErfolgreichVersendet
        End Get
        Set(ByVal value As String)
            mvar_blnKundenterminerinnerungErfolgreichVersendet = value
        End Set
    End Property

End Class
