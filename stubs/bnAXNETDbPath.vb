' Stand-in for the maker's COM component bnAXNETDbPath.clsBnAxNETDbPath (CLSID
' 86D38646-12EA-4898-B5DA-365262588229): the file path of the base-data, personnel and address
' databases, answered through the DBConnect stand-in.
Imports System.Runtime.InteropServices
Imports ALVEDOR.Basics.bnNETDBConnect

Namespace bnAXNETDbPath

    Public Enum enuFileName
        Grunddaten_DB
        Personal_DB
        Adressen_DB
    End Enum

    <ComVisible(True), Guid("86D38646-12EA-4898-B5DA-365262588229")>
    Public Class clsBnAxNETDbPath
        Private ReadOnly m_oConnect As New DBConnect

        Public Function Init(ByVal sAppPath As String, ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean, ByVal bDemo As Boolean) As Boolean
            Return m_oConnect.Init(sAppPath, sLoginInfo, bEigeneGrundDaten)
        End Function

        Public Function FilePath(ByVal nFile As enuFileName) As String
            Select Case nFile
                Case enuFileName.Personal_DB : Return m_oConnect.GetDBPfad(DBArten.Personal)
                Case enuFileName.Adressen_DB : Return m_oConnect.GetDBPfad(DBArten.Adressen)
                Case Else : Return m_oConnect.GetDBPfad(DBArten.Grunddaten)
            End Select
        End Function
    End Class

End Namespace
