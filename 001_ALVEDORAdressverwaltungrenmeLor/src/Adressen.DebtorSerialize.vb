' Converts an address into a debtor and flattens an address into a delimited text record.
' Convert2Debitor first reads three settings through clsBnNETGrdSrv into class state
' (_currentIndex, nDebitNrLen, bDebitNrAutoValue, lDebitNrStartValue). It then gets a number from
' DebitKreditNrErmitteln, stores it with UpdateDebitNr, and runs TextRecherche and, if configured,
' Address2Fibu. The address database connection is closed at the end only when this method opened
' it. Serialize is independent of that state and writes a versioned, three-block string of the
' address fields.
Option Strict Off
Option Explicit On

Imports ALVEDOR.Basics.clsBasics
Imports ALVEDOR.Basics.bnNETDBConnect
Imports ALVEDOR.Basics.bnNETGrdSrv
Imports System.Windows.Forms
Imports ALVEDOR.Basics.enumDBMS_Type

Imports ALVEDOR.Basics.ADODB

Imports ALVEDOR.Common.bnNETBasis.clsBnNETInit



Partial Public Class Adressen

#Region " Properties "

#End Region

#Region " Member-Variablen "

#End Region

#Region " Private Funktionen "

#End Region

#Region " Öffentliche Funktionen "

    ''' <summary>
    ''' Returns True on success, and also when DebitKreditNrErmitteln yields "-1": in that case
    ''' nothing is changed in memory or in the database. Returns False when opening the database,
    ''' UpdateDebitNr or Address2Fibu fails, or when any exception is caught.
    ''' </summary>
    Public Function Convert2Debitor(ByRef oAdresse As Adresse) As Boolean
        Dim bRdSetOPen As Boolean
        Dim oGrundsrv As clsBnNETGrdSrv = Nothing

        Try
            ' Records whether the address database was already open on entry. Every cleanup path
            ' checks this flag, so a connection owned by the caller stays open and only one opened
            ' here gets closed.
            bRdSetOPen = Not Me._addressService.SQL.dbAdressen Is Nothing
            oGrundsrv = New clsBnNETGrdSrv
            Dim sControl, sEinstellung As String
            Dim bIntern As Boolean
            Dim sNewDebitNr As String

            With oGrundsrv
                ' The settings service must be initialised with the application path, login info
                ' and own base data before any Lesen call below.
                .init(ALVEDOR.Common.bnNETBasis.clsBnNETInit.AppPath, ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo,
                    ALVEDOR.Common.bnNETBasis.clsBnNETInit.EigeneGrundDaten, "")

                ' If Lesen returns Nothing here, the ToUpper call below throws, and the Catch
                ' returns False.
                sControl = .Lesen("FIBU0004", Nothing)

                ' Comparison ignores case because of ToUpper. Only a value above zero leads to
                ' Address2Fibu further down.
                Select Case sControl.ToUpper
                    Case "VIS"
                        Me._currentIndex = 1
                    Case "SYSKAOFCK"
                        Me._currentIndex = 2
                    Case "SYSKAEURO"
                        Me._currentIndex = 3
                    ' Any unlisted or empty value ends up here, so no Fibu transfer happens.
                    Case Else
                        Me._currentIndex = -1
                End Select

                ' The internal flag passed to DebitKreditNrErmitteln becomes True only for the
                ' exact string "1". A value like " 1" or "01" leaves it False.
                sEinstellung = .Lesen("KWPINTERN", Nothing)

                If sEinstellung = "1" Then
                    bIntern = True
                Else
                    bIntern = False
                End If


                ' The first character selects the number format and the second selects auto
                ' assignment. For the "f" mode, the text from the third character on is the start
                ' value. Example: "f1100" gives Fortlaufend, auto assignment True, start value
                ' 100.
                sControl = .Lesen("ADRESS0005", Nothing)

                ' Or evaluates both sides, but comparing Nothing with "" is True in VB. A missing
                ' setting therefore falls into this branch without an exception and gives 9 digits
                ' with auto assignment.
                If (sControl Is Nothing) Or sControl = "" Then
                    nDebitNrLen = enuDebitKreditNr.dk9Stellig
                    bDebitNrAutoValue = True
                Else
                    ' The comparison is case-sensitive, so "F" or "d" falls to Case Else (5
                    ' digits). A one-character setting makes Substring(1, 1) throw, and the Catch
                    ' returns False.
                    Select Case sControl.Substring(0, 1)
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
                        Case "f"            'fortlaufend
                            nDebitNrLen = enuDebitKreditNr.Fortlaufend
                            'Startwert ermitteln:
                            If sControl.Substring(2, sControl.Length - 2).Trim.Length = 0 Then
                                lDebitNrStartValue = 1
                            Else
                                ' A non-numeric remainder makes CLng throw, which ends in the
                                ' Catch with False.
                                lDebitNrStartValue = CLng(sControl.Substring(2, sControl.Length - 2))
                            End If
                        Case "D"
                            nDebitNrLen = enuDebitKreditNr.DATEV
                        Case "E"
                            nDebitNrLen = enuDebitKreditNr.DATEV6
                        Case "G"
                            nDebitNrLen = enuDebitKreditNr.DATEV7
                        Case Else
                            nDebitNrLen = enuDebitKreditNr.dk5Stellig
                    End Select

                    ' Only "0" switches auto assignment off. Any other second character switches
                    ' it on.
                    Select Case sControl.Substring(1, 1)
                        Case "0"
                            'KeineVergabe
                            bDebitNrAutoValue = False
                        Case "1"
                            'bei jedem Schritt Neuvergabe:
                            bDebitNrAutoValue = True
                        Case Else
                            bDebitNrAutoValue = True
                    End Select
                End If
            End With

            ' The service is disposed and cleared before the database work. This way the Catch
            ' does not dispose it a second time.
            oGrundsrv.Dispose()
            oGrundsrv = Nothing

            With oAdresse
                ' Receives the current DebitKreditNr, the alpha address number, the address
                ' database path and the internal flag. The result is turned into a string so it
                ' can be compared against the "-1" sentinel below.
                sNewDebitNr = DebitKreditNrErmitteln("", .DebitKreditNr, 0, -1, .AddressNumberAlpha,
                                Me._addressService.oFilePath.GetDBPfad(DBArten.Adressen), bIntern, False).ToString

                If sNewDebitNr <> "-1" Then

                    ' Opening happens only after a valid number exists. If dbOpenAdress fails,
                    ' nothing has been changed yet, so returning False needs no rollback.
                    If Me._addressService.SQL.dbAdressen Is Nothing Then
                        If Not Me._addressService.SQL.dbOpenAdress() Then
                            Return False
                        End If
                    Else
                        ' Redundant with the initial check, but it keeps the flag True whenever
                        ' the connection came from outside.
                        bRdSetOPen = True
                    End If

                    Dim nAdrArtGes As Integer
                    Dim nDebitNr As Integer
                    'Daten zur Sicherung:
                    nAdrArtGes = .AdressArt
                    nDebitNr = .DebitKreditNr

                    'Adresse umstellen auf Debitor:
                    .AdressArt = enuAdressArt.Debitor
                    ' CInt needs the returned number to fit an Integer, otherwise the conversion
                    ' throws into the Catch.
                    .DebitKreditNr = CInt(sNewDebitNr)

                    ' Writes the new number for the combined address number. The in-memory address
                    ' was switched first, so a failure must undo it in the lines below.
                    If Not Me._addressService.SQL.UpdateDebitNr(.AddressNumberCombined, sNewDebitNr) Then
                        ' The old values are always put back. The connection is closed only when
                        ' this method opened it.
                        'Daten zurücksetzen, falls SQL- Updates nicht erfolgreich waren:
                        .AdressArt = nAdrArtGes
                        .DebitKreditNr = nDebitNr

                        If Not bRdSetOPen Then

                            Me._addressService.SQL.dbAdressen.CloseDatabase()
                            Me._addressService.SQL.dbAdressen = Nothing
                        End If

                        Return False
                    End If

                    'Attribute und neue Text-Dateien erzeugen:
                    Call Me.TextRecherche(oAdresse)

                    ' At this point the new number is already stored in the database. A False from
                    ' Address2Fibu does not undo it.
                    If Me._currentIndex > 0 Then
                        ' Address2Fibu gets the changed address, 0, and the address database path.
                        ' It runs only after UpdateDebitNr and TextRecherche.
                        If Not Me.Address2Fibu(oAdresse, 0, Me._addressService.oFilePath.GetDBPfad(DBArten.Adressen)) Then
                            If Not bRdSetOPen Then
                                ' The two recordsets are released before the connection is closed,
                                ' matching the other cleanup paths.
                                rsDebitKreditNr = Nothing
                                rsDebitKreditNrMax = Nothing

                                If Not Me._addressService.SQL.dbAdressen Is Nothing Then
                                    Me._addressService.SQL.dbAdressen.CloseDatabase()
                                End If
                                Me._addressService.SQL.dbAdressen = Nothing
                            End If
                            Return False
                        End If
                    End If
                End If

                ' Shared exit cleanup, reached on success and on the "-1" path. The connection is
                ' closed only if this method opened it.
                If Not bRdSetOPen Then
                    rsDebitKreditNr = Nothing
                    rsDebitKreditNrMax = Nothing

                    If Not Me._addressService.SQL.dbAdressen Is Nothing Then
                        Me._addressService.SQL.dbAdressen.CloseDatabase()
                    End If
                    Me._addressService.SQL.dbAdressen = Nothing
                End If


            End With

            ' The Fibu transfer is skipped when _currentIndex is -1, and that still counts as
            ' success.
            Return True

        Catch ex As Exception
            ' The Catch cannot tell how far the work got. An exception after UpdateDebitNr still
            ' returns False, even though the new number is already stored.
            If oGrundsrv IsNot Nothing Then oGrundsrv.Dispose()
            If Not bRdSetOPen Then
                rsDebitKreditNr = Nothing
                rsDebitKreditNrMax = Nothing

                If Not Me._addressService.SQL.dbAdressen Is Nothing Then
                    Me._addressService.SQL.dbAdressen.CloseDatabase()
                End If
                Me._addressService.SQL.dbAdressen = Nothing
            End If
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Builds "V1.0|~|" + block 1 + "|~|" + block 2 + "|~|" + block 3, with fields inside each
    ''' block joined by "||". Field values are appended unescaped, so a reader that splits on these
    ''' separators depends on no value containing them. No exception is caught here; an empty
    ''' sub-array such as Anrede or Ort fails at index 0 and the exception reaches the caller.
    ''' </summary>
    Public Function Serialize(oAdresse As Adresse) As String
        ' The version tag comes first so a reader can choose the field layout before splitting the
        ' blocks.
        Dim sPara As String = "V1.0"
        Dim sReturn As String

        ' The field separator "||" is a substring of the block separator "|~|" only in its pipe
        ' characters. A reader should split on "|~|" first and then on "||".
        Dim sFTrenner As String = "||"
        Dim sRueckgabe As String = "|~|"

        sReturn = sPara & sRueckgabe
        With oAdresse
            ' The first field of each block has no leading separator. With Option Strict Off, &
            ' converts numbers, enums, dates and Booleans using the current culture's formatting.
            sReturn = sReturn & .AdressArt
            sReturn = sReturn & sFTrenner & .AddressNumberCombined
            sReturn = sReturn & sFTrenner & .AddressNumberAlpha
            sReturn = sReturn & sFTrenner & .AddressNumberNumeric

            ' Only element 0 is written for each array-like member such as Anrede, Ort and
            ' Briefanrede. Further entries are lost.
            sReturn = sReturn & sFTrenner & .Anrede(0).AnredeID
            sReturn = sReturn & sFTrenner & .Anrede(0).Anrede
            sReturn = sReturn & sFTrenner & .Anrede(0).Status
            sReturn = sReturn & sFTrenner & .Anrede(0).BriefAnredeID


            sReturn = sReturn & sFTrenner & .Vorname
            sReturn = sReturn & sFTrenner & .Name
            sReturn = sReturn & sFTrenner & .Zusatz
            sReturn = sReturn & sFTrenner & .Strasse
            sReturn = sReturn & sFTrenner & .StrassePstf

            ' Street address place and PO box place are written as two groups with the same five
            ' fields, in the same order.
            sReturn = sReturn & sFTrenner & .Ort(0).OrtId
            sReturn = sReturn & sFTrenner & .Ort(0).Land
            sReturn = sReturn & sFTrenner & .Ort(0).PLZ
            sReturn = sReturn & sFTrenner & .Ort(0).Ort
            sReturn = sReturn & sFTrenner & .Ort(0).Typ

            sReturn = sReturn & sFTrenner & .OrtPstf(0).OrtId
            sReturn = sReturn & sFTrenner & .OrtPstf(0).Land
            sReturn = sReturn & sFTrenner & .OrtPstf(0).PLZ
            sReturn = sReturn & sFTrenner & .OrtPstf(0).Ort
            sReturn = sReturn & sFTrenner & .OrtPstf(0).Typ

            ' Creation, change and last-access data are written as date/user pairs; the dates use
            ' culture-dependent text.
            sReturn = sReturn & sFTrenner & .DatumErfasst
            sReturn = sReturn & sFTrenner & .UserErfasst
            sReturn = sReturn & sFTrenner & .DatumÄnderung
            sReturn = sReturn & sFTrenner & .UserÄnderung
            sReturn = sReturn & sFTrenner & .DatumLetzterZugriff
            sReturn = sReturn & sFTrenner & .UserLetzterZugriff

            ' Closes block 1, which holds identity, salutation, name, street and audit fields.
            sReturn = sReturn & sRueckgabe

            ' Block 2 holds the blocking flag, tax, debtor number, letter salutation, selection,
            ' credit, bank and currency fields.
            sReturn = sReturn & .SperrVermerk
            sReturn = sReturn & sFTrenner & .SperrVermerkText
            sReturn = sReturn & sFTrenner & .UmsatzSteuerID
            sReturn = sReturn & sFTrenner & .MwStPflicht
            sReturn = sReturn & sFTrenner & .DebitKreditNr
            sReturn = sReturn & sFTrenner & .EigeneKundenNr
            sReturn = sReturn & sFTrenner & .Briefanrede(0).BriefAnredeID
            sReturn = sReturn & sFTrenner & .Briefanrede(0).BriefAnrede
            sReturn = sReturn & sFTrenner & .Briefanrede(0).Status

            ' Each Selekt group is written as id, text and index, Selekt1 before Selekt2.
            sReturn = sReturn & sFTrenner & .Selekt1(0).SelektId
            sReturn = sReturn & sFTrenner & .Selekt1(0).Selekt
            sReturn = sReturn & sFTrenner & .Selekt1(0).SelektIndex
            sReturn = sReturn & sFTrenner & .Selekt2(0).SelektId
            sReturn = sReturn & sFTrenner & .Selekt2(0).Selekt
            sReturn = sReturn & sFTrenner & .Selekt2(0).SelektIndex

            sReturn = sReturn & sFTrenner & .KreditLimit
            sReturn = sReturn & sFTrenner & .MahnSperre
            sReturn = sReturn & sFTrenner & .KST
            sReturn = sReturn & sFTrenner & .Hinweis
            sReturn = sReturn & sFTrenner & .KtoNr

            sReturn = sReturn & sFTrenner & .Bank(0).BankID
            sReturn = sReturn & sFTrenner & .Bank(0).BLZ
            sReturn = sReturn & sFTrenner & .Bank(0).Bank

            sReturn = sReturn & sFTrenner & .Waehrung

            ' Closes block 2. Block 3 starts with the five user fields.
            sReturn = sReturn & sRueckgabe
            sReturn = sReturn & .BenutzerFeld1
            sReturn = sReturn & sFTrenner & .BenutzerFeld2
            sReturn = sReturn & sFTrenner & .BenutzerFeld3
            sReturn = sReturn & sFTrenner & .BenutzerFeld4
            sReturn = sReturn & sFTrenner & .BenutzerFeld5

            sReturn = sReturn & sFTrenner & .InfoText
            sReturn = sReturn & sFTrenner & .SonderFaktor
            sReturn = sReturn & sFTrenner & .GenerellerNachlass
            sReturn = sReturn & sFTrenner & .ZahlungsKondition
            sReturn = sReturn & sFTrenner & .FibuStatus

            ' Every contact group has the same seven fields in the same order: id, combined
            ' address number, name, contact value, TelNrN, remark and contact type. The nine fixed
            ' groups (Kontakt1 to 3 and the Haupt* entries) come before the variable list.
            sReturn = sReturn & sFTrenner & .Kontakt1(0).KontaktID
            sReturn = sReturn & sFTrenner & .Kontakt1(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .Kontakt1(0).Name
            sReturn = sReturn & sFTrenner & .Kontakt1(0).Kontakt
            sReturn = sReturn & sFTrenner & .Kontakt1(0).TelNrN
            sReturn = sReturn & sFTrenner & .Kontakt1(0).Bemerkung
            sReturn = sReturn & sFTrenner & .Kontakt1(0).KontaktArt

            sReturn = sReturn & sFTrenner & .Kontakt2(0).KontaktID
            sReturn = sReturn & sFTrenner & .Kontakt2(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .Kontakt2(0).Name
            sReturn = sReturn & sFTrenner & .Kontakt2(0).Kontakt
            sReturn = sReturn & sFTrenner & .Kontakt2(0).TelNrN
            sReturn = sReturn & sFTrenner & .Kontakt2(0).Bemerkung
            sReturn = sReturn & sFTrenner & .Kontakt2(0).KontaktArt

            sReturn = sReturn & sFTrenner & .Kontakt3(0).KontaktID
            sReturn = sReturn & sFTrenner & .Kontakt3(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .Kontakt3(0).Name
            sReturn = sReturn & sFTrenner & .Kontakt3(0).Kontakt
            sReturn = sReturn & sFTrenner & .Kontakt3(0).TelNrN
            sReturn = sReturn & sFTrenner & .Kontakt3(0).Bemerkung
            sReturn = sReturn & sFTrenner & .Kontakt3(0).KontaktArt


            sReturn = sReturn & sFTrenner & .HauptTelefon(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).Name
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptTelefon(0).KontaktArt


            sReturn = sReturn & sFTrenner & .HauptFax(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptFax(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptFax(0).Name
            sReturn = sReturn & sFTrenner & .HauptFax(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptFax(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptFax(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptFax(0).KontaktArt


            sReturn = sReturn & sFTrenner & .HauptMail(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptMail(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptMail(0).Name
            sReturn = sReturn & sFTrenner & .HauptMail(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptMail(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptMail(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptMail(0).KontaktArt


            sReturn = sReturn & sFTrenner & .HauptMobil(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptMobil(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptMobil(0).Name
            sReturn = sReturn & sFTrenner & .HauptMobil(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptMobil(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptMobil(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptMobil(0).KontaktArt

            sReturn = sReturn & sFTrenner & .HauptInternet(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptInternet(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptInternet(0).Name
            sReturn = sReturn & sFTrenner & .HauptInternet(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptInternet(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptInternet(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptInternet(0).KontaktArt


            sReturn = sReturn & sFTrenner & .HauptInfo(0).KontaktID
            sReturn = sReturn & sFTrenner & .HauptInfo(0).AdrNrGes
            sReturn = sReturn & sFTrenner & .HauptInfo(0).Name
            sReturn = sReturn & sFTrenner & .HauptInfo(0).Kontakt
            sReturn = sReturn & sFTrenner & .HauptInfo(0).TelNrN
            sReturn = sReturn & sFTrenner & .HauptInfo(0).Bemerkung
            sReturn = sReturn & sFTrenner & .HauptInfo(0).KontaktArt

            ' The count is written before the entries so a reader knows how many seven-field
            ' groups follow. Example: two contacts give "||2" followed by 14 fields; zero contacts
            ' give "||0" and nothing after it.
            sReturn = sReturn & sFTrenner & .Kontakte.Count
            For i = 0 To .Kontakte.Count - 1
                sReturn = sReturn & sFTrenner & .Kontakte(i).KontaktID
                sReturn = sReturn & sFTrenner & .Kontakte(i).AdrNrGes
                sReturn = sReturn & sFTrenner & .Kontakte(i).Name
                sReturn = sReturn & sFTrenner & .Kontakte(i).Kontakt
                sReturn = sReturn & sFTrenner & .Kontakte(i).TelNrN
                sReturn = sReturn & sFTrenner & .Kontakte(i).Bemerkung
                sReturn = sReturn & sFTrenner & .Kontakte(i).KontaktArt
            Next

        End With

        ' No separator follows the last field, so the string ends right after the last contact's
        ' KontaktArt, or after the count when the list is empty.
        Return sReturn

    End Function


#End Region

End Class

#Region "Delegaten"


#End Region
