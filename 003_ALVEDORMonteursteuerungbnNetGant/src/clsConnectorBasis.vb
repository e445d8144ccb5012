' Provides shared helpers for the connector classes: a database path object built on first use, a
' logging switch read from an INI file, reflection-based copying between objects of matching
' member names, and a call log kept in a database table. LogFunction checks LogingEnabled and
' reads the current stack. It passes the caller and that caller's caller to WriteIntoDB, which
' uses dbPathProgramme to find the Grunddaten database and insert or count a ConnectorLog row. The
' two Shared fields hold the cached path object and logging flag for the whole process.
Imports ALVEDOR.Common.bnNETBasis
Imports ALVEDOR.Basics.bnNETBasis
Imports ALVEDOR.Basics
Imports bnAXNETDbPath

Friend Class clsConnectorBasis

    ''' <summary>
    ''' Created on the first read of dbPathProgramme and reused for every later call.
    ''' </summary>
    Private Shared _dbPathProgramme As clsBnAxNETDbPath = Nothing
    ''' <summary>
    ''' Cached result of the INI lookup done in LogingEnabled.
    ''' </summary>
    Private Shared _bLogingEnabled As Boolean = False
#If Not KERNEL32_STANDIN Then
    ''' <summary>
    ''' ANSI Win32 INI reader; it writes at most nSize characters into the StringBuilder and falls
    ''' back to lpDefault when the key is missing.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
#End If

    Friend Shared ReadOnly Property dbPathProgramme As clsBnAxNETDbPath
        Get
            If _dbPathProgramme Is Nothing Then
                ' The COM class is located by its CLSID at runtime rather than through a
                ' compile-time reference. It is then initialised with the application path, login
                ' info and base data from clsBnNETInit.
                Dim cid As New System.Guid("86D38646-12EA-4898-B5DA-365262588229")
                Dim ty As System.Type = System.Type.GetTypeFromCLSID(cid)
                _dbPathProgramme = Activator.CreateInstance(ty)
                _dbPathProgramme.Init(clsBnNETInit.AppPath, clsBnNETInit.LoginInfo, clsBnNETInit.EigeneGrundDaten, False)
            End If
            Return _dbPathProgramme
        End Get
    End Property

    Friend Shared ReadOnly Property LogingEnabled As Boolean
        Get
            ' Once the flag is True it is returned without touching the file. While it is False,
            ' each read re-reads bncontrl.ini, so setting Logging to 1 takes effect without a
            ' restart.
            If Not _bLogingEnabled Then
                Dim sEnabled = IniRead("ALVEDOR", "Logging", "0", clsBnNETInit.AppPath & "bncontrl.ini")
                ' Only the exact text "1" enables logging; a missing key yields the default "0".
                If sEnabled = "1" Then
                    _bLogingEnabled = True
                Else
                    _bLogingEnabled = False
                End If
            Else
                Return _bLogingEnabled
            End If
            Return _bLogingEnabled
        End Get
    End Property

    Private Shared Function IniRead(ByVal sSection As String, ByVal sKey As String, ByVal sDefault As String, ByVal sFileName As String) As String
        ' Values longer than the 255-character buffer come back cut short.
        Dim sRetVal As New System.Text.StringBuilder(255)
        Dim Rtn As Integer
        Rtn = GetPrivateProfileString(sSection, sKey, sDefault, sRetVal, sRetVal.Capacity, sFileName)
        IniRead = sRetVal.ToString
    End Function

    ''' <summary>
    ''' Copies values from oInput to oOutput wherever a member name matches, first across properties
    ''' (public and non-public), then across fields.
    ''' </summary>
    Public Shared Function HardCopyObject(ByRef oInput As Object, ByRef oOutput As Object) As Object
        Dim i As Integer
        Dim i2 As Integer
        Dim k As Integer

        ' PROPERTIES INPUTOBJEKT
        Dim t1 As System.Type = oInput.GetType
        Dim Props As System.Reflection.PropertyInfo() = t1.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' PROPERTIES OUTPUTOBJEKT
        Dim t1_2 As System.Type = oOutput.GetType
        Dim Props_2 As System.Reflection.PropertyInfo() = t1_2.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' FIELDS INPUTOBJEKT
        Dim t1_3 As System.Type = oInput.GetType
        Dim fields As System.Reflection.FieldInfo() = t1_3.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' FIELDS OUTPUTOBJEKT
        Dim t1_4 As System.Type = oOutput.GetType
        Dim fields_2 As System.Reflection.FieldInfo() = t1_4.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)


        Dim piProp As Reflection.PropertyInfo
        Dim fiFiel As Reflection.FieldInfo

        'DATENGEBEN PER PROPERTIES
        k = Props_2.Length
        i = 0
        i2 = 0
        For Each piProp In Props
            ' The scan over output members starts at the input member's own index and wraps with
            ' Mod k. For example, input index 2 with k = 5 checks 2, 3, 4, 0, 1, so types
            ' declaring members in the same order match on the first try. With k = 0 the range is
            ' empty and nothing is copied.
            For i = i2 To k + i2 - 1
                ' Only readable input properties and output properties that can be both read and
                ' written take part.
                If piProp.CanRead And Props_2(i Mod k).CanRead And Props_2(i Mod k).CanWrite Then
                    If piProp.Name = Props_2(i Mod k).Name Then
                        ' A same-named property of an incompatible type makes SetValue throw,
                        ' ending the copy part-way.
                        Props_2(i Mod k).SetValue(oOutput, piProp.GetValue(oInput, Nothing), Nothing)
                        Exit For
                    End If
                End If
            Next i
            i2 = i2 + 1
        Next piProp


        'DATENGEBEN PER FIELDS
        k = fields_2.Length
        i = 0
        i2 = 0
        ' Fields are written after properties, so where a field backs a property its value is the
        ' one that ends up in the output.
        For Each fiFiel In fields
            For i = i2 To k + i2 - 1
                If fiFiel.Name = fields_2(i Mod k).Name Then
                    fields_2(i Mod k).SetValue(oOutput, fiFiel.GetValue(oInput))
                    Exit For
                End If

            Next i
            i2 = i2 + 1
        Next fiFiel



        Return True

    End Function

    ''' <summary>
    ''' Runs the same property pass as HardCopyObject.
    ''' </summary>
    Public Shared Function CopyObject(ByRef oInput As Object, ByRef oOutput As Object) As Object

        Dim i As Integer
        Dim i2 As Integer
        Dim k As Integer

        ' PROPERTIES INPUTOBJEKT
        Dim t1 As System.Type = oInput.GetType
        Dim Props As System.Reflection.PropertyInfo() = t1.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' PROPERTIES OUTPUTOBJEKT
        Dim t1_2 As System.Type = oOutput.GetType
        Dim Props_2 As System.Reflection.PropertyInfo() = t1_2.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' FIELDS INPUTOBJEKT
        Dim t1_3 As System.Type = oInput.GetType
        Dim fields As System.Reflection.FieldInfo() = t1_3.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        ' FIELDS OUTPUTOBJEKT
        Dim t1_4 As System.Type = oOutput.GetType
        ' The output side of the second pass is the output object's properties, so input fields
        ' are copied into output properties of the same name.
        Dim fields_2 As System.Reflection.PropertyInfo() = t1_4.GetProperties(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)

        Dim piProp As Reflection.PropertyInfo
        Dim fiFiel As Reflection.FieldInfo

        'DATENGEBEN PER PROPERTIES
        k = Props_2.Length
        i = 0
        i2 = 0
        For Each piProp In Props
            For i = i2 To k + i2 - 1
                If piProp.CanRead And Props_2(i Mod k).CanRead And Props_2(i Mod k).CanWrite Then
                    If piProp.Name = Props_2(i Mod k).Name Then
                        Props_2(i Mod k).SetValue(oOutput, piProp.GetValue(oInput, Nothing), Nothing)
                        Exit For
                    End If
                End If
            Next i
            i2 = i2 + 1
        Next piProp


        'DATENGEBEN PER FIELDS
        k = fields_2.Length
        i = 0
        i2 = 0
        For Each fiFiel In fields
            For i = i2 To k + i2 - 1
                If fiFiel.Name = fields_2(i Mod k).Name Then
                    fields_2(i Mod k).SetValue(oOutput, fiFiel.GetValue(oInput), Nothing)
                    ' After a match, the next scan starts past the matched position and then moves
                    ' one more. For example, a match at 3 makes the next input member's scan begin
                    ' at 5.
                    i2 = i + 1
                    Exit For
                End If
            Next i
            i2 = i2 + 1
        Next fiFiel

        Return True

    End Function

    Public Shared Function getBinPath() As String
        ' "bin\" is appended directly, so the returned path ends with a backslash.
        getBinPath = clsBnNETRessources.BNWINLOCAL_PATH & "bin\"
    End Function

