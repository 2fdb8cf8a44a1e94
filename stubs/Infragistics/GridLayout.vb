' Stands in for the layout side of Infragistics.Win.UltraWinGrid: UltraGridLayout, UltraGridOverride,
' UltraGridBand, UltraGridColumn with its header, the sorted-columns and value-list collections,
' the group-by box, the key action mappings and the layout's XML file.
Imports System.Xml
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>Look and behaviour settings of a grid or band (band settings win over the grid's).</summary>
    Public Class UltraGridOverride
        Friend Grid As UltraGrid

        Private Function NewAppearance() As Appearance
            Dim a As New Appearance()
            AddHandler a.PropertyChanged, Sub() If Grid IsNot Nothing Then Grid.RequestRepaint()
            Return a
        End Function

        Public Sub New()
            ActiveCellAppearance = NewAppearance()
            ActiveRowAppearance = NewAppearance()
            ActiveRowCellAppearance = NewAppearance()
            CardAreaAppearance = NewAppearance()
            CellAppearance = NewAppearance()
            GroupByRowAppearance = NewAppearance()
            HeaderAppearance = NewAppearance()
            RowAppearance = NewAppearance()
            RowAlternateAppearance = NewAppearance()
            RowSelectorAppearance = NewAppearance()
            RowSelectorHeaderAppearance = NewAppearance()
            TemplateAddRowAppearance = NewAppearance()
            FilterCellAppearance = NewAppearance()
            FilterRowAppearance = NewAppearance()
            FilterRowSelectorAppearance = NewAppearance()
            FilterClearButtonAppearance = NewAppearance()
            SelectedCellAppearance = NewAppearance()
            SelectedRowAppearance = NewAppearance()
        End Sub

        Public Property ActiveCellAppearance As Appearance
        Public Property ActiveRowAppearance As Appearance
        Public Property ActiveRowCellAppearance As Appearance
        Public Property CardAreaAppearance As Appearance
        Public Property CellAppearance As Appearance
        Public Property GroupByRowAppearance As Appearance
        Public Property HeaderAppearance As Appearance
        Public Property RowAppearance As Appearance
        Public Property RowAlternateAppearance As Appearance
        Public Property RowSelectorAppearance As Appearance
        Public Property RowSelectorHeaderAppearance As Appearance
        Public Property TemplateAddRowAppearance As Appearance
        Public Property FilterCellAppearance As Appearance
        Public Property FilterRowAppearance As Appearance
        Public Property FilterRowSelectorAppearance As Appearance
        Public Property FilterClearButtonAppearance As Appearance
        Public Property SelectedCellAppearance As Appearance
        Public Property SelectedRowAppearance As Appearance

        Public Property HeaderStyle As HeaderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleHeader As UIElementBorderStyle
        Public Property CellPadding As Integer
        Public Property CellClickAction As CellClickAction
        Public Property HeaderClickAction As HeaderClickAction
        Public Property RowSizing As RowSizing
        Public Property RowSelectorNumberStyle As RowSelectorNumberStyle
        Public Property RowSelectorHeaderStyle As RowSelectorHeaderStyle
        Public Property FilterEvaluationTrigger As FilterEvaluationTrigger
        Public Property AllowDelete As DefaultableBoolean
        Public Property AllowAddNew As AllowAddNew
        Public Property AllowGroupBy As DefaultableBoolean
        Public Property AllowColMoving As AllowColMoving
        Public Property AllowColSwapping As AllowColSwapping
        Public Property AllowColSizing As Integer
        Public Property WrapHeaderText As DefaultableBoolean
        Public Property ColumnAutoSizeMode As ColumnAutoSizeMode
        Public Property SelectTypeRow As SelectType
        Public Property SelectTypeCol As SelectType
        Public Property SelectTypeCell As SelectType
        Public Property MultiCellSelectionMode As MultiCellSelectionMode
        Public Property FixedCellSeparatorColor As Color
        Public Property ColumnSizingArea As ColumnSizingArea
        Public Property ButtonStyle As UIElementButtonStyle
        Public Property CellButtonAppearance As New Appearance()

        Private mRowSelectors, mAllowUpdate, mAllowRowFiltering As DefaultableBoolean
        Private mFilterUIType As FilterUIType
        Private mRowHeight As Integer

        Public Property RowSelectors As DefaultableBoolean
            Get
                Return mRowSelectors
            End Get
            Set(value As DefaultableBoolean)
                mRowSelectors = value : Changed()
            End Set
        End Property
        Public Property AllowUpdate As DefaultableBoolean
            Get
                Return mAllowUpdate
            End Get
            Set(value As DefaultableBoolean)
                mAllowUpdate = value : Changed()
            End Set
        End Property
        Public Property AllowRowFiltering As DefaultableBoolean
            Get
                Return mAllowRowFiltering
            End Get
            Set(value As DefaultableBoolean)
                mAllowRowFiltering = value : Changed()
            End Set
        End Property
        Public Property FilterUIType As FilterUIType
            Get
                Return mFilterUIType
            End Get
            Set(value As FilterUIType)
                mFilterUIType = value : Changed()
            End Set
        End Property
        Public Property DefaultRowHeight As Integer
            Get
                Return mRowHeight
            End Get
            Set(value As Integer)
                mRowHeight = value : Changed()
            End Set
        End Property

        Private Sub Changed()
            If Grid IsNot Nothing Then Grid.RequestSync(True)
        End Sub
    End Class

    ''' <summary>The bar above a grid where rows can be grouped (shown as settings only).</summary>
    Public Class GroupByBox
        Public Property Style As GroupByBoxStyle
        Public Property Appearance As New Appearance()
        Public Property PromptAppearance As New Appearance()
        Public Property BandLabelAppearance As New Appearance()
        Public Property BorderStyle As UIElementBorderStyle
        ''' <summary>
        ''' The group-by box starts hidden in this stub, while in the Infragistics grid it is shown
        ''' unless Hidden is set to True.
        ''' </summary>
        Public Property Hidden As Boolean = True
        Public Property Prompt As String
    End Class

    ''' <summary>The horizontally scrolling part of a grid.</summary>
    Public Class ColScrollRegion
        Private ReadOnly mGrid As UltraGrid
        Friend Sub New(grid As UltraGrid)
            mGrid = grid
        End Sub
        Public Sub ScrollColIntoView(column As UltraGridColumn)
            mGrid.ScrollColumnIntoView(column)
        End Sub
        ''' <summary>
        ''' The leftAlign argument is ignored in this stub, which scrolls the column into view the
        ''' same way either way; the Infragistics grid uses it to bring the column to the left edge
        ''' of the scroll region.
        ''' </summary>
        Public Sub ScrollColIntoView(column As UltraGridColumn, leftAlign As Boolean)
            mGrid.ScrollColumnIntoView(column)
        End Sub
    End Class

    ''' <summary>All layout settings of a grid: bands with their columns, overrides, value lists.</summary>
    Public Class UltraGridLayout
        Friend ReadOnly Grid As UltraGrid
        Private ReadOnly mBands As BandsCollection
        Private mOverride As UltraGridOverride
        Private ReadOnly mValueLists As New ValueListsCollection()
        Private mAppearance As Appearance

        Friend Sub New(grid As UltraGrid)
            Me.Grid = grid
            mBands = New BandsCollection()
            mBands.List.Add(New UltraGridBand(Me))
            Reset()
        End Sub

        Public ReadOnly Property Bands As BandsCollection
            Get
                Return mBands
            End Get
        End Property

        Public Property Override As UltraGridOverride
            Get
                Return mOverride
            End Get
            Set(value As UltraGridOverride)
                mOverride = value
                mOverride.Grid = Grid
                Grid.RequestSync(True)
            End Set
        End Property

        Public ReadOnly Property ValueLists As ValueListsCollection
            Get
                Return mValueLists
            End Get
        End Property

        Public Property Appearance As Appearance
            Get
                Return mAppearance
            End Get
            Set(value As Appearance)
                mAppearance = value
                AddHandler mAppearance.PropertyChanged, Sub() Grid.RequestRepaint()
                Grid.RequestRepaint()
            End Set
        End Property

        Public Property GroupByBox As GroupByBox
        Public Property CaptionAppearance As Appearance
        Public Property CaptionVisible As DefaultableBoolean
        Public Property ViewStyle As ViewStyle
        Public Property ViewStyleBand As ViewStyleBand
        Public Property ScrollStyle As ScrollStyle
        Public Property ScrollBounds As ScrollBounds
        Public Property Scrollbars As Scrollbars
        Public Property MaxRowScrollRegions As Integer
        Public Property MaxColScrollRegions As Integer
        Public Property BorderStyle As UIElementBorderStyle
        Public Property UseFixedHeaders As Boolean
        Public Property InterBandSpacing As Integer
        Public Property TabNavigation As Integer
        Public Property EmptyRowSettings As Object
        Public Property AutoFitStyle As AutoFitStyle
        Public Property NewColumnLoadStyle As NewColumnLoadStyle

        ''' <summary>Puts the layout settings and value lists back to their defaults (the columns stay).</summary>
        Public Sub Reset()
            mOverride = New UltraGridOverride() With {.Grid = Grid}
            Appearance = New Appearance()
            GroupByBox = New GroupByBox()
            CaptionAppearance = New Appearance()
            CaptionVisible = DefaultableBoolean.Default
            ViewStyle = ViewStyle.SingleBand
            ViewStyleBand = ViewStyleBand.Vertical
            ScrollStyle = ScrollStyle.Default
            ScrollBounds = ScrollBounds.ScrollToLastItem
            Scrollbars = Scrollbars.Default
            BorderStyle = UIElementBorderStyle.Default
            AutoFitStyle = AutoFitStyle.None
            UseFixedHeaders = False
            mValueLists.Clear()
            For Each b As UltraGridBand In mBands
                b.ResetSettings()
            Next
            Grid.RequestSync(True)
        End Sub

        ' ---------------------------------------------------------- layout file

        ''' <summary>Writes the columns' order, widths, hidden state and captions and the sort to a file.</summary>
        Public Sub SaveAsXml(fileName As String, categories As PropertyCategories)
            Using w As XmlWriter = XmlWriter.Create(fileName, New XmlWriterSettings With {.Indent = True})
                SaveAsXml(w)
            End Using
        End Sub

        Public Sub SaveAsXml(fileName As String)
            SaveAsXml(fileName, PropertyCategories.All)
        End Sub

        Public Sub SaveAsXml(stream As IO.Stream, categories As PropertyCategories)
            Using w As XmlWriter = XmlWriter.Create(stream, New XmlWriterSettings With {.Indent = True, .CloseOutput = False})
                SaveAsXml(w)
            End Using
        End Sub

        Private Sub SaveAsXml(w As XmlWriter)
            Dim band As UltraGridBand = mBands(0)
            w.WriteStartElement("GridLayout")
            w.WriteStartElement("Band")
            w.WriteAttributeString("Key", If(band.Key, ""))
            For Each c As UltraGridColumn In band.Columns
                w.WriteStartElement("Column")
                w.WriteAttributeString("Key", c.Key)
                w.WriteAttributeString("VisiblePosition", c.Header.VisiblePosition.ToString())
                w.WriteAttributeString("Width", c.Width.ToString())
                w.WriteAttributeString("Hidden", If(c.Hidden, "true", "false"))
                w.WriteAttributeString("Fixed", If(c.Header.Fixed, "true", "false"))
                w.WriteAttributeString("Caption", c.Header.Caption)
                w.WriteEndElement()
            Next
            For Each c As UltraGridColumn In band.SortedColumns
                w.WriteStartElement("SortedColumn")
                w.WriteAttributeString("Key", c.Key)
                w.WriteAttributeString("Descending", If(c.SortIndicator = SortIndicator.Descending, "true", "false"))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub

        ''' <summary>Reads a file SaveAsXml wrote and applies it to the columns that exist.</summary>
        Public Sub LoadFromXml(fileName As String, categories As PropertyCategories)
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.Load(fileName)
            LoadFromXml(doc)
        End Sub

        Public Sub LoadFromXml(fileName As String)
            LoadFromXml(fileName, PropertyCategories.All)
        End Sub

        Public Sub LoadFromXml(stream As IO.Stream, categories As PropertyCategories)
            Dim doc As New XmlDocument With {.XmlResolver = Nothing}
            doc.Load(stream)
            LoadFromXml(doc)
        End Sub

        Private Sub LoadFromXml(doc As XmlDocument)
            Dim band As UltraGridBand = mBands(0)
            Dim bandNode As XmlNode = doc.SelectSingleNode("/GridLayout/Band")
            If bandNode Is Nothing Then Throw New FormatException("The file is not a grid layout.")
            Dim order As New List(Of KeyValuePair(Of Integer, UltraGridColumn))
            Dim inFile As New HashSet(Of UltraGridColumn)
            For Each n As XmlElement In bandNode.SelectNodes("Column")
                Dim key As String = n.GetAttribute("Key")
                If Not band.Columns.Exists(key) Then Continue For
                inFile.Add(band.Columns(key))
                Dim c As UltraGridColumn = band.Columns(key)
                c.Width = CInt(n.GetAttribute("Width"))
                c.Hidden = n.GetAttribute("Hidden") = "true"
                c.Header.Fixed = n.GetAttribute("Fixed") = "true"
                If n.HasAttribute("Caption") Then c.Header.Caption = n.GetAttribute("Caption")
                order.Add(New KeyValuePair(Of Integer, UltraGridColumn)(CInt(n.GetAttribute("VisiblePosition")), c))
            Next
            For Each kv In order.OrderBy(Function(p) p.Key)
                kv.Value.Header.SetPosition(kv.Key)
            Next
            ' Columns the file does not know start hidden when NewColumnLoadStyle says so.
            If NewColumnLoadStyle = NewColumnLoadStyle.Hide Then
                For Each c As UltraGridColumn In band.Columns
                    If Not inFile.Contains(c) Then c.Hidden = True
                Next
            End If
            band.SortedColumns.Clear()
            For Each n As XmlElement In bandNode.SelectNodes("SortedColumn")
                If band.Columns.Exists(n.GetAttribute("Key")) Then
                    band.SortedColumns.Add(n.GetAttribute("Key"), n.GetAttribute("Descending") = "true")
                End If
            Next
            Grid.RequestSync(True)
        End Sub
    End Class

    Public Class BandsCollection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of UltraGridBand)
        Default Public ReadOnly Property Item(index As Integer) As UltraGridBand
            Get
                Return List(index)
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>The one level of rows a grid shows: its columns and settings.</summary>
    Public Class UltraGridBand
        Friend ReadOnly Layout As UltraGridLayout
        Private ReadOnly mColumns As ColumnsCollection
        Private mOverride As UltraGridOverride
        Private ReadOnly mSorted As SortedColumnsCollection
        Private mHeadersVisible As Boolean = True

        Friend Sub New(layout As UltraGridLayout)
            Me.Layout = layout
            mColumns = New ColumnsCollection(Me)
            mSorted = New SortedColumnsCollection(Me)
            Header = New BandHeader()
            ResetSettings()
        End Sub

        Friend Sub ResetSettings()
            mOverride = New UltraGridOverride() With {.Grid = Layout.Grid}
            mHeadersVisible = True
            ColHeaderLines = 1
        End Sub

        ''' <summary>
        ''' Index is always 0 in this stub, which holds only the one band; in the Infragistics grid
        ''' each band of a hierarchical layout has its own index in the Bands collection.
        ''' </summary>
        Public ReadOnly Property Index As Integer
            Get
                Return 0
            End Get
        End Property

        Public Property Key As String = ""
        Public ReadOnly Property Header As BandHeader
        Public Property ColHeaderLines As Integer
        Public Property Hidden As Boolean

        Public ReadOnly Property Columns As ColumnsCollection
            Get
                Return mColumns
            End Get
        End Property

        Public Property Override As UltraGridOverride
            Get
                Return mOverride
            End Get
            Set(value As UltraGridOverride)
                mOverride = value
                mOverride.Grid = Layout.Grid
                Layout.Grid.RequestSync(True)
            End Set
        End Property

        Public ReadOnly Property SortedColumns As SortedColumnsCollection
            Get
                Return mSorted
            End Get
        End Property

        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
            Get
                Return Layout.Grid.Rows.ColumnFilters
            End Get
        End Property

        Public Property ColHeadersVisible As Boolean
            Get
                Return mHeadersVisible
            End Get
            Set(value As Boolean)
                mHeadersVisible = value
                Layout.Grid.RequestSync(True)
            End Set
        End Property

        ''' <summary>The band's setting if it has one, else the grid's.</summary>
        Friend Function Resolve(Of T)(pick As Func(Of UltraGridOverride, T), defaultValue As T) As T
            Dim v As T = pick(mOverride)
            If Not Object.Equals(v, CType(Nothing, T)) Then Return v
            v = pick(Layout.Override)
            If Not Object.Equals(v, CType(Nothing, T)) Then Return v
            Return defaultValue
        End Function

        ''' <summary>The band's and then the grid's appearance put onto a style.</summary>
        Friend Sub ApplyAppearance(pick As Func(Of UltraGridOverride, Appearance), style As DataGridViewCellStyle, baseFont As Font)
            pick(Layout.Override).ApplyTo(style, baseFont)
            pick(mOverride).ApplyTo(style, baseFont)
        End Sub

        ''' <summary>Columns in the order they are shown (fixed ones first).</summary>
        Friend Function OrderedColumns() As List(Of UltraGridColumn)
            Return mColumns.List.OrderBy(Function(c) If(c.Header.Fixed, 0, 1)).ThenBy(Function(c) c.Header.VisiblePosition).ThenBy(Function(c) c.Index).ToList()
        End Function
    End Class

    Public Class BandHeader
        ' The height of a one-line header, as callers size their grids by it.
        Public Property Height As Integer = 20
        Public Property Caption As String
        Public Property Appearance As New Appearance()
    End Class

    Public Class ColumnsCollection
        Implements IEnumerable
        Friend ReadOnly List As New List(Of UltraGridColumn)
        Private ReadOnly mBand As UltraGridBand

        Friend Sub New(band As UltraGridBand)
            mBand = band
        End Sub

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return mBand
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridColumn
            Get
                Return List(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraGridColumn
            Get
                Dim c As UltraGridColumn = Find(key)
                If c Is Nothing Then Throw New ArgumentException("Key not found: " & key, "key")
                Return c
            End Get
        End Property

        Default Public ReadOnly Property Item(key As Object) As UltraGridColumn
            Get
                If TypeOf key Is UltraGridColumn Then Return CType(key, UltraGridColumn)
                If TypeOf key Is String Then Return Item(CStr(key))
                Return Item(CInt(key))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function Exists(key As String) As Boolean
            Return Find(key) IsNot Nothing
        End Function

        Public Function IndexOf(key As String) As Integer
            Dim c As UltraGridColumn = Find(key)
            Return If(c Is Nothing, -1, c.Index)
        End Function

        Public Function IndexOf(column As UltraGridColumn) As Integer
            Return List.IndexOf(column)
        End Function

        ''' <summary>Adds an unbound column.</summary>
        Public Function Add(key As String) As UltraGridColumn
            Return Add(key, key)
        End Function

        Public Function Add(key As String, caption As String) As UltraGridColumn
            Dim c As New UltraGridColumn(mBand, key, GetType(String), Nothing)
            c.Header.Caption = caption
            AddColumn(c)
            mBand.Layout.Grid.RequestSync(True)
            Return c
        End Function

        Friend Sub AddColumn(c As UltraGridColumn)
            c.Header.VisiblePositionValue = List.Count
            List.Add(c)
        End Sub

        Friend Function Find(key As String) As UltraGridColumn
            If key Is Nothing Then Return Nothing
            For Each c As UltraGridColumn In List
                If String.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase) Then Return c
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The header of a column: caption and position.</summary>
    Public Class ColumnHeader
        Private ReadOnly mColumn As UltraGridColumn
        Private mCaption As String
        Private mFixed As Boolean
        Friend VisiblePositionValue As Integer

        Friend Sub New(column As UltraGridColumn)
            mColumn = column
            Appearance = New Appearance()
            AddHandler Appearance.PropertyChanged, Sub() column.Changed(False)
        End Sub

        Public ReadOnly Property Column As UltraGridColumn
            Get
                Return mColumn
            End Get
        End Property

        Public Property Caption As String
            Get
                Return If(mCaption, mColumn.Key)
            End Get
            Set(value As String)
                mCaption = value
                mColumn.Changed(True)
            End Set
        End Property

        Public Property Appearance As Appearance
        Public Property ToolTipText As String
        Public Property FixedHeaderIndicator As FixedHeaderIndicator
        Public Property Height As Integer

        Public Property Fixed As Boolean
            Get
                Return mFixed
            End Get
            Set(value As Boolean)
                mFixed = value
                mColumn.Changed(True)
            End Set
        End Property

        ''' <summary>The column's place among the band's columns (0 = first).</summary>
        Public Property VisiblePosition As Integer
            Get
                Return VisiblePositionValue
            End Get
            Set(value As Integer)
                SetPosition(value)
            End Set
        End Property

        ''' <summary>Moves the column to a place, shifting the others.</summary>
        Friend Sub SetPosition(value As Integer)
            Dim cols As List(Of UltraGridColumn) = mColumn.Band.Columns.List.OrderBy(Function(c) c.Header.VisiblePositionValue).ThenBy(Function(c) c.Index).ToList()
            cols.Remove(mColumn)
            value = Math.Max(0, Math.Min(value, cols.Count))
            cols.Insert(value, mColumn)
            For i As Integer = 0 To cols.Count - 1
                cols(i).Header.VisiblePositionValue = i
            Next
            mColumn.Changed(True)
        End Sub
    End Class

    ''' <summary>One column of a band.</summary>
    Public Class UltraGridColumn
        Private ReadOnly mBand As UltraGridBand
        Private ReadOnly mKey As String
        Private ReadOnly mHeader As ColumnHeader
        Private ReadOnly mType As Type
        Friend ReadOnly DataColumn As DataColumn
        Private mHidden As Boolean
        Private mWidth As Integer = 100
        Private mActivation As Activation
        Private mStyle As ColumnStyle
        Private mValueList As ValueList
        Private mFormat As String
        Friend SortIndicatorValue As SortIndicator

        Friend Sub New(band As UltraGridBand, key As String, type As Type, dataColumn As DataColumn)
            mBand = band
            mKey = key
            mType = type
            Me.DataColumn = dataColumn
            mHeader = New ColumnHeader(Me)
            CellAppearance = New Appearance()
            AddHandler CellAppearance.PropertyChanged, Sub() Changed(False)
        End Sub

        Friend Sub Changed(rebuild As Boolean)
            If rebuild Then
                mBand.Layout.Grid.RequestSync(True)
            Else
                mBand.Layout.Grid.RequestRepaint()
            End If
        End Sub

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return mBand
            End Get
        End Property

        Public ReadOnly Property Key As String
            Get
                Return mKey
            End Get
        End Property

        Public ReadOnly Property Index As Integer
            Get
                Return mBand.Columns.List.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property DataType As Type
            Get
                Return mType
            End Get
        End Property

        Public ReadOnly Property Header As ColumnHeader
            Get
                Return mHeader
            End Get
        End Property

        Public Property Hidden As Boolean
            Get
                Return mHidden
            End Get
            Set(value As Boolean)
                If mHidden = value Then Return
                mHidden = value
                Changed(True)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return mWidth
            End Get
            Set(value As Integer)
                mWidth = Math.Max(5, value)
                Changed(True)
            End Set
        End Property

        Friend Sub SetWidthSilently(value As Integer)
            mWidth = value
        End Sub

        Public Property MinWidth As Integer
        Public Property MaxWidth As Integer

        Public Property CellActivation As Activation
            Get
                Return mActivation
            End Get
            Set(value As Activation)
                mActivation = value
                Changed(False)
            End Set
        End Property

        Public Property Style As ColumnStyle
            Get
                Return mStyle
            End Get
            Set(value As ColumnStyle)
                If mStyle = value Then Return
                mStyle = value
                Changed(True)
            End Set
        End Property

        Public Property ValueList As ValueList
            Get
                Return mValueList
            End Get
            Set(value As ValueList)
                mValueList = value
                If value IsNot Nothing Then AddHandler value.Changed, Sub() Changed(False)
                Changed(True)
            End Set
        End Property

        Public Property Format As String
            Get
                Return mFormat
            End Get
            Set(value As String)
                mFormat = value
                Changed(False)
            End Set
        End Property

        Public Property MaskInput As String
        Public Property MinValue As Object
        Public Property MaxValue As Object
        Public Property MaxLength As Integer
        Public Property CharacterCasing As CharacterCasing
        Public Property CellAppearance As Appearance
        Public Property ButtonDisplayStyle As ButtonDisplayStyle
        Public Property ExcludeFromColumnChooser As ExcludeFromColumnChooser
        Public Property CellMultiLine As DefaultableBoolean
        Public Property TabStop As Boolean = True
        Public Property Nullable As Integer
        Public Property AutoSizeMode As ColumnAutoSizeMode
        Public Property Tag As Object
        Public Property AllowRowFiltering As DefaultableBoolean
        Public Property NullText As String

        Public ReadOnly Property IsVisibleInLayout As Boolean
            Get
                Return Not mHidden
            End Get
        End Property

        Public Property SortIndicator As SortIndicator
            Get
                Return SortIndicatorValue
            End Get
            Set(value As SortIndicator)
                If value = SortIndicator.Ascending OrElse value = SortIndicator.Descending Then
                    mBand.SortedColumns.Add(Me, value = SortIndicator.Descending)
                ElseIf mBand.SortedColumns.IndexOf(Me) >= 0 Then
                    mBand.SortedColumns.Remove(Me)
                End If
            End Set
        End Property

        ''' <summary>Sets the width to fit the header and the values of the rows.</summary>
        Public Sub PerformAutoResize()
            Dim grid As UltraGrid = mBand.Layout.Grid
            Dim f As Font = grid.Font
            Dim w As Integer = TextRenderer.MeasureText(Header.Caption, New Font(f, FontStyle.Bold)).Width
            For Each r As UltraGridRow In grid.Rows.List
                w = Math.Max(w, TextRenderer.MeasureText(r.Cells(Me).Text, f).Width)
            Next
            Width = w + 12
        End Sub

        ''' <summary>
        ''' The type argument is ignored in this stub, which always measures the header and every
        ''' row in the grid's Rows list; the Infragistics grid uses the auto-size type to choose
        ''' which rows are measured.
        ''' </summary>
        Public Sub PerformAutoResize(type As Integer)
            PerformAutoResize()
        End Sub

        ''' <summary>The effective activation of the column's cells (grid/band AllowUpdate included).</summary>
        Friend ReadOnly Property ResolvedActivation As Activation
            Get
                If mActivation <> Activation.AllowEdit Then Return mActivation
                If mBand.Resolve(Function(o) o.AllowUpdate, DefaultableBoolean.True) = DefaultableBoolean.False Then Return Activation.NoEdit
                If DataColumn IsNot Nothing AndAlso DataColumn.ReadOnly Then Return Activation.NoEdit
                Return Activation.AllowEdit
            End Get
        End Property

        Friend ReadOnly Property IsCheckBox As Boolean
            Get
                Return mStyle = ColumnStyle.CheckBox OrElse mStyle = ColumnStyle.TriStateCheckBox OrElse
                    (mStyle = ColumnStyle.Default AndAlso mType Is GetType(Boolean) AndAlso mValueList Is Nothing)
            End Get
        End Property

        Friend ReadOnly Property IsNumeric As Boolean
            Get
                Select Case mStyle
                    Case ColumnStyle.Integer, ColumnStyle.IntegerNonNegative, ColumnStyle.IntegerPositive, ColumnStyle.IntegerWithSpin,
                         ColumnStyle.Double, ColumnStyle.DoubleNonNegative, ColumnStyle.DoublePositive, ColumnStyle.DoubleWithSpin,
                         ColumnStyle.Currency, ColumnStyle.CurrencyNonNegative, ColumnStyle.CurrencyPositive
                        Return True
                End Select
                Return mStyle = ColumnStyle.Default AndAlso IsNumericType(mType)
            End Get
        End Property

        Friend ReadOnly Property IsDate As Boolean
            Get
                Select Case mStyle
                    Case ColumnStyle.Date, ColumnStyle.DateWithSpin, ColumnStyle.DateWithoutDropDown, ColumnStyle.DateTime,
                         ColumnStyle.DateTimeWithoutDropDown, ColumnStyle.DateTimeWithSpin, ColumnStyle.DropDownCalendar
                        Return True
                End Select
                Return mStyle = ColumnStyle.Default AndAlso mType Is GetType(DateTime)
            End Get
        End Property

        Friend Shared Function IsNumericType(t As Type) As Boolean
            Return t Is GetType(Integer) OrElse t Is GetType(Long) OrElse t Is GetType(Short) OrElse t Is GetType(Byte) OrElse
                t Is GetType(Decimal) OrElse t Is GetType(Double) OrElse t Is GetType(Single) OrElse t Is GetType(SByte) OrElse
                t Is GetType(UInteger) OrElse t Is GetType(ULong) OrElse t Is GetType(UShort)
        End Function

        ''' <summary>The text a cell of this column shows for a value.</summary>
        Friend Function FormatValue(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return If(NullText, "")
            If IsCheckBox Then Return If(IsTrue(value), "1", "0")
            If mValueList IsNot Nothing Then Return mValueList.TextOf(value)
            If Not String.IsNullOrEmpty(mFormat) AndAlso TypeOf value Is IFormattable Then
                Return CType(value, IFormattable).ToString(mFormat, Nothing)
            End If
            If TypeOf value Is DateTime AndAlso IsDate Then
                Dim d As DateTime = CDate(value)
                If d.TimeOfDay = TimeSpan.Zero OrElse mStyle = ColumnStyle.DateWithSpin OrElse mStyle = ColumnStyle.Date Then Return d.ToShortDateString()
            End If
            Return Convert.ToString(value)
        End Function

        Friend Shared Function IsTrue(value As Object) As Boolean
            If value Is Nothing OrElse IsDBNull(value) Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            Dim s As String = Convert.ToString(value).Trim()
            If s = "" Then Return False
            Dim d As Double
            If Double.TryParse(s, d) Then Return d <> 0
            Return s.Equals("true", StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Turns an entered value into one the column stores; throws when it can't.</summary>
        Friend Function ConvertValue(value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return DBNull.Value
            If TypeOf value Is String AndAlso CStr(value) = "" AndAlso mType IsNot GetType(String) Then Return DBNull.Value
            If IsCheckBox AndAlso mType IsNot GetType(Boolean) AndAlso TypeOf value Is Boolean Then value = If(CBool(value), 1, 0)
            Dim t As Type = mType
            If t Is Nothing OrElse t Is GetType(Object) OrElse t.IsInstanceOfType(value) Then Return value
            If t Is GetType(Boolean) AndAlso Not TypeOf value Is Boolean Then Return IsTrue(value)
            If t Is GetType(Guid) Then Return New Guid(Convert.ToString(value))
            Return Convert.ChangeType(value, t)
        End Function

        Public Overrides Function ToString() As String
            Return mKey
        End Function
    End Class

    ''' <summary>The columns a band is sorted by, in order.</summary>
    Public Class SortedColumnsCollection
        Implements IEnumerable
        Private ReadOnly mBand As UltraGridBand
        Private ReadOnly mList As New List(Of UltraGridColumn)

        Friend Sub New(band As UltraGridBand)
            mBand = band
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridColumn
            Get
                Return mList(index)
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraGridColumn
            Get
                Dim i As Integer = IndexOf(key)
                If i < 0 Then Throw New ArgumentException("Key not found: " & key, "key")
                Return mList(i)
            End Get
        End Property

        Public Function Add(key As String, descending As Boolean) As UltraGridColumn
            Return Add(mBand.Columns(key), descending)
        End Function

        Public Function Add(column As UltraGridColumn, descending As Boolean) As UltraGridColumn
            If Not mList.Contains(column) Then mList.Add(column)
            column.SortIndicatorValue = If(descending, SortIndicator.Descending, SortIndicator.Ascending)
            mBand.Layout.Grid.ApplySort()
            Return column
        End Function

        ''' <summary>
        ''' The groupBy argument is ignored in this stub, so the column is only sorted; in the
        ''' Infragistics grid, passing True also groups the band's rows by that column.
        ''' </summary>
        Public Function Add(column As UltraGridColumn, descending As Boolean, groupBy As Boolean) As UltraGridColumn
            Return Add(column, descending)
        End Function

        Public Sub Remove(key As String)
            Remove(mBand.Columns(key))
        End Sub

        Public Sub Remove(column As UltraGridColumn)
            If mList.Remove(column) Then
                column.SortIndicatorValue = SortIndicator.None
                mBand.Layout.Grid.ApplySort()
            End If
        End Sub

        Public Sub Remove(index As Integer)
            Remove(mList(index))
        End Sub

        Public Function IndexOf(key As String) As Integer
            For i As Integer = 0 To mList.Count - 1
                If String.Equals(mList(i).Key, key, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        Public Function IndexOf(column As UltraGridColumn) As Integer
            Return mList.IndexOf(column)
        End Function

        Public Sub Clear()
            For Each c As UltraGridColumn In mList
                c.SortIndicatorValue = SortIndicator.None
            Next
            mList.Clear()
            mBand.Layout.Grid.ApplySort()
        End Sub

        ' Drops every sorted column but one, without sorting.
        Friend Sub ClearKeep(keep As UltraGridColumn)
            mList.RemoveAll(Function(c) c IsNot keep)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>The value lists of a grid, by key.</summary>
    Public Class ValueListsCollection
        Implements IEnumerable
        Private ReadOnly mList As New List(Of ValueList)

        Public Function Add(key As String) As ValueList
            If Exists(key) Then Throw New ArgumentException("Key already exists: " & key, "key")
            Dim v As New ValueList(key)
            mList.Add(v)
            Return v
        End Function

        Public Function Add(valueList As ValueList) As ValueList
            mList.Add(valueList)
            Return valueList
        End Function

        Public Function Exists(key As String) As Boolean
            Return mList.Any(Function(v) String.Equals(v.Key, key, StringComparison.OrdinalIgnoreCase))
        End Function

        Default Public ReadOnly Property Item(key As String) As ValueList
            Get
                Dim v As ValueList = mList.FirstOrDefault(Function(x) String.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase))
                If v Is Nothing Then Throw New ArgumentException("Key not found: " & key, "key")
                Return v
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ValueList
            Get
                Return mList(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Sub Clear()
            mList.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.GetEnumerator()
        End Function
    End Class

    ''' <summary>One key mapping: a key, in given states, performs a grid action.</summary>
    Public Class GridKeyActionMapping
        Public Sub New(keyCode As Keys, actionCode As UltraGridAction, stateDisallowed As UltraGridState, stateRequired As UltraGridState, specialKeysDisallowed As SpecialKeys, specialKeysRequired As SpecialKeys)
            Me.KeyCode = keyCode
            Me.ActionCode = actionCode
            Me.StateDisallowed = stateDisallowed
            Me.StateRequired = stateRequired
            Me.SpecialKeysDisallowed = specialKeysDisallowed
            Me.SpecialKeysRequired = specialKeysRequired
        End Sub
        Public Property KeyCode As Keys
        Public Property ActionCode As UltraGridAction
        Public Property StateDisallowed As UltraGridState
        Public Property StateRequired As UltraGridState
        Public Property SpecialKeysDisallowed As SpecialKeys
        Public Property SpecialKeysRequired As SpecialKeys
    End Class

    ''' <summary>The key mappings a grid acts on, first match wins.</summary>
    Public Class GridKeyActionMappings
        Implements IEnumerable
        Private ReadOnly mList As New List(Of GridKeyActionMapping)

        ''' <summary>
        ''' This stub starts with a short set of default mappings for tab, arrows, Home, End,
        ''' paging, F2, F4, Escape and Space, while the Infragistics grid's default key action
        ''' mappings cover many more keys and actions.
        ''' </summary>
        Friend Sub New()
            Dim all As SpecialKeys = SpecialKeys.All
            Dim ie As UltraGridState = UltraGridState.InEdit
            Dim ck As UltraGridState = UltraGridState.IsCheckbox
            Dim dd As UltraGridState = UltraGridState.IsDroppedDown
            Dim cell As UltraGridState = UltraGridState.Cell
            Add(New GridKeyActionMapping(Keys.Tab, UltraGridAction.NextCellByTab, 0, 0, all, 0))
            Add(New GridKeyActionMapping(Keys.Tab, UltraGridAction.PrevCellByTab, 0, 0, SpecialKeys.Ctrl Or SpecialKeys.Alt, SpecialKeys.Shift))
            Add(New GridKeyActionMapping(Keys.Up, UltraGridAction.AboveCell, dd, cell, SpecialKeys.Alt, 0))
            Add(New GridKeyActionMapping(Keys.Down, UltraGridAction.BelowCell, dd, cell, SpecialKeys.Alt, 0))
            Add(New GridKeyActionMapping(Keys.Up, UltraGridAction.PrevRow, cell, 0, SpecialKeys.Alt, 0))
            Add(New GridKeyActionMapping(Keys.Down, UltraGridAction.NextRow, cell, 0, SpecialKeys.Alt, 0))
            Add(New GridKeyActionMapping(Keys.Right, UltraGridAction.NextCell, ie, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.Left, UltraGridAction.PrevCell, ie, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstCellInRow, ie, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.End, UltraGridAction.LastCellInRow, ie, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.Home, UltraGridAction.FirstRowInGrid, ie, 0, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl))
            Add(New GridKeyActionMapping(Keys.End, UltraGridAction.LastRowInGrid, ie, 0, SpecialKeys.Alt Or SpecialKeys.Shift, SpecialKeys.Ctrl))
            Add(New GridKeyActionMapping(Keys.PageDown, UltraGridAction.PageDownCell, dd, 0, all, 0))
            Add(New GridKeyActionMapping(Keys.PageUp, UltraGridAction.PageUpCell, dd, 0, all, 0))
            Add(New GridKeyActionMapping(Keys.F2, UltraGridAction.ToggleEditMode, 0, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.F4, UltraGridAction.ToggleDropdown, 0, cell, all, 0))
            Add(New GridKeyActionMapping(Keys.Escape, UltraGridAction.UndoCell, 0, ie, all, 0))
            Add(New GridKeyActionMapping(Keys.Space, UltraGridAction.ToggleCheckbox, ie, ck, all, 0))
        End Sub

        Public Sub Add(mapping As GridKeyActionMapping)
            mList.Add(mapping)
        End Sub

        Public Sub Remove(mapping As GridKeyActionMapping)
            mList.Remove(mapping)
        End Sub

        Public Sub Clear()
            mList.Clear()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As GridKeyActionMapping
            Get
                Return mList(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mList.ToList().GetEnumerator()
        End Function

        ''' <summary>The first mapping that fits the key, the state and the modifier keys, or Nothing.</summary>
        Friend Function Find(key As Keys, state As UltraGridState, special As SpecialKeys) As GridKeyActionMapping
            For Each m As GridKeyActionMapping In mList
                If m.KeyCode <> key Then Continue For
                If (state And m.StateDisallowed) <> 0 Then Continue For
                If (state And m.StateRequired) <> m.StateRequired Then Continue For
                If (special And m.SpecialKeysDisallowed) <> 0 Then Continue For
                If (special And m.SpecialKeysRequired) <> m.SpecialKeysRequired Then Continue For
                Return m
            Next
            Return Nothing
        End Function
    End Class

End Namespace
