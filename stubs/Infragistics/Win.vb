' Stands in for the shared types of Infragistics.Win (appearances, the common enums, value lists
' and the embeddable editor) and the namespaces the program only imports.
Imports System.ComponentModel

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default] = 0
        [True] = 1
        [False] = 2
    End Enum

    Public Enum HAlign
        [Default] = 0
        Left = 1
        Center = 2
        Right = 3
    End Enum

    Public Enum VAlign
        [Default] = 0
        Top = 1
        Middle = 2
        Bottom = 3
    End Enum

    Public Enum UIElementBorderStyle
        [Default] = 0
        None
        Solid
        Inset
        InsetSoft
        Raised
        RaisedSoft
        Dotted
        Dashed
        Etched
        Rounded1
        Rounded1Etched
        Rounded3
        Rounded4
        Rounded4Thick
        TwoColor
        WindowsVista
    End Enum

    Public Enum UIElementButtonStyle
        [Default] = 0
        Flat
        Button
        Button3D
        PopUp
        FlatBorderless
        Borderless
        ButtonSoft
        WindowsVistaButton
        Office2007RibbonButton
        Office2010Button
        Office2013Button
    End Enum

    Public Enum GradientStyle
        [Default] = 0
        None
        Vertical
        Horizontal
        ForwardDiagonal
        BackwardDiagonal
        Elliptical
        Rectangular
        Circular
        VerticalBump
        HorizontalBump
        GlassTop37
        GlassTop50
    End Enum

    Public Enum GradientAlignment
        [Default] = 0
        Element
        Client
        Form
        Container
    End Enum

    Public Enum TextTrimming
        [Default] = 0
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum

    Public Enum HeaderStyle
        [Default] = 0
        Standard
        XPThemed
        WindowsXPCommand
        WindowsVista
        Office2007
        Office2010
    End Enum

    Public Enum DropDownStyle
        [Default] = 0
        DropDown
        DropDownList
    End Enum

    Public Enum ButtonDisplayStyle
        Always = 0
        OnMouseEnter
        OnMouseHover
        OnFocus
        OnMouseEnterOrFocus
        Never
    End Enum

    Public Enum Alpha
        [Default] = 0
        UseAlphaLevel
        Opaque
        Transparent
    End Enum

    Public Enum EmbeddableElementDisplayStyle
        [Default] = 0
        Standard
        Office2000
        OfficeXP
        Office2003
        VisualStudio2005
        WindowsXP
        WindowsVista
        Office2007
        Office2010
        Office2013
    End Enum

    Public Enum ValueListSortStyle
        None = 0
        Ascending
        Descending
        AscendingByValue
        DescendingByValue
    End Enum

    ''' <summary>Font settings of an appearance.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class FontData
        Friend Owner As Appearance
        Private mBold, mItalic, mUnderline, mStrikeout As DefaultableBoolean
        Private mName As String
        Private mSize As Single

        Public Property Bold As DefaultableBoolean
            Get
                Return mBold
            End Get
            Set(value As DefaultableBoolean)
                mBold = value : Changed()
            End Set
        End Property
        Public Property Italic As DefaultableBoolean
            Get
                Return mItalic
            End Get
            Set(value As DefaultableBoolean)
                mItalic = value : Changed()
            End Set
        End Property
        Public Property Underline As DefaultableBoolean
            Get
                Return mUnderline
            End Get
            Set(value As DefaultableBoolean)
                mUnderline = value : Changed()
            End Set
        End Property
        Public Property Strikeout As DefaultableBoolean
            Get
                Return mStrikeout
            End Get
            Set(value As DefaultableBoolean)
                mStrikeout = value : Changed()
            End Set
        End Property
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                mName = value : Changed()
            End Set
        End Property
        Public Property SizeInPoints As Single
            Get
                Return mSize
            End Get
            Set(value As Single)
                mSize = value : Changed()
            End Set
        End Property

        Private Sub Changed()
            If Owner IsNot Nothing Then Owner.OnChanged()
        End Sub

        Friend ReadOnly Property IsSet As Boolean
            Get
                Return mBold <> DefaultableBoolean.Default OrElse mItalic <> DefaultableBoolean.Default OrElse
                    mUnderline <> DefaultableBoolean.Default OrElse mStrikeout <> DefaultableBoolean.Default OrElse
                    Not String.IsNullOrEmpty(mName) OrElse mSize > 0
            End Get
        End Property

        ''' <summary>The font this data gives on top of a base font.</summary>
        Friend Function Apply(baseFont As Font) As Font
            If Not IsSet Then Return baseFont
            Dim st As FontStyle = baseFont.Style
            st = Flag(st, FontStyle.Bold, mBold)
            st = Flag(st, FontStyle.Italic, mItalic)
            st = Flag(st, FontStyle.Underline, mUnderline)
            st = Flag(st, FontStyle.Strikeout, mStrikeout)
            Dim nm As String = If(String.IsNullOrEmpty(mName), baseFont.FontFamily.Name, mName)
            Dim sz As Single = If(mSize > 0, mSize, baseFont.SizeInPoints)
            If nm = baseFont.FontFamily.Name AndAlso sz = baseFont.SizeInPoints AndAlso st = baseFont.Style Then Return baseFont
            Try
                Return New Font(nm, sz, st, GraphicsUnit.Point)
            Catch
                Return baseFont
            End Try
        End Function

        Private Shared Function Flag(st As FontStyle, f As FontStyle, v As DefaultableBoolean) As FontStyle
            If v = DefaultableBoolean.True Then Return st Or f
            If v = DefaultableBoolean.False Then Return st And Not f
            Return st
        End Function
    End Class

    ''' <summary>A set of look settings (colours, font, alignment) for an element.</summary>
    <TypeConverter(GetType(ExpandableObjectConverter))>
    Public Class Appearance
        Private mBackColor, mBackColor2, mForeColor, mBorderColor As Color
        Private mHAlign As HAlign
        Private mVAlign As VAlign
        Private ReadOnly mFont As New FontData()

        ''' <summary>Raised when a setting changes, so the control showing it can repaint.</summary>
        Friend Event PropertyChanged As EventHandler

        Public Sub New()
            mFont.Owner = Me
        End Sub

        Public Sub New(key As String)
            Me.New()
            Me.Key = key
        End Sub

        Public Property Key As String

        Public Property BackColor As Color
            Get
                Return mBackColor
            End Get
            Set(value As Color)
                mBackColor = value : OnChanged()
            End Set
        End Property
        Public Property BackColor2 As Color
            Get
                Return mBackColor2
            End Get
            Set(value As Color)
                mBackColor2 = value : OnChanged()
            End Set
        End Property
        Public Property ForeColor As Color
            Get
                Return mForeColor
            End Get
            Set(value As Color)
                mForeColor = value : OnChanged()
            End Set
        End Property
        Public Property BorderColor As Color
            Get
                Return mBorderColor
            End Get
            Set(value As Color)
                mBorderColor = value : OnChanged()
            End Set
        End Property

        Public ReadOnly Property FontData As FontData
            Get
                Return mFont
            End Get
        End Property

        Public Property TextHAlign As HAlign
            Get
                Return mHAlign
            End Get
            Set(value As HAlign)
                mHAlign = value : OnChanged()
            End Set
        End Property
        Public Property TextVAlign As VAlign
            Get
                Return mVAlign
            End Get
            Set(value As VAlign)
                mVAlign = value : OnChanged()
            End Set
        End Property

        Public Property TextHAlignAsString As String
            Get
                Return mHAlign.ToString()
            End Get
            Set(value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property

        ''' <summary>
        ''' These settings are only stored: nothing here reads the gradient, trimming, alpha or
        ''' image settings, so they change nothing on screen, whereas Infragistics draws them.
        ''' </summary>
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property TextTrimming As TextTrimming
        Public Property BorderAlpha As Alpha
        Public Property BackColorAlpha As Alpha
        Public Property Image As Object
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign

        Friend Sub OnChanged()
            RaiseEvent PropertyChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Puts the settings WinForms can show onto a cell style.</summary>
        Friend Sub ApplyTo(style As DataGridViewCellStyle, baseFont As Font)
            ' BackColor2 and BorderColor are not carried over to the cell style, so a gradient or
            ' a coloured border set on an appearance does not show in grid cells, unlike in an
            ' Infragistics grid.
            If Not mBackColor.IsEmpty Then style.BackColor = mBackColor
            If Not mForeColor.IsEmpty Then style.ForeColor = mForeColor
            If mFont.IsSet Then style.Font = mFont.Apply(If(style.Font, baseFont))
            If mHAlign <> HAlign.Default OrElse mVAlign <> VAlign.Default Then
                style.Alignment = ToContentAlignment(mHAlign, mVAlign, style.Alignment)
            End If
        End Sub

        ''' <summary>Puts the settings WinForms can show onto a control.</summary>
        Friend Sub ApplyTo(c As Control)
            ' A control gets only the back colour, the fore colour and the font. BackColor2,
            ' BorderColor and text alignment are not applied here; UltraLabel sets the alignment
            ' itself after this call.
            If Not mBackColor.IsEmpty Then c.BackColor = mBackColor
            If Not mForeColor.IsEmpty Then c.ForeColor = mForeColor
            If mFont.IsSet Then c.Font = mFont.Apply(c.Font)
        End Sub

        Friend Shared Function ToContentAlignment(h As HAlign, v As VAlign, current As DataGridViewContentAlignment) As DataGridViewContentAlignment
            Dim row As Integer ' 0 top, 1 middle, 2 bottom
            Dim col As Integer ' 0 left, 1 center, 2 right
            Select Case current
                Case DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight : row = 0
                Case DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight : row = 2
                Case Else : row = 1
            End Select
            Select Case current
                Case DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.BottomCenter : col = 1
                Case DataGridViewContentAlignment.TopRight, DataGridViewContentAlignment.MiddleRight, DataGridViewContentAlignment.BottomRight : col = 2
                Case Else : col = 0
            End Select
            If h = HAlign.Left Then col = 0
            If h = HAlign.Center Then col = 1
            If h = HAlign.Right Then col = 2
            If v = VAlign.Top Then row = 0
            If v = VAlign.Middle Then row = 1
            If v = VAlign.Bottom Then row = 2
            Dim all() As DataGridViewContentAlignment = {
                DataGridViewContentAlignment.TopLeft, DataGridViewContentAlignment.TopCenter, DataGridViewContentAlignment.TopRight,
                DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.MiddleRight,
                DataGridViewContentAlignment.BottomLeft, DataGridViewContentAlignment.BottomCenter, DataGridViewContentAlignment.BottomRight}
            Return all(row * 3 + col)
        End Function

        Friend Shared Function ToContentAlignment(h As HAlign, v As VAlign) As ContentAlignment
            Dim a As DataGridViewContentAlignment = ToContentAlignment(h, v, DataGridViewContentAlignment.MiddleLeft)
            Return CType([Enum].Parse(GetType(ContentAlignment), a.ToString()), ContentAlignment)
        End Function
    End Class

    ''' <summary>One entry of a value list: the stored value and the text shown for it.</summary>
    Public Class ValueListItem
        Public Sub New()
        End Sub
        Public Sub New(dataValue As Object)
            Me.DataValue = dataValue
        End Sub
        Public Sub New(dataValue As Object, displayText As String)
            Me.DataValue = dataValue
            Me.DisplayText = displayText
        End Sub

        Public Property DataValue As Object

        Private mText As String
        Public Property DisplayText As String
            Get
                If mText Is Nothing AndAlso DataValue IsNot Nothing Then Return Convert.ToString(DataValue)
                Return mText
            End Get
            Set(value As String)
                mText = value
            End Set
        End Property

        Public Property Tag As Object

        Public Overrides Function ToString() As String
            Return DisplayText
        End Function
    End Class

    ''' <summary>The items of a value list.</summary>
    Public Class ValueListItemsCollection
        Implements IEnumerable
        Private ReadOnly mItems As New List(Of ValueListItem)
        Private ReadOnly mOwner As ValueList

        Friend Sub New(owner As ValueList)
            mOwner = owner
        End Sub

        Public ReadOnly Property ValueList As ValueList
            Get
                Return mOwner
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ValueListItem
            Get
                Return mItems(index)
            End Get
        End Property

        Public Function Add(item As ValueListItem) As ValueListItem
            mItems.Add(item)
            mOwner.OnChanged()
            Return item
        End Function

        Public Function Add(dataValue As Object, displayText As String) As ValueListItem
            Return Add(New ValueListItem(dataValue, displayText))
        End Function

        Public Function Add(dataValue As Object) As ValueListItem
            Return Add(New ValueListItem(dataValue))
        End Function

        Public Sub Clear()
            mItems.Clear()
            mOwner.OnChanged()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function

        Friend ReadOnly Property List As List(Of ValueListItem)
            Get
                Return mItems
            End Get
        End Property
    End Class

    ''' <summary>A list of value/text pairs a grid column offers as a drop-down.</summary>
    Public Class ValueList
        Private mSortStyle As ValueListSortStyle
        Private ReadOnly mItems As ValueListItemsCollection
        Friend Event Changed As EventHandler

        Public Sub New()
            mItems = New ValueListItemsCollection(Me)
        End Sub

        Public Sub New(key As String)
            Me.New()
            Me.Key = key
        End Sub

        Public Property Key As String
        Public Property Tag As Object
        ''' <summary>
        ''' This is a plain Integer that is only stored and never read here, whereas Infragistics
        ''' types this property with an enum of its own.
        ''' </summary>
        Public Property DisplayStyle As Integer

        Public ReadOnly Property ValueListItems As ValueListItemsCollection
            Get
                Return mItems
            End Get
        End Property

        Public Property SortStyle As ValueListSortStyle
            Get
                Return mSortStyle
            End Get
            Set(value As ValueListSortStyle)
                mSortStyle = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The items in the order the sort style gives.</summary>
        Friend Function SortedItems() As List(Of ValueListItem)
            Dim l As New List(Of ValueListItem)(mItems.List)
            Select Case mSortStyle
                Case ValueListSortStyle.Ascending
                    l = l.OrderBy(Function(i) i.DisplayText, StringComparer.CurrentCultureIgnoreCase).ToList()
                Case ValueListSortStyle.Descending
                    l = l.OrderByDescending(Function(i) i.DisplayText, StringComparer.CurrentCultureIgnoreCase).ToList()
                Case ValueListSortStyle.AscendingByValue
                    l = l.OrderBy(Function(i) Convert.ToString(i.DataValue), StringComparer.CurrentCultureIgnoreCase).ToList()
                Case ValueListSortStyle.DescendingByValue
                    l = l.OrderByDescending(Function(i) Convert.ToString(i.DataValue), StringComparer.CurrentCultureIgnoreCase).ToList()
            End Select
            Return l
        End Function

        ''' <summary>The item whose DataValue equals the value, or Nothing.</summary>
        Public Function FindByDataValue(value As Object) As ValueListItem
            For Each i As ValueListItem In mItems.List
                If SameValue(i.DataValue, value) Then Return i
            Next
            Return Nothing
        End Function

        ''' <summary>The text shown for a stored value (the value itself when no item has it).</summary>
        Friend Function TextOf(value As Object) As String
            Dim i As ValueListItem = FindByDataValue(value)
            If i IsNot Nothing Then Return i.DisplayText
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            Return Convert.ToString(value)
        End Function

        Friend Shared Function SameValue(a As Object, b As Object) As Boolean
            Dim an As Boolean = a Is Nothing OrElse IsDBNull(a)
            Dim bn As Boolean = b Is Nothing OrElse IsDBNull(b)
            If an OrElse bn Then Return an AndAlso bn
            If a.Equals(b) Then Return True
            Return String.Equals(Convert.ToString(a), Convert.ToString(b), StringComparison.OrdinalIgnoreCase)
        End Function

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' The editor of a cell. While the cell is in edit mode it works on the text box the grid
    ''' edits with; otherwise it works on the cell's text.
    ''' </summary>
    Public Class EmbeddableEditorBase
        ''' <summary>Gives the text box currently editing the cell (Nothing when not editing).</summary>
        Friend EditBox As Func(Of TextBoxBase)
        ''' <summary>Tells whether the text being edited is a valid value of the cell.</summary>
        Friend Validator As Func(Of Boolean)

        Friend Sub New()
        End Sub

        Private Function Box() As TextBoxBase
            If EditBox Is Nothing Then Return Nothing
            Return EditBox()
        End Function

        Public ReadOnly Property SupportsSelectableText As Boolean
            Get
                Return Box() IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                If Validator Is Nothing Then Return True
                Return Validator()
            End Get
        End Property

        Public ReadOnly Property TextLength As Integer
            Get
                Dim b As TextBoxBase = Box()
                Return If(b Is Nothing, 0, b.TextLength)
            End Get
        End Property

        Public Property SelectionStart As Integer
            Get
                Dim b As TextBoxBase = Box()
                Return If(b Is Nothing, 0, b.SelectionStart)
            End Get
            Set(value As Integer)
                Dim b As TextBoxBase = Box()
                If b IsNot Nothing Then b.SelectionStart = Math.Min(value, b.TextLength)
            End Set
        End Property

        Public Property SelectionLength As Integer
            Get
                Dim b As TextBoxBase = Box()
                Return If(b Is Nothing, 0, b.SelectionLength)
            End Get
            Set(value As Integer)
                Dim b As TextBoxBase = Box()
                If b IsNot Nothing Then b.SelectionLength = Math.Max(0, Math.Min(value, b.TextLength - b.SelectionStart))
            End Set
        End Property

        Public Property SelectedText As String
            Get
                Dim b As TextBoxBase = Box()
                Return If(b Is Nothing, "", b.SelectedText)
            End Get
            Set(value As String)
                Dim b As TextBoxBase = Box()
                If b IsNot Nothing Then b.SelectedText = value
            End Set
        End Property
    End Class

    ''' <summary>The editor of cells that take a number or a date (a mask in the original).</summary>
    Public Class EditorWithMask
        Inherits EmbeddableEditorBase
        Friend Sub New()
        End Sub
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit
    ' The program only imports this namespace; a namespace needs a type to be importable.
    Friend Class NamespacePlaceholder
    End Class
End Namespace

Namespace Infragistics.Documents.Excel
    ' The program only imports this namespace; a namespace needs a type to be importable.
    Friend Class NamespacePlaceholder
    End Class
End Namespace

Namespace Infragistics.Excel
    ' The program only imports this namespace; a namespace needs a type to be importable.
    Friend Class NamespacePlaceholder
    End Class
End Namespace
