' Stand-ins for the maker's WinForms base controls: the form ALVEDOR.Basics.Controls.bnNETForm.clsBnNETForm
' (a Form with an info panel lblStatus at its bottom) and the button
' ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton (a Button with its own images for the pressed and
' the disabled state, an info text shown in the form's info panel while the mouse is over it, and the
' style settings the designer writes). Only the members the move-appointment dialog's designer sets.
Imports System.Drawing

Namespace ALVEDOR.Basics.Controls.bnNETForm

    Public Class clsBnNETForm
        Inherits Form

        ''' <summary>The info panel: a status line docked at the bottom of the form.</summary>
        Protected Friend WithEvents lblStatus As Label
        Private m_bShowInfoPanel As Boolean

        Public Sub New()
            lblStatus = New Label With {.Name = "lblStatus", .Dock = DockStyle.Bottom, .Height = 22,
                                        .BorderStyle = BorderStyle.Fixed3D, .TextAlign = ContentAlignment.MiddleLeft, .Visible = False}
            Controls.Add(lblStatus)
        End Sub

        ''' <summary>Shows or hides the info panel.</summary>
        Public Property ShowInfoPanel As Boolean
            Get
                Return m_bShowInfoPanel
            End Get
            Set(value As Boolean)
                m_bShowInfoPanel = value
                lblStatus.Visible = value
            End Set
        End Property
    End Class

End Namespace

Namespace ALVEDOR.Basics.Controls.bnNETButton

    Public Class clsBnNETButton
        Inherits Button

        Public Enum enuAppearance
            Original
        End Enum

        Public Enum enuBnWinStyle
            bn_Standard
            bn_Flat
        End Enum

        Public Enum enuColorSchema
            bn_Schema_Blue
        End Enum

        ''' <summary>The framework's predefined buttons.</summary>
        Public Enum enuStandardButton
            None
            Save
            [Exit]
            Help
        End Enum

        Private m_oImage As Image
        Private m_oImageDisabled As Bitmap
        Private m_oImageDown As Bitmap
        Private m_bDown As Boolean
        Private m_nStyle As enuBnWinStyle
        Private m_bIsDefault As Boolean

        Public Property Appearance As enuAppearance
        Public Property ColorSchema As enuColorSchema
        Public Property StandardButton As enuStandardButton
        ''' <summary>Any object the caller attaches to the button.</summary>
        Public Property InfoObject As Object
        ''' <summary>Shown in the form's info panel while the mouse is over the button.</summary>
        Public Property InfoText As String
        ''' <summary>A state the caller keeps with the button.</summary>
        Public Property Value As Boolean

        Public Property bnWinStyle As enuBnWinStyle
            Get
                Return m_nStyle
            End Get
            Set(value As enuBnWinStyle)
                m_nStyle = value
                FlatStyle = If(value = enuBnWinStyle.bn_Flat, FlatStyle.Flat, FlatStyle.Standard)
            End Set
        End Property

        ''' <summary>The button of the form that Enter presses (the form's AcceptButton).</summary>
        Public Shadows Property IsDefault As Boolean
            Get
                Return m_bIsDefault
            End Get
            Set(value As Boolean)
                m_bIsDefault = value
                SetAcceptButton()
            End Set
        End Property

        Public Shadows Property Image As Image
            Get
                Return m_oImage
            End Get
            Set(value As Image)
                m_oImage = value
                ShowImage()
            End Set
        End Property

        Public Property ImageDisabled As Bitmap
            Get
                Return m_oImageDisabled
            End Get
            Set(value As Bitmap)
                m_oImageDisabled = value
                ShowImage()
            End Set
        End Property

        Public Property ImageDown As Bitmap
            Get
                Return m_oImageDown
            End Get
            Set(value As Bitmap)
                m_oImageDown = value
                ShowImage()
            End Set
        End Property

        Private Sub ShowImage()
            If Not Enabled AndAlso m_oImageDisabled IsNot Nothing Then
                MyBase.Image = m_oImageDisabled
            ElseIf m_bDown AndAlso m_oImageDown IsNot Nothing Then
                MyBase.Image = m_oImageDown
            Else
                MyBase.Image = m_oImage
            End If
        End Sub

        Private Sub SetAcceptButton()
            Dim oForm As Form = FindForm()
            If oForm Is Nothing Then Exit Sub
            If m_bIsDefault Then
                oForm.AcceptButton = Me
            ElseIf oForm.AcceptButton Is Me Then
                oForm.AcceptButton = Nothing
            End If
        End Sub

        Private Sub ShowInfo(ByVal sText As String)
            Dim oForm As ALVEDOR.Basics.Controls.bnNETForm.clsBnNETForm = TryCast(FindForm(), ALVEDOR.Basics.Controls.bnNETForm.clsBnNETForm)
            If oForm IsNot Nothing Then oForm.lblStatus.Text = sText
        End Sub

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            MyBase.OnParentChanged(e)
            If m_bIsDefault Then SetAcceptButton()
        End Sub

        Protected Overrides Sub OnEnabledChanged(e As EventArgs)
            MyBase.OnEnabledChanged(e)
            ShowImage()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            m_bDown = (e.Button = MouseButtons.Left)
            ShowImage()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            m_bDown = False
            ShowImage()
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            If Not String.IsNullOrEmpty(InfoText) Then ShowInfo(InfoText)
            MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            If Not String.IsNullOrEmpty(InfoText) Then ShowInfo("")
            MyBase.OnMouseLeave(e)
        End Sub
    End Class

End Namespace
