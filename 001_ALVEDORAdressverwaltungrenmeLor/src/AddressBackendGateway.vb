' Routes address operations from the application to three external backends, each reached through
' a late-bound COM object held in a shared field. Every public method first calls the matching
' initializer, which creates and initializes its object only while the field is still Nothing, so
' one instance per backend is reused across calls. The SYSKA and SYSKA-Euro paths pass an Adresse
' object to changeAdress, while the VIS path passes an address number and database path to
' changeAdr. Each result is converted with CBool.
Option Explicit On

Imports ALVEDOR.Common

Friend Class AddressBackendGateway

    ''' <summary>
    ''' Shared by all callers: each is set once by its initializer and is never cleared in this
    ''' class.
    ''' </summary>
    Private Shared oSyska As Object
    Private Shared oSysKaEuro As Object
    Private Shared oVIS As Object

#Region "SysKa & VIS Defines"
    ''' <summary>
    ''' Calling methods on an Object-typed field relies on late binding, which needs Option Strict
    ''' off. init receives the login info, own base data and application path, with an empty fourth
    ''' argument.
    ''' </summary>
    Private Shared Sub VIS_Initialize()

        If oVIS Is Nothing Then
            oVIS = CreateObject("bn2VIS.clsVarial")
            oVIS.init(bnNETBasis.clsBnNETInit.LoginInfo, bnNETBasis.clsBnNETInit.EigeneGrundDaten, bnNETBasis.clsBnNETInit.AppPath, "")
        End If

    End Sub

    Private Shared Sub SYSKA_Initialize()

        If oSyska Is Nothing Then
            oSyska = CreateObject("bn2SYSKA.clsSYSKA")
            oSyska.init(bnNETBasis.clsBnNETInit.LoginInfo, bnNETBasis.clsBnNETInit.EigeneGrundDaten, bnNETBasis.clsBnNETInit.AppPath, "")
        End If

    End Sub

    Private Shared Sub SYSKAEuro_Initialize()

        If oSysKaEuro Is Nothing Then
            oSysKaEuro = CreateObject("bn2SYSKA.clsSYSKAEuro")
            oSysKaEuro.init(bnNETBasis.clsBnNETInit.LoginInfo, bnNETBasis.clsBnNETInit.EigeneGrundDaten, bnNETBasis.clsBnNETInit.AppPath, "")
        End If

    End Sub

#End Region

    ''' <summary>
    ''' An nAdressArt of 0 passes 1 to showOPs, and any other value, such as 1 or -1, passes 2. The
    ''' two methods below use the same mapping.
    ''' </summary>
    Friend Shared Sub VIS_ShowOps(ByVal nAdressArt As Integer, ByVal sDebitKreditNr As String)

        VIS_Initialize()

        If nAdressArt = 0 Then
            oVIS.showOPs(sDebitKreditNr, "", 1, "")
        Else
            oVIS.showOPs(sDebitKreditNr, "", 2, "")
        End If

    End Sub

    Friend Shared Sub SYSKA_ShowOps(ByVal nAdressArt As Integer, ByVal sDebitKreditNr As String)

        SYSKA_Initialize()

        If nAdressArt = 0 Then
            oSyska.showOPs(sDebitKreditNr, "", 1, "")
        Else
            oSyska.showOPs(sDebitKreditNr, "", 2, "")
        End If

    End Sub

    Friend Shared Sub SYSKAEuro_ShowOps(ByVal nAdressArt As Integer, ByVal sDebitKreditNr As String)

        SYSKAEuro_Initialize()

        If nAdressArt = 0 Then
            oSysKaEuro.showOPs(sDebitKreditNr, "", 1, "")
        Else
            oSysKaEuro.showOPs(sDebitKreditNr, "", 2, "")
        End If

    End Sub

    ''' <summary>
    ''' VIS takes the mode as the third argument of changeAdr: 1 here, 0 in VIS_Edit and -1 in
    ''' VIS_Delete.
    ''' </summary>
    Friend Shared Function VIS_Insert(ByVal sAdrNrGes As String, ByVal sAdrDBPath As String) As Boolean

        VIS_Initialize()

        Return CBool(oVIS.changeAdr(sAdrNrGes, sAdrDBPath, 1))

    End Function

    ''' <summary>
    ''' The SYSKA backends number their modes differently from VIS: 1 for insert, 2 for edit, 3 for
    ''' delete. An edit therefore sends 2 here but 0 to VIS.
    ''' </summary>
    Friend Shared Function SYSKA_Insert(ByVal oNewAddress As Adresse) As Boolean

        SYSKA_Initialize()

        Return CBool(oSyska.changeAdress(oNewAddress, 1))

    End Function

    Friend Shared Function SYSKAEuro_Insert(ByVal oNewAddress As Adresse) As Boolean

        SYSKAEuro_Initialize()

        Return CBool(oSysKaEuro.changeAdress(oNewAddress, 1))

    End Function

    Friend Shared Function VIS_Edit(ByVal sAdrNrGes As String, ByVal sAdrDBPath As String) As Boolean

        VIS_Initialize()

        Return CBool(oVIS.changeAdr(sAdrNrGes, sAdrDBPath, 0))

    End Function

    Friend Shared Function SYSKA_Edit(ByVal oNewAddress As Adresse) As Boolean

        SYSKA_Initialize()

        Return CBool(oSyska.changeAdress(oNewAddress, 2))

    End Function

    Friend Shared Function SYSKAEuro_Edit(ByVal oNewAddress As Adresse) As Boolean

        SYSKAEuro_Initialize()

        Return CBool(oSysKaEuro.changeAdress(oNewAddress, 2))

    End Function

    Friend Shared Function VIS_Delete(ByVal sAdrNrGes As String, ByVal sAdrDBPath As String) As Boolean

        VIS_Initialize()

        Return CBool(oVIS.changeAdr(sAdrNrGes, sAdrDBPath, -1))

    End Function

    ''' <summary>
    ''' The delete call hands the whole Adresse object to changeAdress with mode 3, not just an
    ''' address number.
    ''' </summary>
    Friend Shared Function SYSKA_Delete(ByVal oNewAddress As Adresse) As Boolean

        SYSKA_Initialize()

        Return CBool(oSyska.changeAdress(oNewAddress, 3))

    End Function

    Friend Shared Function SYSKAEuro_Delete(ByVal oNewAddress As Adresse) As Boolean

        SYSKAEuro_Initialize()

        Return CBool(oSysKaEuro.changeAdress(oNewAddress, 3))

    End Function

End Class
