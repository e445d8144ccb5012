Module modRechte
    Public Benutzer As Integer
    Public Einstellungen As Integer
    Public Monteure As Integer
    Public Urlaubgenehmigt As Integer
    Public Stundenbuchung As Integer

    '    Rechte ist ein Wrapper der ComKomponente für Aufrufe aus alten Versionen

    Public Sub Rechte()
        ALVEDOR.Basics.bnNETBasis.clsBnNETUserRights.Init(AppPath, LoginInfo, BenutztEigeneGrdDaten)

        Benutzer = ALVEDOR.Basics.bnNETBasis.clsBnNETUserRights.GetUserRights(320)



    End Sub
End Module
