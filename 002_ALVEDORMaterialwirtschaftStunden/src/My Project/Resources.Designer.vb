Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The part's strings from Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ALVEDOR.Materialwirtschaft.Stundenerfassung.bnNetStdErfassungSrv.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>Caption of warning messages.</summary>
        Friend ReadOnly Property Capt_Achtung() As String
            Get
                Return ResourceManager.GetString("Capt_Achtung")
            End Get
        End Property
    End Module

End Namespace
