' Stand-in for ComponentOne's date editor C1.Win.C1Input.C1DateEdit (no package is served): a text box
' that shows its date Value as FormatType / CustomFormat say (a date, a time, or both) and takes typed
' text back into Value when the user leaves the box or presses Enter; F4 or Alt+Down drops down a
' month calendar. Only the members that the move-appointment dialog sets and reads.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Globalization

Namespace C1.Win.C1Input

    ''' <summary>How the value is shown. 21 (a time) and 24 (date and time) are what the designer casts.</summary>
    Public Enum FormatTypeEnum
        DefaultFormat = 0
        CustomFormat = 1
        ShortTime = 21
        ShortDateShortTime = 24
    End Enum

    ''' <summary>Where the drop-down lines up with the editor (the designer casts 3).</summary>
    Public Enum DropDownFormAlignmentEnum
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum

    <Flags>
    Public Enum DropDownControlButtonFlags
        None = 0
        UpDown = 1
        DropDown = 2
    End Enum

    ''' <summary>Settings of the drop-down calendar.</summary>
    Public Class DateEditMonthCalendar
        Public Property ClearText As String = ""
        Public Property TodayText As String = ""
        Public Property DayNameLength As Integer
        Public Property ShowWeekNumbers As Boolean
        Public Property ShowClearButton As Boolean = True
    End Class

    Public Class C1DateEdit
        Inherits TextBox
        Implements ISupportInitialize

        Private m_oValue As Object = DBNull.Value
        Private m_nFormatType As FormatTypeEnum = FormatTypeEnum.DefaultFormat
        Private m_sCustomFormat As String = ""
        Private m_bInit As Boolean
        Private m_oDropDown As ToolStripDropDown

        Public Event ValueChanged As EventHandler
        Public Event DropDownOpened As EventHandler

        Public ReadOnly Property Calendar As New DateEditMonthCalendar
        Public Property DropDownFormAlign As DropDownFormAlignmentEnum
        ''' <summary>The class of the maker's own drop-down form; kept, the stand-in drops down its calendar.</summary>
        Public Property DropDownFormClassName As String = ""
        Public Property TrimStart As Boolean
        Public Property VisibleButtons As DropDownControlButtonFlags = DropDownControlButtonFlags.DropDown

        Public Property FormatType As FormatTypeEnum
            Get
                Return m_nFormatType
            End Get
            Set(value As FormatTypeEnum)
                m_nFormatType = value
                ShowValue()
            End Set
        End Property

        Public Property CustomFormat As String
            Get
                Return m_sCustomFormat
            End Get
            Set(value As String)
                m_sCustomFormat = If(value, "")
                ShowValue()
            End Set
        End Property

        ''' <summary>A Date, or DBNull.Value when empty. Nothing or DBNull clears it; other values are converted to Date.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property Value As Object
            Get
                Return m_oValue
            End Get
            Set(value As Object)
                If value Is Nothing OrElse TypeOf value Is DBNull OrElse (TypeOf value Is String AndAlso CStr(value).Trim() = "") Then
                    SetValue(DBNull.Value)
                Else
                    SetValue(CDate(value))
                End If
            End Set
        End Property

        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
        Public Property ValueIsDbNull As Boolean
            Get
                Return TypeOf m_oValue Is DBNull
            End Get
            Set(value As Boolean)
                If value Then SetValue(DBNull.Value)
            End Set
        End Property

        Private Sub SetValue(ByVal oNew As Object)
            Dim bChanged As Boolean = Not Object.Equals(oNew, m_oValue)
            m_oValue = oNew
            ShowValue()
            If bChanged AndAlso Not m_bInit Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>The .NET format string the value is shown and read with.</summary>
        Private Function DisplayFormat() As String
            Select Case m_nFormatType
                Case FormatTypeEnum.ShortTime : Return "t"
                Case FormatTypeEnum.ShortDateShortTime : Return "g"
                Case FormatTypeEnum.CustomFormat : If m_sCustomFormat <> "" Then Return m_sCustomFormat
            End Select
            Return "G"
        End Function

        Private Sub ShowValue()
            If m_bInit Then Exit Sub
            MyBase.Text = If(TypeOf m_oValue Is Date, CDate(m_oValue).ToString(DisplayFormat(), CultureInfo.CurrentCulture), "")
        End Sub

        ''' <summary>
        ''' Reads the typed text into Value. The parts the format does not show (the date of a time
        ''' editor, the time of a date editor) are kept from the old value. Text that is no date
        ''' restores the shown value.
        ''' </summary>
        Private Sub CommitText()
            Dim sText As String = MyBase.Text.Trim()
            If sText = "" Then
                SetValue(DBNull.Value)
                Exit Sub
            End If
            Dim sFormat As String = DisplayFormat()
            Dim d As Date
            If Not Date.TryParseExact(sText, sFormat, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) AndAlso
               Not Date.TryParseExact(sText, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, d) AndAlso
               Not Date.TryParse(sText, CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, d) Then
                ShowValue()
                Exit Sub
            End If
            Dim sPattern As String = sFormat
            If sFormat.Length = 1 Then
                Dim oFmt As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
                sPattern = If(sFormat = "t", oFmt.ShortTimePattern, oFmt.ShortDatePattern & " " & oFmt.LongTimePattern)
            End If
            Dim dOld As Date = If(TypeOf m_oValue Is Date, CDate(m_oValue), Date.Today)
            Dim dDate As Date = If(sPattern.IndexOfAny("dMy".ToCharArray()) >= 0, d.Date, dOld.Date)
            Dim tTime As TimeSpan = If(sPattern.IndexOfAny("Hhms".ToCharArray()) >= 0, d.TimeOfDay, dOld.TimeOfDay)
            SetValue(dDate.Add(tTime))
        End Sub

        Protected Overrides Sub OnLeave(e As EventArgs)
            CommitText()
            MyBase.OnLeave(e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.Enter Then
                CommitText()
                e.Handled = True
            ElseIf e.KeyCode = Keys.F4 OrElse (e.KeyCode = Keys.Down AndAlso e.Alt) Then
                If (VisibleButtons And DropDownControlButtonFlags.DropDown) <> 0 Then OpenDropDown()
                e.Handled = True
            End If
            MyBase.OnKeyDown(e)
        End Sub

        ''' <summary>A month calendar below the editor; picking a day keeps the time of day.</summary>
        Private Sub OpenDropDown()
            CommitText()
            Dim oCal As New MonthCalendar With {.MaxSelectionCount = 1, .ShowWeekNumbers = Calendar.ShowWeekNumbers}
            If TypeOf m_oValue Is Date Then oCal.SetDate(CDate(m_oValue).Date)
            AddHandler oCal.DateSelected, Sub(s, e)
                                              Dim tTime As TimeSpan = If(TypeOf m_oValue Is Date, CDate(m_oValue).TimeOfDay, TimeSpan.Zero)
                                              m_oDropDown.Close()
                                              SetValue(e.Start.Date.Add(tTime))
                                          End Sub
            m_oDropDown = New ToolStripDropDown With {.Padding = Padding.Empty}
            m_oDropDown.Items.Add(New ToolStripControlHost(oCal) With {.Margin = Padding.Empty, .Padding = Padding.Empty})
            Dim nX As Integer = 0
            Select Case DropDownFormAlign
                Case DropDownFormAlignmentEnum.Right : nX = Width - m_oDropDown.PreferredSize.Width
                Case DropDownFormAlignmentEnum.Center : nX = (Width - m_oDropDown.PreferredSize.Width) \ 2
            End Select
            m_oDropDown.Show(Me, New Point(nX, Height))
            RaiseEvent DropDownOpened(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            m_bInit = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            m_bInit = False
            ShowValue()
        End Sub
    End Class

End Namespace