#Region "CONNECTOR LOG DB"
    Public Shared Sub LogFunction(ByRef sFunctionName As String, ByRef sParameters As String)
        If LogingEnabled Then
            ' Frame 0 is this method, frame 1 the connector method that called it, and frame 2 the
            ' code that called that method.
            Dim st As System.Diagnostics.StackTrace = New System.Diagnostics.StackTrace(True)
            Dim log As New List(Of String)
            log.Add(String.Format("Log: Method: {0} , Parameters: {1}", sFunctionName, sParameters))

            ' Both frames 1 and 2 must exist before their methods and declaring types are
            ' recorded.
            If st.FrameCount > 2 Then
                WriteIntoDB(st.GetFrame(1).GetMethod.ToString(), st.GetFrame(1).GetMethod.DeclaringType.FullName, st.GetFrame(2).GetMethod.ToString(), st.GetFrame(2).GetMethod.DeclaringType.FullName)
            End If
        End If
    End Sub

    Public Shared Sub AppendToLogFile(ByRef sLine As List(Of String))
        Dim file As System.IO.StreamWriter
        ' AppendText creates the file if it is missing and appends otherwise; the folder itself
        ' must already exist.
        file = System.IO.File.AppendText("C:\tmp\Log\Logfile.txt")
        For Each sEntry As String In sLine
            file.WriteLine(sEntry)
        Next
        file.Flush()
        file.Close()
    End Sub

    ''' <summary>
    ''' Keeps one ConnectorLog row per distinct combination of the four strings. The first
    ''' occurrence inserts the row with Count 1 and the current time, and later ones only increment
    ''' Count, so Timestamp keeps the first call's time.
    ''' </summary>
    Private Shared Sub WriteIntoDB(ByVal sConnectorFunction As String, ByVal sConnectorType As String, ByVal sCallingFunction As String, ByVal sCallingType As String)
        Dim dbPath = dbPathProgramme()
        Dim sPath As String = ""
        Dim conndb As bnNETDbConn.clsConnDB = Nothing
        Dim connrs As bnNETDbConn.clsConnRS = Nothing
        Dim sSQL As String
        Dim i2 As Short
        Dim sPathGrunddatenDB As String = ""

        sPath = dbPathProgramme.FilePath(bnAXNETDbPath.enuFileName.Grunddaten_DB)

        connrs = Nothing
        conndb = Nothing

        Try

            conndb = New bnNETDbConn.clsConnDB
            connrs = New bnNETDbConn.clsConnRS
            ' The Grunddaten database file is located through the shared COM path object.
            sPathGrunddatenDB = clsConnectorBasis.dbPathProgramme().FilePath(bnAXNETDbPath.enuFileName.Grunddaten_DB)
            Try
                conndb.OpenDatabase(sPathGrunddatenDB, i2, False)
            Catch ex As Exception
                Throw
            End Try
            connrs.Database = conndb


            sSQL = "SELECT * "
            sSQL = sSQL & " FROM [ConnectorLog]"
            ' Single quotes are doubled so that method signatures containing apostrophes stay
            ' inside the SQL string literals.
            sSQL = sSQL & "   where ConnectorFunction='" & Replace(sConnectorFunction, "'", "''") & "' and ConnectorType='" & Replace(sConnectorType, "'", "''") & "' and "
            sSQL = sSQL & "CallingFunction= '" & Replace(sCallingFunction, "'", "''") & "' and CallingType='" & Replace(sCallingType, "'", "''") & "'"
            connrs.SQL(sSQL, "ConnetorLog", i2)

            ' EOF right after the query means no row exists yet for this combination.
            If connrs.EOF Then
                connrs.AddNew()
                connrs.Field("ConnectorFunction") = sConnectorFunction
                connrs.Field("ConnectorType") = sConnectorType
                connrs.Field("CallingFunction") = sCallingFunction
                connrs.Field("CallingType") = sCallingType
                connrs.Field("Timestamp") = Now
                connrs.Field("Count") = 1
            Else
                ' Only the first matching row is incremented.
                connrs.Field("Count") += 1
            End If
            connrs.Update()
        Catch ex As Exception
            Throw ex
        Finally
            ' The recordset is released before the database it depends on is closed.
            If Not (connrs Is Nothing) Then
                connrs.Dispose()
            End If
            If Not (conndb Is Nothing) Then
                conndb.CloseDatabase()
                conndb.Dispose()
            End If
        End Try
    End Sub

#End Region

End Class
