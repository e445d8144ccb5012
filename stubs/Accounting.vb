' Stand-ins for the accounting host programs that part 001 reaches late-bound through CreateObject
' (AddressBackendGateway.vb): bn2VIS.clsVarial, bn2SYSKA.clsSYSKA and bn2SYSKA.clsSYSKAEuro. They do no
' accounting: every call appends one readable line (time, class, method, arguments) to AppPath & "fibu.log",
' AppPath being the one init received, and answers as the caller expects (changeAdr / changeAdress: True).
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices

Namespace bn2VIS

    ''' <summary>The VIS accounting program. changeAdr's mode: 1 insert, 0 edit, -1 delete.</summary>
    <ComVisible(True), ProgId("bn2VIS.clsVarial")>
    Public Class clsVarial
        Inherits AccountingProgram

        Public Sub New()
            MyBase.New("bn2VIS.clsVarial")
        End Sub

        ''' <summary>Transfers the address sAdrNrGes of the database sDBPath; True = done.</summary>
        Public Function changeAdr(ByVal sAdrNrGes As String, ByVal sDBPath As String, ByVal nMode As Integer) As Boolean
            Write("changeAdr", Text(sAdrNrGes), Text(sDBPath), nMode & Meaning(nMode, "1=Neuanlage", "0=Änderung", "-1=Löschen"))
            Return True
        End Function
    End Class

End Namespace

Namespace bn2SYSKA

    ''' <summary>The SYSKA accounting program. changeAdress's mode: 1 insert, 2 edit, 3 delete.</summary>
    <ComVisible(True), ProgId("bn2SYSKA.clsSYSKA")>
    Public Class clsSYSKA
        Inherits AccountingProgram

        Public Sub New()
            MyBase.New("bn2SYSKA.clsSYSKA")
        End Sub

        Protected Sub New(ByVal sClass As String)
            MyBase.New(sClass)
        End Sub

        ''' <summary>Transfers an address object of part 001 (Adresse); True = done.</summary>
        Public Function changeAdress(ByVal oAdresse As Object, ByVal nMode As Integer) As Boolean
            Write("changeAdress", Address(oAdresse), nMode & Meaning(nMode, "1=Neuanlage", "2=Änderung", "3=Löschen"))
            Return True
        End Function
    End Class

    ''' <summary>The euro version of SYSKA: the same calls.</summary>
    <ComVisible(True), ProgId("bn2SYSKA.clsSYSKAEuro")>
    Public Class clsSYSKAEuro
        Inherits clsSYSKA

        Public Sub New()
            MyBase.New("bn2SYSKA.clsSYSKAEuro")
        End Sub
    End Class

End Namespace

''' <summary>
''' What every accounting program answers (init, showOPs), and its trace file: AppPath (from init) &amp;
''' "fibu.log".
''' </summary>
Public MustInherit Class AccountingProgram
    Private ReadOnly m_sClass As String
    Private m_sAppPath As String = ""

    Protected Sub New(ByVal sClass As String)
        m_sClass = sClass
    End Sub

    Public Function init(ByVal sLoginInfo As String, ByVal bEigeneGrundDaten As Boolean, ByVal sAppPath As String, ByVal sParam As String) As Boolean
        m_sAppPath = If(sAppPath, "")
        Write("init", Text(sLoginInfo), bEigeneGrundDaten.ToString(), Text(sAppPath), Text(sParam))
        Return True
    End Function

    ''' <summary>Shows the open items of an account (nMode 1 debtor, 2 creditor).</summary>
    Public Sub showOPs(ByVal sKontoNr As String, ByVal sParam1 As String, ByVal nMode As Integer, ByVal sParam2 As String)
        Write("showOPs", Text(sKontoNr), Text(sParam1), nMode & Meaning(nMode, "1=Debitor", "2=Kreditor"), Text(sParam2))
    End Sub

    ''' <summary>Appends "time class.method(arguments)"; a backslash in AppPath is a folder separator.</summary>
    Protected Sub Write(ByVal sMethod As String, ByVal ParamArray sArgs() As String)
        Dim sFile As String = (m_sAppPath & "fibu.log").Replace("\"c, Path.DirectorySeparatorChar)
        Dim sLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & " " &
                              m_sClass & "." & sMethod & "(" & String.Join(", ", sArgs) & ")"
        SyncLock GetType(AccountingProgram)
            File.AppendAllText(sFile, sLine & Environment.NewLine)
        End SyncLock
    End Sub

    Protected Shared Function Text(ByVal s As String) As String
        If s Is Nothing Then Return "Nothing"
        Return """" & s.Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n") & """"
    End Function

    Protected Shared Function Meaning(ByVal nMode As Integer, ByVal ParamArray sMeanings() As String) As String
        For Each s As String In sMeanings
            If s.StartsWith(nMode & "=", StringComparison.Ordinal) Then Return " (" & s.Substring(s.IndexOf("="c) + 1) & ")"
        Next
        Return " (?)"
    End Function

    ''' <summary>An address of part 001 as "Adresse AdrNrGes 'Name'" (its AddressNumberCombined and Name).</summary>
    Protected Shared Function Address(ByVal oAdresse As Object) As String
        If oAdresse Is Nothing Then Return "Nothing"
        Return "Adresse " & Member(oAdresse, "AddressNumberCombined") & " " & Member(oAdresse, "Name")
    End Function

    Private Shared Function Member(ByVal o As Object, ByVal sName As String) As String
        Try
            Return Text(CStr(CallByName(o, sName, CallType.Get)))
        Catch ex As Exception
            Return "?" & sName
        End Try
    End Function
End Class
