' Stand-in for the maker's ALVEDOR.Basics.bnNETDBConnect.DBConnect: the path of each kind of database.
' Every kind is the one file AppPath & "alvedor.db", unless AppPath & "bnContrl.ini", section
' [Datenbanken], names another for that kind (key = the DBArten member name).
Imports System.Text

Namespace ALVEDOR.Basics.bnNETDBConnect

    Public Enum DBArten
        Adressen
        Grunddaten
        dbAdr
        dbGrund
        IZ
        KU
        Personal
        DB_Personal
        DBStartup
        ConnEigeneGrund
        dbTools
        enuStdErfassung
        Wrkimport
        dbtAuftrag
        AlvedorTerminMonteur
        ConnInfoCenter
        DBGantt
        DB_MonteurSteuerung
        MonteurtermineDb
        TerminDB
        Termin_DB
        Termine
        dbTermine
        enMS
        enuMontStrgTermin
        Projekt
        Regie
        Wartung
        dbService
        AlvedorMobApp
        dbtSQL2
    End Enum

    Public Class DBConnect
        Implements IDisposable

        Private m_sAppPath As String = ""

        Public Function Init(ByVal sAppPath As String, ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean) As Boolean
            m_sAppPath = If(sAppPath, "")
            Return m_sAppPath <> ""
        End Function

        Public Function GetDBPfad(Optional ByVal nArt As DBArten = DBArten.Adressen) As String
            Dim sb As New StringBuilder(1024)
            kernel32.GetPrivateProfileString("Datenbanken", nArt.ToString(), "", sb, sb.Capacity, m_sAppPath & "bnContrl.ini")
            Return If(sb.Length > 0, sb.ToString(), m_sAppPath & "alvedor.db")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
