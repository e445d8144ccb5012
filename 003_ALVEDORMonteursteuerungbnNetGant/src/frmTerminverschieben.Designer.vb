Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTerminverschieben
    Inherits ALVEDOR.Basics.Controls.bnNETForm.clsBnNETForm
    
    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    
    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer
    
    'Hinweis: Die folgende Routine ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTerminverschieben))
        Me.jsccStartTime = New C1.Win.C1Input.C1DateEdit()
        Me.jsccEndTime = New C1.Win.C1Input.C1DateEdit()
        Me.jsccEndDate = New C1.Win.C1Input.C1DateEdit()
        Me.jsccStartDate = New C1.Win.C1Input.C1DateEdit()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.lblInterneBemerkung = New System.Windows.Forms.Label()
        Me.txtInterneBemerkung = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.jsccVersendezeitpunkt = New C1.Win.C1Input.C1DateEdit()
        Me.chkZeitpunkt = New System.Windows.Forms.CheckBox()
        Me.rdbSMS = New System.Windows.Forms.CheckBox()
        Me.bnnetschliessen = New ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton()
        Me.bnnetHilfe = New ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton()
        Me.bnnetspeichern = New ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        CType(Me.jsccStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.jsccEndTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.jsccEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.jsccStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.jsccVersendezeitpunkt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(0, 288)
        Me.lblStatus.Size = New System.Drawing.Size(678, 22)
        '
        'jsccStartTime
        '
        Me.jsccStartTime.BackColor = System.Drawing.Color.White
        Me.jsccStartTime.Calendar.ClearText = "&Löschen"
        Me.jsccStartTime.Calendar.DayNameLength = 1
        Me.jsccStartTime.Calendar.ShowWeekNumbers = True
        Me.jsccStartTime.Calendar.TodayText = "&Heute"
        Me.jsccStartTime.DropDownFormAlign = CType(3, C1.Win.C1Input.DropDownFormAlignmentEnum)
        Me.jsccStartTime.DropDownFormClassName = "ALVEDOR.Monteursteuerung.bnNetGanttSrv.C1DropDownFormTerminVon"
        Me.jsccStartTime.FormatType = CType(21, C1.Win.C1Input.FormatTypeEnum)
        Me.jsccStartTime.Location = New System.Drawing.Point(190, 33)
        Me.jsccStartTime.Name = "jsccStartTime"
        Me.jsccStartTime.Size = New System.Drawing.Size(80, 20)
        Me.jsccStartTime.TabIndex = 47
        Me.jsccStartTime.Tag = Nothing
        Me.jsccStartTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.jsccStartTime.TrimStart = True
        Me.jsccStartTime.Visible = False
        Me.jsccStartTime.VisibleButtons = CType(2, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'jsccEndTime
        '
        Me.jsccEndTime.BackColor = System.Drawing.Color.White
        Me.jsccEndTime.Calendar.ClearText = "&Löschen"
        Me.jsccEndTime.Calendar.DayNameLength = 1
        Me.jsccEndTime.Calendar.ShowWeekNumbers = True
        Me.jsccEndTime.Calendar.TodayText = "&Heute"
        Me.jsccEndTime.DropDownFormAlign = CType(3, C1.Win.C1Input.DropDownFormAlignmentEnum)
        Me.jsccEndTime.DropDownFormClassName = "ALVEDOR.Monteursteuerung.bnNetGanttSrv.C1DropDownFormTerminBis"
        Me.jsccEndTime.FormatType = CType(21, C1.Win.C1Input.FormatTypeEnum)
        Me.jsccEndTime.Location = New System.Drawing.Point(190, 57)
        Me.jsccEndTime.Name = "jsccEndTime"
        Me.jsccEndTime.Size = New System.Drawing.Size(80, 20)
        Me.jsccEndTime.TabIndex = 49
        Me.jsccEndTime.Tag = Nothing
        Me.jsccEndTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.jsccEndTime.TrimStart = True
        Me.jsccEndTime.Visible = False
        Me.jsccEndTime.VisibleButtons = CType(2, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'jsccEndDate
        '
        Me.jsccEndDate.BackColor = System.Drawing.Color.White
        Me.jsccEndDate.Calendar.ClearText = "&Löschen"
        Me.jsccEndDate.Calendar.DayNameLength = 1
        Me.jsccEndDate.Calendar.ShowClearButton = False
        Me.jsccEndDate.Calendar.ShowWeekNumbers = True
        Me.jsccEndDate.Calendar.TodayText = "&Heute"
        Me.jsccEndDate.CustomFormat = "dd/MM/yyyy"
        Me.jsccEndDate.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.jsccEndDate.Location = New System.Drawing.Point(86, 57)
        Me.jsccEndDate.Name = "jsccEndDate"
        Me.jsccEndDate.Size = New System.Drawing.Size(104, 20)
        Me.jsccEndDate.TabIndex = 48
        Me.jsccEndDate.Tag = Nothing
        Me.jsccEndDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.jsccEndDate.TrimStart = True
        Me.jsccEndDate.Visible = False
        Me.jsccEndDate.VisibleButtons = CType(2, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'jsccStartDate
        '
        Me.jsccStartDate.BackColor = System.Drawing.Color.White
        Me.jsccStartDate.Calendar.ClearText = "&Löschen"
        Me.jsccStartDate.Calendar.DayNameLength = 1
        Me.jsccStartDate.Calendar.ShowClearButton = False
        Me.jsccStartDate.Calendar.ShowWeekNumbers = True
        Me.jsccStartDate.Calendar.TodayText = "&Heute"
        Me.jsccStartDate.CustomFormat = "dd/MM/yyyy"
        Me.jsccStartDate.FormatType = C1.Win.C1Input.FormatTypeEnum.CustomFormat
        Me.jsccStartDate.Location = New System.Drawing.Point(86, 33)
        Me.jsccStartDate.Name = "jsccStartDate"
        Me.jsccStartDate.Size = New System.Drawing.Size(104, 20)
        Me.jsccStartDate.TabIndex = 46
        Me.jsccStartDate.Tag = Nothing
        Me.jsccStartDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.jsccStartDate.TrimStart = True
        Me.jsccStartDate.Visible = False
        Me.jsccStartDate.VisibleButtons = CType(2, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'label4
        '
        Me.label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label4.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label4.Location = New System.Drawing.Point(14, 60)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(64, 17)
        Me.label4.TabIndex = 51
        Me.label4.Text = "End Zeit:"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label3
        '
        Me.label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label3.Location = New System.Drawing.Point(14, 36)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(64, 17)
        Me.label3.TabIndex = 50
        Me.label3.Text = "Start Zeit:"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblInterneBemerkung
        '
        Me.lblInterneBemerkung.Location = New System.Drawing.Point(4, 43)
        Me.lblInterneBemerkung.Name = "lblInterneBemerkung"
        Me.lblInterneBemerkung.Size = New System.Drawing.Size(236, 23)
        Me.lblInterneBemerkung.TabIndex = 54
        Me.lblInterneBemerkung.Text = "Bemerkung:"
        Me.lblInterneBemerkung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtInterneBemerkung
        '
        Me.txtInterneBemerkung.Location = New System.Drawing.Point(5, 68)
        Me.txtInterneBemerkung.MaxLength = 255
        Me.txtInterneBemerkung.Multiline = True
        Me.txtInterneBemerkung.Name = "txtInterneBemerkung"
        Me.txtInterneBemerkung.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInterneBemerkung.Size = New System.Drawing.Size(488, 79)
        Me.txtInterneBemerkung.TabIndex = 53
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.jsccVersendezeitpunkt)
        Me.GroupBox1.Controls.Add(Me.chkZeitpunkt)
        Me.GroupBox1.Controls.Add(Me.rdbSMS)
        Me.GroupBox1.Controls.Add(Me.txtInterneBemerkung)
        Me.GroupBox1.Controls.Add(Me.lblInterneBemerkung)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 123)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(509, 153)
        Me.GroupBox1.TabIndex = 52
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Optionale Benachrichtigung"
        '
        'jsccVersendezeitpunkt
        '
        Me.jsccVersendezeitpunkt.BackColor = System.Drawing.Color.White
        Me.jsccVersendezeitpunkt.Calendar.ClearText = "&Löschen"
        Me.jsccVersendezeitpunkt.Calendar.DayNameLength = 1
        Me.jsccVersendezeitpunkt.Calendar.ShowWeekNumbers = True
        Me.jsccVersendezeitpunkt.Calendar.TodayText = "&Heute"
        Me.jsccVersendezeitpunkt.DropDownFormAlign = CType(3, C1.Win.C1Input.DropDownFormAlignmentEnum)
        Me.jsccVersendezeitpunkt.DropDownFormClassName = "ALVEDOR.Monteursteuerung.bnNetGanttSrv.C1DropDownFormTerminBis"
        Me.jsccVersendezeitpunkt.FormatType = CType(24, C1.Win.C1Input.FormatTypeEnum)
        Me.jsccVersendezeitpunkt.Location = New System.Drawing.Point(251, 42)
        Me.jsccVersendezeitpunkt.Name = "jsccVersendezeitpunkt"
        Me.jsccVersendezeitpunkt.Size = New System.Drawing.Size(145, 20)
        Me.jsccVersendezeitpunkt.TabIndex = 314
        Me.jsccVersendezeitpunkt.Tag = Nothing
        Me.jsccVersendezeitpunkt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.jsccVersendezeitpunkt.TrimStart = True
        Me.jsccVersendezeitpunkt.Visible = False
        Me.jsccVersendezeitpunkt.VisibleButtons = CType(1, C1.Win.C1Input.DropDownControlButtonFlags)
        '
        'chkZeitpunkt
        '
        Me.chkZeitpunkt.AutoSize = True
        Me.chkZeitpunkt.Location = New System.Drawing.Point(251, 22)
        Me.chkZeitpunkt.Name = "chkZeitpunkt"
        Me.chkZeitpunkt.Size = New System.Drawing.Size(122, 19)
        Me.chkZeitpunkt.TabIndex = 6
        Me.chkZeitpunkt.Text = "Abw. Versandzeit:"
        Me.chkZeitpunkt.UseVisualStyleBackColor = True
        Me.chkZeitpunkt.Visible = False
        '
        'rdbSMS
        '
        Me.rdbSMS.Location = New System.Drawing.Point(7, 18)
        Me.rdbSMS.Name = "rdbSMS"
        Me.rdbSMS.Size = New System.Drawing.Size(171, 24)
        Me.rdbSMS.TabIndex = 2
        Me.rdbSMS.Text = "SMS-Versand"
        Me.rdbSMS.UseVisualStyleBackColor = True
        '
        'bnnetschliessen
        '
        Me.bnnetschliessen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bnnetschliessen.Appearance = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuAppearance.Original
        Me.bnnetschliessen.BackColor = System.Drawing.SystemColors.Control
        Me.bnnetschliessen.bnWinStyle = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuBnWinStyle.bn_Flat
        Me.bnnetschliessen.CausesValidation = False
        Me.bnnetschliessen.ColorSchema = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuColorSchema.bn_Schema_Blue
        Me.bnnetschliessen.DialogResult = System.Windows.Forms.DialogResult.None
        Me.bnnetschliessen.Image = CType(resources.GetObject("bnnetschliessen.Image"), System.Drawing.Bitmap)
        Me.bnnetschliessen.ImageDisabled = CType(resources.GetObject("bnnetschliessen.ImageDisabled"), System.Drawing.Bitmap)
        Me.bnnetschliessen.ImageDown = CType(resources.GetObject("bnnetschliessen.ImageDown"), System.Drawing.Bitmap)
        Me.bnnetschliessen.InfoObject = Nothing
        Me.bnnetschliessen.InfoText = Nothing
        Me.bnnetschliessen.IsDefault = False
        Me.bnnetschliessen.Location = New System.Drawing.Point(560, 252)
        Me.bnnetschliessen.MaximumSize = New System.Drawing.Size(113, 29)
        Me.bnnetschliessen.MinimumSize = New System.Drawing.Size(113, 29)
        Me.bnnetschliessen.Name = "bnnetschliessen"
        Me.bnnetschliessen.Size = New System.Drawing.Size(113, 29)
        Me.bnnetschliessen.StandardButton = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuStandardButton.Exit
        Me.bnnetschliessen.TabIndex = 55
        Me.bnnetschliessen.Text = "Schli&eßen"
        Me.bnnetschliessen.Value = False
        '
        'bnnetHilfe
        '
        Me.bnnetHilfe.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bnnetHilfe.Appearance = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuAppearance.Original
        Me.bnnetHilfe.BackColor = System.Drawing.SystemColors.Control
        Me.bnnetHilfe.bnWinStyle = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuBnWinStyle.bn_Flat
        Me.bnnetHilfe.CausesValidation = False
        Me.bnnetHilfe.ColorSchema = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuColorSchema.bn_Schema_Blue
        Me.bnnetHilfe.DialogResult = System.Windows.Forms.DialogResult.None
        Me.bnnetHilfe.Image = CType(resources.GetObject("bnnetHilfe.Image"), System.Drawing.Bitmap)
        Me.bnnetHilfe.ImageDisabled = CType(resources.GetObject("bnnetHilfe.ImageDisabled"), System.Drawing.Bitmap)
        Me.bnnetHilfe.ImageDown = CType(resources.GetObject("bnnetHilfe.ImageDown"), System.Drawing.Bitmap)
        Me.bnnetHilfe.InfoObject = Nothing
        Me.bnnetHilfe.InfoText = Nothing
        Me.bnnetHilfe.IsDefault = False
        Me.bnnetHilfe.Location = New System.Drawing.Point(560, 221)
        Me.bnnetHilfe.MaximumSize = New System.Drawing.Size(113, 29)
        Me.bnnetHilfe.MinimumSize = New System.Drawing.Size(113, 29)
        Me.bnnetHilfe.Name = "bnnetHilfe"
        Me.bnnetHilfe.Size = New System.Drawing.Size(113, 29)
        Me.bnnetHilfe.StandardButton = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuStandardButton.Help
        Me.bnnetHilfe.TabIndex = 56
        Me.bnnetHilfe.Text = "&Hilfe"
        Me.bnnetHilfe.Value = False
        '
        'bnnetspeichern
        '
        Me.bnnetspeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bnnetspeichern.Appearance = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuAppearance.Original
        Me.bnnetspeichern.BackColor = System.Drawing.SystemColors.Control
        Me.bnnetspeichern.bnWinStyle = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuBnWinStyle.bn_Flat
        Me.bnnetspeichern.CausesValidation = False
        Me.bnnetspeichern.ColorSchema = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuColorSchema.bn_Schema_Blue
        Me.bnnetspeichern.DialogResult = System.Windows.Forms.DialogResult.None
        Me.bnnetspeichern.Image = CType(resources.GetObject("bnnetspeichern.Image"), System.Drawing.Bitmap)
        Me.bnnetspeichern.ImageDisabled = CType(resources.GetObject("bnnetspeichern.ImageDisabled"), System.Drawing.Bitmap)
        Me.bnnetspeichern.ImageDown = CType(resources.GetObject("bnnetspeichern.ImageDown"), System.Drawing.Bitmap)
        Me.bnnetspeichern.InfoObject = Nothing
        Me.bnnetspeichern.InfoText = Nothing
        Me.bnnetspeichern.IsDefault = False
        Me.bnnetspeichern.Location = New System.Drawing.Point(560, 169)
        Me.bnnetspeichern.MaximumSize = New System.Drawing.Size(113, 29)
        Me.bnnetspeichern.MinimumSize = New System.Drawing.Size(113, 29)
        Me.bnnetspeichern.Name = "bnnetspeichern"
        Me.bnnetspeichern.Size = New System.Drawing.Size(113, 29)
        Me.bnnetspeichern.StandardButton = ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton.enuStandardButton.Save
        Me.bnnetspeichern.TabIndex = 57
        Me.bnnetspeichern.Text = "&Speichern"
        Me.bnnetspeichern.Value = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.jsccStartDate)
        Me.GroupBox2.Controls.Add(Me.label3)
        Me.GroupBox2.Controls.Add(Me.label4)
        Me.GroupBox2.Controls.Add(Me.jsccEndDate)
        Me.GroupBox2.Controls.Add(Me.jsccEndTime)
        Me.GroupBox2.Controls.Add(Me.jsccStartTime)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 12)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(509, 105)
        Me.GroupBox2.TabIndex = 58
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Neuer Termin"
        '
        'frmTerminverschieben
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(678, 310)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.bnnetspeichern)
        Me.Controls.Add(Me.bnnetHilfe)
        Me.Controls.Add(Me.bnnetschliessen)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(694, 350)
        Me.Name = "frmTerminverschieben"
        Me.ShowInfoPanel = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Termin verschieben"
        Me.Controls.SetChildIndex(Me.lblStatus, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.bnnetschliessen, 0)
        Me.Controls.SetChildIndex(Me.bnnetHilfe, 0)
        Me.Controls.SetChildIndex(Me.bnnetspeichern, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        CType(Me.jsccStartTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.jsccEndTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.jsccEndDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.jsccStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.jsccVersendezeitpunkt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents jsccStartTime As C1.Win.C1Input.C1DateEdit
    Friend WithEvents jsccEndTime As C1.Win.C1Input.C1DateEdit
    Friend WithEvents jsccEndDate As C1.Win.C1Input.C1DateEdit
    Friend WithEvents jsccStartDate As C1.Win.C1Input.C1DateEdit
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents lblInterneBemerkung As System.Windows.Forms.Label
    Friend WithEvents txtInterneBemerkung As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents jsccVersendezeitpunkt As C1.Win.C1Input.C1DateEdit
    Friend WithEvents chkZeitpunkt As System.Windows.Forms.CheckBox
    Friend WithEvents rdbSMS As System.Windows.Forms.CheckBox
    Friend WithEvents bnnetschliessen As ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton
    Friend WithEvents bnnetHilfe As ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton
    Friend WithEvents bnnetspeichern As ALVEDOR.Basics.Controls.bnNETButton.clsBnNETButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
