Imports System.IO

Module modErrorLog

#Region " Enumerationen "

    ''' <summary>
    ''' Controls how much is written to the file: None writes nothing, ErrorOnly writes the message
    ''' plus the exception text, and Full also adds source, target site and stack trace.
    ''' </summary>
    Friend Enum enuLogType
        None
        ErrorOnly
        Full
    End Enum

    ''' <summary>
    ''' Chooses what the message box shows; None shows no box at all.
    ''' </summary>
    Friend Enum enuMessageType
        None
        MessageOnly
        ErrorOnly
        MessageAndError
    End Enum

#End Region

#Region " Konstanten "
    Private Const LOGS As String = "log"
#End Region

    ''' <summary>
    ''' Joined directly with "log" and a backslash, so the log folder is this path immediately
    ''' followed by log\.
    ''' </summary>
    Private BNWINLOCAL As String = ALVEDOR.Basics.bnNETBasis.clsBnNETRessources.BNWINLOCAL_PATH
    ''' <summary>
    ''' When True, every message box is suppressed while file logging still runs.
    ''' </summary>
    Public bNoMessages As Boolean

    '   Die Errorlog Funktion................................................
    '   speichern aller Fehlermeldungen in einer 'Fehlerlog'-Datei
    Public Sub ErrorLog(ByVal oError As System.Exception, ByVal sMessage As String, ByVal nLogType As enuLogType, ByVal nMessageType As enuMessageType, ByVal nMessageIcon As MessageBoxIcon, ByVal sLoginInfo As String, ByVal sAppName As String, ByVal sLogFileName As String)
        Dim fstream As StreamWriter
        Dim sLogEntry As String
        Dim sLogDirectory As String

        If bNoMessages = False Then
            If nMessageType <> enuMessageType.None Then
                Select Case nMessageType

                    Case enuMessageType.MessageOnly ' Eigene Meldung (message)
                        MessageBox.Show(sMessage, sAppName, MessageBoxButtons.OK, nMessageIcon)


                    Case enuMessageType.ErrorOnly ' Fehlermeldung (err)
                        ' ErrorOnly and MessageAndError read oError.Message, so these message
                        ' types need a non-null exception.
                        MessageBox.Show(oError.Message, sAppName, MessageBoxButtons.OK, nMessageIcon)


                    Case enuMessageType.MessageAndError ' Beides anzeigen
                        MessageBox.Show(sMessage & vbNewLine & oError.Message, sAppName, MessageBoxButtons.OK, nMessageIcon)


                End Select
            End If
        End If

        sLogDirectory = ""

        ' The folder is created even when nLogType is None, so it exists after any call.
        sLogDirectory = BNWINLOCAL & LOGS & "\"
        If System.IO.Directory.Exists(sLogDirectory) = False Then
            System.IO.Directory.CreateDirectory(sLogDirectory)
        End If

        If nLogType <> enuLogType.None Then

            ' Opens the file in append mode, so each call adds an entry to the end of the named
            ' file and creates it if it is absent.
            fstream = New StreamWriter(sLogDirectory & sLogFileName, True)

            ' 1. Kopfaufbau - gleich
            sLogEntry = vbNewLine & "___________________________________________________________________________" & vbNewLine & vbNewLine & Now & " (" & sLoginInfo & ")" & vbNewLine & vbNewLine


            ' 2. Inhalt
            Select Case nLogType
                Case enuLogType.ErrorOnly ' Fehlermeldung
                    ' Both log types call oError.ToString, so any logging request needs a non-null
                    ' exception.
                    sLogEntry = sLogEntry & sMessage & vbNewLine & oError.ToString()

                Case enuLogType.Full ' detaillierte Fehlermeldung
                    sLogEntry = sLogEntry & sMessage & vbNewLine & oError.ToString & vbNewLine & _
                    vbNewLine & "Komponente:" & vbNewLine & oError.Source & vbNewLine & _
                    vbNewLine & "Prozedur:" & vbNewLine & Convert.ToString(oError.TargetSite) & vbNewLine & _
                    vbNewLine & "Aufrufliste:" & vbNewLine & oError.StackTrace

            End Select

            fstream.WriteLine(sLogEntry)
            fstream.Close()
        End If

        ' Clears only the local parameter copy, so the caller's reference is unaffected.
        oError = Nothing

        Exit Sub

    End Sub

End Module
