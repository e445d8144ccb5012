' Creates and changes addresses in the Adressen collection and mirrors them to the accounting
' backend selected in the base data. AddressAdd and AddressUpdate each read the same base-data
' settings through clsBnNETGrdSrv into shared class fields: _currentIndex, bAlvedorIntern, and the
' debtor and creditor number length, auto-value and start-value fields. They then determine the
' debtor/creditor number, save the address locally and finally call Address2Fibu, which dispatches
' on _currentIndex to the AddressBackendGateway routines. The remaining methods write single
' fields or contact data through _addressService.SQL, opening the address database only when it is
' not already open and closing only a connection they opened themselves.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETGrdSrv
Imports ALVEDOR.Common.bnNETBasis

Partial Public Class Adressen

#Region " public Member "


#End Region

#Region " Private Member "

#End Region

#Region " Public Method "
    ''' <summary>
    ''' Returns True only when the number was determined, the address was saved and, for a
    ''' recognised backend, the transfer succeeded; any exception is logged together with the step
    ''' held in sFunction and turns into False.
    ''' </summary>
    Private Function AddressAdd(ByVal oNewAddress As Adresse, ByVal bTextRech As Boolean) As Boolean

        ' Holds a description of the current step so the Catch block can report where the failure
        ' happened; it is reassigned before each stage.
        Dim sFunction As String = ""
        Dim oGrdSrv As clsBnNETGrdSrv = Nothing

        Try
            sFunction = "Grunddaten auslesen"
            oGrdSrv = New clsBnNETGrdSrv
            ' init must run before any Lesen call and receives the application path, login info
            ' and own base data from clsBnNETInit.
            oGrdSrv.init(clsBnNETInit.AppPath, clsBnNETInit.LoginInfo, clsBnNETInit.EigeneGrundDaten, "")

            sFunction = "Grunddaten für VIS auslesen"
            ' The FIBU0004 setting is compared case-insensitively via ToUpper: VIS gives 1,
            ' SYSKAOFCK gives 2, SYSKAEURO gives 3 and any other value gives -1. Address2Fibu and
            ' the transfer check further down read _currentIndex, so it has to be set before them.
            Dim sFibu As String = oGrdSrv.Lesen("FIBU0004", enumFeldtyp.Kurztext)
            If sFibu.ToUpper = "VIS" Then
                'Ist VIS-Version
                _currentIndex = 1
            ElseIf sFibu.ToUpper = "SYSKAOFCK" Then
                'Ist SYSKA-Version
                _currentIndex = 2
            ElseIf sFibu.ToUpper = "SYSKAEURO" Then
                'Ist SYSKAEuro-Version
                _currentIndex = 3
            Else
                _currentIndex = -1
            End If

            sFunction = "Grunddaten für Debitoren-Nummer auslesen"
            Dim sAlvedorIntern As String = oGrdSrv.Lesen("KWPINTERN", enumFeldtyp.Kurztext)
            ' Only the exact text "1" sets bAlvedorIntern; the flag is passed on to
            ' DebitKreditNrErmitteln below.
            If sAlvedorIntern = "1" Then bAlvedorIntern = True Else bAlvedorIntern = False
            Dim sRangeDebitoren As String = oGrdSrv.Lesen("ADRESS0005", enumFeldtyp.Kurztext)
            ' The ADRESS0005 setting is read by position: the first character selects the number
            ' format and the second the auto-value flag. With no setting the defaults are 9 digits
            ' with automatic numbering, and lDebitNrStartValue keeps whatever value it already
            ' had.
            If sRangeDebitoren Is Nothing Or sRangeDebitoren = "" Then
                nDebitNrLen = enuDebitKreditNr.dk9Stellig
                bDebitNrAutoValue = True
            Else
                ' First character: 5 to 9 give that many digits, f gives continuous numbering, D
                ' gives DATEV and anything else falls back to 5 digits.
                Select Case sRangeDebitoren.Substring(0, 1)
                    Case "5"
                        nDebitNrLen = enuDebitKreditNr.dk5Stellig
                    Case "6"
                        nDebitNrLen = enuDebitKreditNr.dk6Stellig
                    Case "7"
                        nDebitNrLen = enuDebitKreditNr.dk7Stellig
                    Case "8"
                        nDebitNrLen = enuDebitKreditNr.dk8Stellig
                    Case "9"
                        nDebitNrLen = enuDebitKreditNr.dk9Stellig
                    Case "f"
                        nDebitNrLen = enuDebitKreditNr.Fortlaufend
                        ' For continuous numbering the text from the third character on is the
                        ' start value; e.g. "f1100" gives CLng("100") = 100, while "f1" or "f1  "
                        ' give 1 because the remainder is blank.
                        Dim sNewStartValue As String = sRangeDebitoren.Substring(2, sRangeDebitoren.Length - 2)
                        If sNewStartValue.Trim.Length = 0 Then
                            lDebitNrStartValue = 1
                        Else
                            lDebitNrStartValue = CLng(sNewStartValue)
                        End If
                    Case "D"
                        nDebitNrLen = enuDebitKreditNr.DATEV
                    Case Else
                        nDebitNrLen = enuDebitKreditNr.dk5Stellig
                End Select

                ' Second character: only "0" turns automatic numbering off, and "1" or any other
                ' character turns it on; e.g. "70" gives 7 digits without automatic numbering.
                Select Case sRangeDebitoren.Substring(1, 1)
                    Case "0"
                        bDebitNrAutoValue = False
                    Case "1"
                        bDebitNrAutoValue = True
                    Case Else
                        bDebitNrAutoValue = True
                End Select

            End If

            sFunction = "Grunddaten für Kreditoren-Nummer auslesen"
            Dim sRangeKreditoren As String = oGrdSrv.Lesen("ADRESS0009", enumFeldtyp.Kurztext)
            ' The creditor range ADRESS0009 uses the same layout, but with no setting the defaults
            ' are 9 digits, automatic numbering off and start value 1.
            If sRangeKreditoren Is Nothing Or sRangeKreditoren = "" Then
                nKreditNrLen = enuDebitKreditNr.dk9Stellig
                bKreditNrAutoValue = False
                lKreditNrStartValue = 1
            Else
                ' There is no DATEV case for creditors, so "D" and any other unknown first
                ' character give 9 digits here, not 5 as on the debtor side.
                Select Case sRangeKreditoren.Substring(0, 1)
                    Case "5"
                        nKreditNrLen = enuDebitKreditNr.dk5Stellig
                    Case "6"
                        nKreditNrLen = enuDebitKreditNr.dk6Stellig
                    Case "7"
                        nKreditNrLen = enuDebitKreditNr.dk7Stellig
                    Case "8"
                        nKreditNrLen = enuDebitKreditNr.dk8Stellig
                    Case "9"
                        nKreditNrLen = enuDebitKreditNr.dk9Stellig
                    Case "f"
                        nKreditNrLen = enuDebitKreditNr.Fortlaufend
                        Dim sNewStartValue As String = sRangeKreditoren.Substring(2, sRangeKreditoren.Length - 2)
                        If sNewStartValue.Trim.Length = 0 Then
                            lKreditNrStartValue = 1
                        Else
                            lKreditNrStartValue = CLng(sNewStartValue)
                        End If
                    Case Else
                        nKreditNrLen = enuDebitKreditNr.dk9Stellig
                End Select

                Select Case sRangeKreditoren.Substring(1, 1)
                    Case "0"
                        bKreditNrAutoValue = False
                    Case "1"
                        bKreditNrAutoValue = True
                    Case Else
                        bKreditNrAutoValue = True
                End Select

            End If
            ' Disposed and cleared as soon as all settings are read, so the Catch block disposes
            ' it only if the failure happened while it was still in use.
            oGrdSrv.Dispose()
            oGrdSrv = Nothing

            sFunction = "Debitoren-/Kreditorennummer ermitteln"
            ' The current number goes in as text. The second argument is -1 here, where
            ' AddressUpdate passes the stored number of the existing address, and the last
            ' argument is True here and False there.
            oNewAddress.DebitKreditNr = DebitKreditNrErmitteln(oNewAddress.DebitKreditNr.ToString,
                                                               -1,
                                                               oNewAddress.AdressArt,
                                                               -1,
                                                               oNewAddress.AddressNumberAlpha,
                                                               _addressService.oFilePath.GetDBPfad(DBArten.IZ),
                                                               bAlvedorIntern, True)
            ' A result of -1 is treated as failure, and the method stops before anything is saved.
            If oNewAddress.DebitKreditNr = -1 Then Return False

            sFunction = "Adresse hinzufügen"
            ' The address is stored locally before the backend transfer, so if the transfer fails
            ' afterwards the stored address stays in place and only the return value reports the
            ' failure.
            If Not Me.Add(oNewAddress, enuAddressSave.AddressOnly, bTextRech) Then Return False

            sFunction = "Neue Adresse an FiBu übertragen"
            ' Only VIS (1), SYSKA (2) and SYSKAEuro (3) are set above; other settings skip the transfer.
            If _currentIndex > 0 Then
                ' Type 1 makes Address2Fibu take its insert branch.
                If Not Address2Fibu(oNewAddress, 1, _addressService.oFilePath.GetDBPfad(DBArten.IZ)) Then Return False
            End If

            Return True

        Catch ex As Exception
            If oGrdSrv IsNot Nothing Then oGrdSrv.Dispose()
            ' Logged with the address service's message type and log file; the caller only
            ' receives False.
            ErrorLog(ex, "Fehler beim Hinzufügen der Adresse!" & vbNewLine & _
                     "Bei: '" & sFunction & "'", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, _
                     clsBnNETInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' nType selects the action in the backend chosen by _currentIndex: -1 deletes, 0 edits and 1
    ''' inserts. That field must already be set, as AddressAdd and AddressUpdate do. An AdressArt
    ''' other than 0 or 1, an unknown nType or a _currentIndex outside 1 to 3 leads to no call at
    ''' all and still returns True.
    ''' </summary>
    Friend Function Address2Fibu(ByVal oNewAddress As Adresse, ByVal nType As Integer, ByVal sAdrDBPath As String) As Boolean

        'Überträgt eine Adresse an die Finanzbuchhaltung

        Dim sFunction As String = ""

        Try
            sFunction = "Adressart prüfen"
            If oNewAddress.AdressArt = 0 Or oNewAddress.AdressArt = 1 Then
                Select Case nType
                    Case -1
                        If _currentIndex = 1 Then
                            'Ist VIS
                            sFunction = "Adresse aus FiBu löschen (vis)"
                            ' The VIS routines take the combined address number and sAdrDBPath,
                            ' whereas the SYSKA and SYSKAEuro routines receive the whole address
                            ' object, so the path is used only on the VIS branches.
                            If Not AddressBackendGateway.VIS_Delete(oNewAddress.AddressNumberCombined, sAdrDBPath) Then
                                Return False
                            End If
                        ElseIf _currentIndex = 2 Then
                            'Ist SYSKA
                            sFunction = "Adresse aus FiBu löschen (syska)"
                            If Not AddressBackendGateway.SYSKA_Delete(oNewAddress) Then Return False
                        ElseIf _currentIndex = 3 Then
                            'Ist Syskaeuro
                            sFunction = "Adresse aus FiBu löschen (syskaeuro)"
                            If Not AddressBackendGateway.SYSKAEuro_Delete(oNewAddress) Then Return False
                        End If
                    Case 0
                        If _currentIndex = 1 Then
                            'Ist VIS
                            sFunction = "Adresse in FiBu speichern"
                            If Not AddressBackendGateway.VIS_Edit(oNewAddress.AddressNumberCombined, sAdrDBPath) Then Return False
                        ElseIf _currentIndex = 2 Then
                            'Ist SYSKA
                            sFunction = "Adresse in FiBu speichern (syska)"
                            If Not AddressBackendGateway.SYSKA_Edit(oNewAddress) Then Return False
                        ElseIf _currentIndex = 3 Then
                            'Ist SYSKAEuro
                            sFunction = "Adresse in FiBu speichern (syskaeuro)"
                            If Not AddressBackendGateway.SYSKAEuro_Edit(oNewAddress) Then Return False
                        End If
                    Case 1
                        If _currentIndex = 1 Then
                            'Ist VIS
                            sFunction = "Adresse in FiBu anlegen"
                            If Not AddressBackendGateway.VIS_Insert(oNewAddress.AddressNumberCombined, sAdrDBPath) Then Return False
                        ElseIf _currentIndex = 2 Then
                            'Ist SYSKA
                            sFunction = "Adresse in FiBu anlegen (syska)"
                            If Not AddressBackendGateway.SYSKA_Insert(oNewAddress) Then Return False
                        ElseIf _currentIndex = 3 Then
                            'Ist SYSKAEuro
                            sFunction = "Adresse in FiBu anlegen (syskaeuro)"
                            If Not AddressBackendGateway.SYSKAEuro_Insert(oNewAddress) Then Return False
                        End If
                End Select
            End If

            Return True

        Catch ex As Exception
            ' Errors here are shown as a message only, with an exclamation icon, and are written
            ' to modMain.sLogFile, not to the address service's log file.
            ErrorLog(ex, "Fehler beim Aktualisieren der FiBu!" & vbNewLine & _
                     "Bei: '" & sFunction & "'", modErrorLog.enuLogType.Full, modErrorLog.enuMessageType.MessageOnly, MessageBoxIcon.Exclamation, _
                     clsBnNETInit.LoginInfo, modMain.APP_NAME, modMain.sLogFile)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as AddressAdd, except that it loads the stored version of the address
    ''' to pass its current number on, calls Update instead of Add and sends the change to the
    ''' backend as an edit (type 0).
    ''' </summary>
    Private Function AddressUpdate(ByVal oNewAddress As Adresse, ByVal bTextRech As Boolean) As Boolean

        Dim sFunction As String = ""
        Dim oGrdSrv As clsBnNETGrdSrv = Nothing

        Try
            sFunction = "Grunddaten auslesen"
            oGrdSrv = New clsBnNETGrdSrv
            oGrdSrv.init(clsBnNETInit.AppPath, clsBnNETInit.LoginInfo, clsBnNETInit.EigeneGrundDaten, "")

            sFunction = "Grunddaten für VIS auslesen"
            Dim sFibu As String = oGrdSrv.Lesen("FIBU0004", enumFeldtyp.Kurztext)
            ' Same mapping as in AddressAdd; the shared fields are recomputed on each call, so a
            ' change to the base data takes effect on the next add or update.
            If sFibu.ToUpper = "VIS" Then
                'Ist VIS-Version
                _currentIndex = 1
            ElseIf sFibu.ToUpper = "SYSKAOFCK" Then
                'Ist SYSKA-Version
                _currentIndex = 2
            ElseIf sFibu.ToUpper = "SYSKAEURO" Then
                'Ist SYSKAEuro-Version
                _currentIndex = 3
            Else
                _currentIndex = -1
            End If

            sFunction = "Grunddaten für Debitoren-Nummer auslesen"
            Dim sAlvedorIntern As String = oGrdSrv.Lesen("KWPINTERN", enumFeldtyp.Kurztext)
            If sAlvedorIntern = "1" Then bAlvedorIntern = True Else bAlvedorIntern = False
            Dim sRangeDebitoren As String = oGrdSrv.Lesen("ADRESS0005", enumFeldtyp.Kurztext)
            If sRangeDebitoren Is Nothing Or sRangeDebitoren = "" Then
                nDebitNrLen = enuDebitKreditNr.dk9Stellig
                bDebitNrAutoValue = True
            Else
                Select Case sRangeDebitoren.Substring(0, 1)
                    Case "5"
                        nDebitNrLen = enuDebitKreditNr.dk5Stellig
                    Case "6"
                        nDebitNrLen = enuDebitKreditNr.dk6Stellig
                    Case "7"
                        nDebitNrLen = enuDebitKreditNr.dk7Stellig
                    Case "8"
                        nDebitNrLen = enuDebitKreditNr.dk8Stellig
                    Case "9"
                        nDebitNrLen = enuDebitKreditNr.dk9Stellig
                    Case "f"
                        nDebitNrLen = enuDebitKreditNr.Fortlaufend
                        Dim sNewStartValue As String = sRangeDebitoren.Substring(2, sRangeDebitoren.Length - 2)
                        If sNewStartValue.Trim.Length = 0 Then
                            lDebitNrStartValue = 1
                        Else
                            lDebitNrStartValue = CLng(sNewStartValue)
                        End If
                    Case "D"
                        nDebitNrLen = enuDebitKreditNr.DATEV
                    Case Else
                        nDebitNrLen = enuDebitKreditNr.dk5Stellig
                End Select

                Select Case sRangeDebitoren.Substring(1, 1)
                    Case "0"
                        bDebitNrAutoValue = False
                    Case "1"
                        bDebitNrAutoValue = True
                    Case Else
                        bDebitNrAutoValue = True
                End Select

            End If

            sFunction = "Grunddaten für Kreditoren-Nummer auslesen"
            Dim sRangeKreditoren As String = oGrdSrv.Lesen("ADRESS0009", enumFeldtyp.Kurztext)
            If sRangeKreditoren Is Nothing Or sRangeKreditoren = "" Then
                nKreditNrLen = enuDebitKreditNr.dk9Stellig
                bKreditNrAutoValue = False
                lKreditNrStartValue = 1
            Else
                Select Case sRangeKreditoren.Substring(0, 1)
                    Case "5"
                        nKreditNrLen = enuDebitKreditNr.dk5Stellig
                    Case "6"
                        nKreditNrLen = enuDebitKreditNr.dk6Stellig
                    Case "7"
                        nKreditNrLen = enuDebitKreditNr.dk7Stellig
                    Case "8"
                        nKreditNrLen = enuDebitKreditNr.dk8Stellig
                    Case "9"
                        nKreditNrLen = enuDebitKreditNr.dk9Stellig
                    Case "f"
                        nKreditNrLen = enuDebitKreditNr.Fortlaufend
                        Dim sNewStartValue As String = sRangeKreditoren.Substring(2, sRangeKreditoren.Length - 2)
                        If sNewStartValue.Trim.Length = 0 Then
                            lKreditNrStartValue = 1
                        Else
                            lKreditNrStartValue = CLng(sNewStartValue)
                        End If
                    Case Else
                        nKreditNrLen = enuDebitKreditNr.dk9Stellig
                End Select

                Select Case sRangeKreditoren.Substring(1, 1)
                    Case "0"
                        bKreditNrAutoValue = False
                    Case "1"
                        bKreditNrAutoValue = True
                    Case Else
                        bKreditNrAutoValue = True
                End Select

            End If
            oGrdSrv.Dispose()
            oGrdSrv = Nothing

            ' A separate Adressen instance loads the address as currently stored, keeping this
            ' instance's own collection untouched; the stored debtor/creditor number is then taken
            ' from its first entry.
            Dim clsTmpAdress As New Adressen(_addressService)
            Call clsTmpAdress.Find(oNewAddress.AddressNumberCombined, enuAddressRange.AddressInfo)

            sFunction = "Debitoren-/Kreditorennummer ermitteln"
            ' Here the stored number is the second argument and the last argument is False, which
            ' is how this call differs from the one in AddressAdd.
            oNewAddress.DebitKreditNr = DebitKreditNrErmitteln(oNewAddress.DebitKreditNr.ToString,
                                                               clsTmpAdress(0).DebitKreditNr,
                                                               oNewAddress.AdressArt,
                                                               -1,
                                                               oNewAddress.AddressNumberAlpha,
                                                               _addressService.oFilePath.GetDBPfad(DBArten.IZ),
                                                               bAlvedorIntern, False)
            If oNewAddress.DebitKreditNr = -1 Then Return False

            sFunction = "Adresse ändern"
            If Not Me.Update(oNewAddress, enuAddressSave.AddressOnly, bTextRech) Then Return False

            sFunction = "Adresse an FiBu übergeben"
            If _currentIndex > 0 Then
                ' Type 0 selects the edit branch of Address2Fibu, and as on the add path it runs
                ' only for a recognised backend.
                If Not Address2Fibu(oNewAddress, 0, _addressService.oFilePath.GetDBPfad(DBArten.IZ)) Then Return False
            End If

            Return True

        Catch ex As Exception
            If oGrdSrv IsNot Nothing Then oGrdSrv.Dispose()
            ErrorLog(ex, "Fehler beim Ändern der Adresse!" & vbNewLine & _
                     "Bei: '" & sFunction & "'", modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, _
                     clsBnNETInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Deletes all contacts of the address given by its combined number. bDBAdressOpen records
    ''' whether dbAdressen was already open on entry, and only a connection opened here is closed
    ''' again, on success, on failure and in the Catch block, so a caller's open connection stays
    ''' usable.
    ''' </summary>
    Private Function KontakteDel(ByVal sAdrNrGes As String) As Boolean

        Dim bDBAdressOpen As Boolean

        Try
            If _addressService.SQL.dbAdressen Is Nothing Then
                ' If opening fails the method returns False without touching the connection.
                If Not _addressService.SQL.dbOpenAdress Then Return False
            Else
                bDBAdressOpen = True
            End If

            If Not _addressService.SQL.DeleteKontakte(sAdrNrGes) Then
                'Verbindung schließen
                If Not bDBAdressOpen Then
                    _addressService.SQL.dbAdressen.CloseDatabase()
                    _addressService.SQL.dbAdressen = Nothing
                End If
                Return False
            End If

            'Verbindung schließen
            If Not bDBAdressOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If


            Return True

        Catch ex As Exception
            ' The IsNot Nothing check covers an exception raised before or during opening, when
            ' there is nothing to close.
            If Not bDBAdressOpen AndAlso _addressService.SQL.dbAdressen IsNot Nothing Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            ErrorLog(ex, "Fehler beim Löschen aller bestehenden Kontakte zur Adresse '" & sAdrNrGes & "'!", _
                     modErrorLog.enuLogType.Full, AddressServer.nErrorMessageType, MessageBoxIcon.Error, _
                     clsBnNETInit.LoginInfo, modMain.APP_NAME, _addressService.sLogFile)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Writes the three main contact ids of the address in one SQL call, with the same
    ''' open-if-needed and close-only-what-was-opened handling as KontakteDel. There is no Try block
    ''' here, so exceptions from the SQL layer reach the caller.
    ''' </summary>
    Public Function UpdateHauptKontakte(ByVal sAdrNrGes As String, ByVal nKontakt1Id As Integer, ByVal nKontakt2Id As Integer, ByVal nKontakt3Id As Integer) As Boolean

        Dim bDBAdressOpen As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress Then Return False
        Else
            bDBAdressOpen = True
        End If

        If Not _addressService.SQL.UpdateAdressHauptKontakte(sAdrNrGes, nKontakt1Id, nKontakt2Id, nKontakt3Id) Then
            'Verbindung schließen
            If Not bDBAdressOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Verbindung schließen
        If Not bDBAdressOpen Then
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' nIndex is a position in m_Adressen, the addresses already loaded into this instance; the
    ''' database row is addressed through that entry's combined number.
    ''' </summary>
    Public Function UpdateZahlungsKondition(ByVal nIndex As Integer, ByVal nZahlungsKondition As Integer, ByVal sUser As String, ByVal dtDate As Date) As Boolean

        Dim bDBAdressOpen As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress Then Return False
        Else
            bDBAdressOpen = True
        End If

        ' The loaded entry is changed only after the database update succeeds, so on failure the
        ' object and the database both keep the old value.
        If Not _addressService.SQL.UpdateAdressZahlungsKondition(m_Adressen(nIndex).AddressNumberCombined, nZahlungsKondition, sUser, dtDate) Then
            'Verbindung schließen
            If Not bDBAdressOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Objekt aktualisieren
        Me.m_Adressen(nIndex).ZahlungsKondition = nZahlungsKondition

        'Verbindung schließen
        If Not bDBAdressOpen Then
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' Same pattern as UpdateZahlungsKondition, applied to the special factor: database first, then
    ''' the loaded entry at nIndex, with a connection closed only if it was opened here.
    ''' </summary>
    Public Function UpdateSonderFaktor(ByVal nIndex As Integer, _
                                       ByVal nSonderFaktor As Integer, _
                                       ByVal sUser As String, _
                                       ByVal dtDate As DateTime) As Boolean

        Dim bDBAdressOpen As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress Then Return False
        Else
            bDBAdressOpen = True
        End If

        If Not _addressService.SQL.UpdateAdressSonderFaktor(m_Adressen(nIndex).AddressNumberCombined, nSonderFaktor, sUser, dtDate) Then
            'Verbindung schließen
            If Not bDBAdressOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Objekt aktualisieren
        Me.m_Adressen(nIndex).SonderFaktor = nSonderFaktor

        'Verbindung schließen
        If Not bDBAdressOpen Then
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function
    ''' <summary>
    ''' Stores the general discount and the excluded cost types in one call, then mirrors both into
    ''' the loaded entry at nIndex.
    ''' </summary>
    Public Function UpdateGenerellerNachlass(ByVal nIndex As Integer, ByVal dNachlass As Double, ByVal sAusgenommeneKostenarten As String, ByVal sUser As String, ByVal dtDate As Date) As Boolean

        Dim bDBAdressOpen As Boolean

        If _addressService.SQL.dbAdressen Is Nothing Then
            If Not _addressService.SQL.dbOpenAdress Then Return False
        Else
            bDBAdressOpen = True
        End If

        ' sUser and the date are each passed twice, and the date is converted with ToString, so
        ' its text follows the current culture's format.
        If Not _addressService.SQL.UpdateAdressGenerellerNachlass(m_Adressen(nIndex).AddressNumberCombined,
                                                            dNachlass,
                                                            sAusgenommeneKostenarten,
                                                            sUser, dtDate.ToString,
                                                            sUser, dtDate.ToString) Then
            'Verbindung schließen
            If Not bDBAdressOpen Then
                _addressService.SQL.dbAdressen.CloseDatabase()
                _addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End If

        'Objekt aktualisieren
        Me.m_Adressen(nIndex).GenerellerNachlass = dNachlass
        ' Both fields are set only after a successful write, keeping the loaded entry in step with
        ' the database.
        Me.m_Adressen(nIndex).AusgenommeneKostenarten = sAusgenommeneKostenarten

        'Verbindung schließen
        If Not bDBAdressOpen Then
            _addressService.SQL.dbAdressen.CloseDatabase()
            _addressService.SQL.dbAdressen = Nothing
        End If

        Return True

    End Function

#End Region

End Class
