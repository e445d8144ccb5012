Imports ALVEDOR.Basics.bnNETDbConn

''' <summary>
''' The database access of the debtor / creditor numbering in modAdress: a connection of its own to
''' the address database at the path the caller gives, and the number queries on adrAdressen.
''' </summary>
Module modSQL

    Friend dbAdressen As clsConnDB
    Friend rsDebitKreditNr As clsConnRS
    Friend rsDebitKreditNrMax As clsConnRS

    Friend Function dbOpenAdress(ByVal sPath As String) As Boolean
        Dim nError As Short
        dbAdressen = New clsConnDB
        dbAdressen.OpenDatabase(sPath, nError, False, "", "")
        Return nError = 0
    End Function

    ''' <summary>The addresses of the type (0 debtor, 1 creditor) that hold the number.</summary>
    Friend Function QueryDebitKreditNr(ByVal sDebitKreditNr As String, ByVal nAdrArt As Integer) As Boolean
        Dim nError As Short
        rsDebitKreditNr = New clsConnRS
        rsDebitKreditNr.Database = dbAdressen
        rsDebitKreditNr.SQL("SELECT AdrNrGes FROM adrAdressen WHERE AdressArt = ? AND DebitKreditNr = ?", "DebitKreditNr", nError, 1, nAdrArt, CLng(Val(sDebitKreditNr)))
        Return nError = 0
    End Function

    ''' <summary>The highest number of the type and the address that holds it.</summary>
    Friend Function QueryDebitKreditNrMax(ByVal nAdrArt As Integer) As Boolean
        Dim nError As Short
        rsDebitKreditNrMax = New clsConnRS
        rsDebitKreditNrMax.Database = dbAdressen
        rsDebitKreditNrMax.SQL("SELECT TOP 1 DebitKreditNr AS DebitKreditNrMax, AdrNrGes AS AdrNrGesMax FROM adrAdressen WHERE AdressArt = ? ORDER BY DebitKreditNr DESC", "DebitKreditNrMax", nError, 1, nAdrArt)
        Return nError = 0
    End Function

End Module
