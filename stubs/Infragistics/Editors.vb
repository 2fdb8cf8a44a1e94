' Stands in for Infragistics.Win.UltraWinEditors: UltraTextEditor (a TextBox), UltraComboEditor (a
' ComboBox of value/text items) and UltraDateTimeEditor (a masked date box with a drop-down
' calendar whose Value is a date or Nothing).
Imports System.ComponentModel
Imports System.Globalization

Namespace Infragistics.Win.UltraWinEditors

    Public Class UltraTextEditor
        Inherits TextBox

        Private mBorder As UIElementBorderStyle
        Private mFlat As DefaultableBoolean

        Public Shadows Property BorderStyle As UIElementBorderStyle
            Get
                Return mBorder
            End Get
            Set(value As UIElementBorderStyle)
                mBorder = value : ShowBorder()
            End Set
        End Property

        Public Property UseFlatMode As DefaultableBoolean
            Get
                Return mFlat
            End Get
            Set(value As DefaultableBoolean)
                mFlat = value : ShowBorder()
            End Set
        End Property

        Private Sub ShowBorder()
            If mBorder = UIElementBorderStyle.Default Then
                MyBase.BorderStyle = If(mFlat = DefaultableBoolean.True, System.Windows.Forms.BorderStyle.FixedSingle, System.Windows.Forms.BorderStyle.Fixed3D)
            Else
                MyBase.BorderStyle = Misc.UltraPanel.ToWinBorder(mBorder)
            End If
        End Sub
    End Class

    ''' <summary>A combo box whose items each hold a DataValue and the DisplayText shown for it.</summary>
    Public Class UltraComboEditor
        Inherits ComboBox
        Implements ISupportInitialize

        Private WithEvents mList As New ValueList()
        Private mStyle As DropDownStyle
        Private mLastValue As Object

        Public Event ValueChanged As EventHandler

        Public Sub New()
            MyBase.DropDownStyle = ComboBoxStyle.DropDown
        End Sub

        Public Shadows ReadOnly Property Items As ValueListItemsCollection
            Get
                Return mList.ValueListItems
            End Get
        End Property

        ''' <summary>The DataValue of the chosen item (Nothing when none is chosen).</summary>
        Public Property Value As Object
            Get
                Dim it As ValueListItem = TryCast(SelectedItem, ValueListItem)
                Return If(it Is Nothing, Nothing, it.DataValue)
            End Get
            Set(value As Object)
                SelectedItem = mList.FindByDataValue(value)
            End Set
        End Property

        Public Shadows Property DropDownStyle As DropDownStyle
            Get
                Return mStyle
            End Get
            Set(value As DropDownStyle)
                mStyle = value
                MyBase.DropDownStyle = If(value = DropDownStyle.DropDownList, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property

        ''' <summary>
        ''' DisplayStyle is only stored in this stub and changes nothing that is drawn, whereas in
        ''' Infragistics it selects the drawing style of the control.
        ''' </summary>
        Public Property DisplayStyle As EmbeddableElementDisplayStyle

        ' The shown list follows the items collection.
        Private Sub ItemsChanged() Handles mList.Changed
            Dim sel As Object = SelectedItem
            BeginUpdate()
            MyBase.Items.Clear()
            For Each it As ValueListItem In mList.SortedItems()
                MyBase.Items.Add(it)
            Next
            EndUpdate()
            If sel IsNot Nothing AndAlso MyBase.Items.Contains(sel) Then SelectedItem = sel
        End Sub

        Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
            MyBase.OnSelectedIndexChanged(e)
            Dim v As Object = Value
            If Not ValueList.SameValue(v, mLastValue) Then
                mLastValue = v
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>
    ''' A date box typed in the layout of MaskInput (dd/mm/yyyy: day, month, year), with a button
    ''' that drops a calendar down. Value is the date typed or picked, or Nothing while the box
    ''' holds no complete, real date.
    ''' </summary>
    Public Class UltraDateTimeEditor
        Inherits MaskedTextBox
        Implements ISupportInitialize

        Private mMaskInput As String
        Private mLastValue As Object
        Private mButtonStyle As ButtonDisplayStyle
        Private ReadOnly mButton As New Button()
        Private ReadOnly mCalendar As New MonthCalendar()
        Private ReadOnly mDrop As New ToolStripDropDown()

        Public Event ValueChanged As EventHandler

        Public Sub New()
            HidePromptOnLeave = True
            InsertKeyMode = InsertKeyMode.Overwrite
            MaskInput = "dd/mm/yyyy"
            FormatString = "dd/MM/yyyy"
            mButton.Text = "▼"
            mButton.Font = New Font(FontFamily.GenericSansSerif, 6)
            mButton.Dock = DockStyle.Right
            mButton.Width = 17
            mButton.TabStop = False
            mButton.Cursor = Cursors.Default
            Controls.Add(mButton)
            mCalendar.MaxSelectionCount = 1
            mDrop.Padding = Padding.Empty
            mDrop.Items.Add(New ToolStripControlHost(mCalendar) With {.Padding = Padding.Empty, .Margin = Padding.Empty})
            AddHandler mButton.Click, AddressOf ShowCalendar
            AddHandler mCalendar.DateSelected, AddressOf CalendarPicked
        End Sub

        ''' <summary>How the value is shown; kept as given (the box shows the MaskInput layout).</summary>
        Public Property FormatString As String

        ''' <summary>The typing layout: d, m and y stand for digits of day, month and year.</summary>
        Public Property MaskInput As String
            Get
                Return mMaskInput
            End Get
            Set(value As String)
                Dim v As Object = If(mMaskInput Is Nothing, Nothing, Me.Value)
                mMaskInput = value
                Dim m As New System.Text.StringBuilder()
                For Each ch As Char In value
                    If "dmy".IndexOf(Char.ToLowerInvariant(ch)) >= 0 Then m.Append("0"c) Else m.Append("\"c).Append(ch)
                Next
                Mask = m.ToString()
                Me.Value = v
            End Set
        End Property

        Public Property DropDownButtonDisplayStyle As ButtonDisplayStyle
            Get
                Return mButtonStyle
            End Get
            Set(value As ButtonDisplayStyle)
                mButtonStyle = value
                ' Every style other than Never keeps the button visible at all times in this stub,
                ' whereas in Infragistics styles such as OnMouseEnter or OnFocus show it only
                ' while the pointer is over the control or the control has focus.
                mButton.Visible = value <> ButtonDisplayStyle.Never
            End Set
        End Property

        ' The .NET date format matching MaskInput ("dd/mm/yyyy" gives "dd/MM/yyyy").
        Private ReadOnly Property ParseFormat As String
            Get
                Return mMaskInput.ToLowerInvariant().Replace("m", "M")
            End Get
        End Property

        ''' <summary>The date in the box, or Nothing. Takes a date, a date text, Nothing or DBNull.</summary>
        Public Property Value As Object
            Get
                Dim d As DateTime
                If MaskCompleted AndAlso DateTime.TryParseExact(Text, ParseFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return Nothing
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) OrElse TypeOf value Is String AndAlso CStr(value).Trim() = "" Then
                    Text = ""
                ElseIf TypeOf value Is DateTime Then
                    Text = CDate(value).ToString(ParseFormat, CultureInfo.InvariantCulture)
                Else
                    Text = CStr(value)
                End If
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Dim v As Object = Value
            If Not Equals(v, mLastValue) Then
                mLastValue = v
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub ShowCalendar(sender As Object, e As EventArgs)
            Dim v As Object = Value
            If v IsNot Nothing Then mCalendar.SetDate(CDate(v))
            mDrop.Show(Me, New Point(0, Height))
        End Sub

        Private Sub CalendarPicked(sender As Object, e As DateRangeEventArgs)
            mDrop.Close()
            Value = e.Start
            Focus()
            SelectAll()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then mDrop.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
