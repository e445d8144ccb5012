''' <summary>
''' The address server's application-wide values, set by AddressServer.Init.
''' </summary>
Module modMain

    Friend APP_NAME As String = "Adress-Server"
    Friend sLogFile As String = "bnAdrSrv.log"
    Friend DemoVersion As Boolean

    ''' <summary>The host's login of the session, as AddressServer.Init stored it.</summary>
    Friend ReadOnly Property LoginInfo() As String
        Get
            Return ALVEDOR.Common.bnNETBasis.clsBnNETInit.LoginInfo
        End Get
    End Property

End Module
