' Stand-ins for small shared types of the maker's framework: the address type of ALVEDOR.Basics.clsBasics
' and the login of the fenlaVio host (ALVEDOR.Common.fenlaVioBasis).
Namespace ALVEDOR.Basics

    Public Class clsBasics
        ''' <summary>The type of an address, as stored in adrAdressen.AdressArt.</summary>
        Public Enum enuAdressArt
            Debitor = 0
        End Enum
    End Class

End Namespace

Namespace ALVEDOR.Common.fenlaVioBasis

    Public Class clsFenlaVioInit
        ''' <summary>The login of the host's session.</summary>
        Public Shared ReadOnly Property LoginInfo As String
            Get
                Return ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo
            End Get
        End Property
    End Class

End Namespace
