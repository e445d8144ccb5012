''' <summary>
''' Opens a database through a clsConnDB kernel and binds a clsConnRS recordset to it.
''' ConnectToDBKernel appends "#" to the path before OpenDatabase and returns True only when
''' ErrorCode is zero afterwards. ConnectToRecordset then sets the recordset's Database to that
''' kernel, which is the order OpenUserTab follows.
''' </summary>
Module modConnDBConnect

#Region " ConnectToDBKernel "

    Public Function ConnectToDBKernel(ByVal dbPath As String, ByVal DBKernel As ALVEDOR.Basics.bnNETDbConn.clsConnDB, Optional ByVal ErrorCode As Short = 0, Optional ByVal dbReadOnly As Boolean = False, Optional ByVal UserName As String = "", Optional ByVal Password As String = "") As Boolean

        DBKernel.OpenDatabase(dbPath & "#", ErrorCode, dbReadOnly, UserName, Password)       ' Datenbank öffnen

        If ErrorCode <> 0 Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region " ConnectToRecordset "

    Public Sub ConnectToRecordset(ByVal DBKernel As ALVEDOR.Basics.bnNETDbConn.clsConnDB, ByVal RS As ALVEDOR.Basics.bnNETDbConn.clsConnRS)
        RS.Database = DBKernel
    End Sub

#End Region

End Module
