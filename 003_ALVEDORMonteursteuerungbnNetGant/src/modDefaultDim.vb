''' <summary>
''' Holds process-wide session settings in module-level fields behind Friend properties: the login
''' string, project type, demo flag, application path and own-master-data flag. The login string may
''' hold two tab-separated parts. FirmenID returns the part before the first tab and BenutzerID the
''' part after it, so "F1&lt;tab&gt;U7" gives FirmenID "F1" and BenutzerID "U7". Without a tab,
''' BenutzerID returns the whole string and FirmenID returns empty, and an empty string yields empty
''' for both. LoginInfo returns the raw string unchanged. GetUserRights reads BenutzerID, so the
''' setter has to run before rights are queried.
''' </summary>
Module modDefaultDim

    Private m_bBenutztEigeneGrdDaten As Boolean
    Private m_sBenutzerID As String
    Private m_sProjektArt As String
    Private m_bDemoVersion As Boolean
    Private m_sAppPath As String

    Friend Property BenutztEigeneGrdDaten() As Boolean
        Get
            BenutztEigeneGrdDaten = m_bBenutztEigeneGrdDaten
        End Get
        Set(ByVal Value As Boolean)
            m_bBenutztEigeneGrdDaten = Value
        End Set
    End Property

    Friend Property BenutzerID() As String
        Get
            Dim TempString() As String

            If m_sBenutzerID = "" Then
                BenutzerID = m_sBenutzerID
            Else
                TempString = Split(m_sBenutzerID, Chr(9))

                If UBound(TempString) > 0 Then
                    BenutzerID = TempString(1)
                Else
                    BenutzerID = TempString(0)
                End If
            End If
        End Get
        Set(ByVal Value As String)
            m_sBenutzerID = Value
        End Set
    End Property

    Friend ReadOnly Property FirmenID() As String
        Get
            Dim TempString() As String

            If m_sBenutzerID = "" Then
                FirmenID = ""
            Else
                TempString = Split(m_sBenutzerID, Chr(9))

                If UBound(TempString) > 0 Then
                    FirmenID = TempString(0)
                Else
                    FirmenID = ""
                End If
            End If
        End Get
    End Property

    Friend ReadOnly Property LoginInfo() As String
        Get
            LoginInfo = m_sBenutzerID
        End Get
    End Property

    Friend Property ProjektArt() As String
        Get
            ProjektArt = m_sProjektArt
        End Get
        Set(ByVal Value As String)
            m_sProjektArt = Value
        End Set
    End Property

    Friend Property DemoVersion() As Boolean
        Get
            DemoVersion = m_bDemoVersion
        End Get
        Set(ByVal Value As Boolean)
            m_bDemoVersion = Value
        End Set
    End Property

    Friend Property AppPath() As String
        Get
            AppPath = m_sAppPath
        End Get
        Set(ByVal Value As String)
            m_sAppPath = Value
        End Set
    End Property

End Module
