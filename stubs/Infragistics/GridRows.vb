' Stands in for the row side of Infragistics.Win.UltraWinGrid: RowsCollection with its filter row
' and column filters, UltraGridRow, UltraGridCell and the grid's selection.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The data rows of a grid in their sorted order (the filter row is not among them).</summary>
    Public Class RowsCollection
        Implements IEnumerable
        Friend ReadOnly Grid As UltraGrid
        Friend List As New List(Of UltraGridRow)
        Private ReadOnly mFilterRow As UltraGridFilterRow
        Private ReadOnly mFilters As ColumnFiltersCollection

        Friend Sub New(grid As UltraGrid)
            Me.Grid = grid
            mFilterRow = New UltraGridFilterRow(grid)
            mFilters = New ColumnFiltersCollection(grid)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                Return List(index)
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return Grid.DisplayLayout.Bands(0)
            End Get
        End Property

        ''' <summary>The row where filter values are typed (Index -1).</summary>
        Public ReadOnly Property FilterRow As UltraGridFilterRow
            Get
                Return mFilterRow
            End Get
        End Property

        Public ReadOnly Property ColumnFilters As ColumnFiltersCollection
            Get
                Return mFilters
            End Get
        End Property

        ''' <summary>Rows that pass the column filters.</summary>
        Public ReadOnly Property FilteredInRowCount As Integer
            Get
                Return List.Where(Function(r) Not r.IsFilteredOut).Count()
            End Get
        End Property

        Public ReadOnly Property FilteredInNonGroupByRowCount As Integer
            Get
                Return FilteredInRowCount
            End Get
        End Property

        Public Function GetFilteredInNonGroupByRows() As UltraGridRow()
            Return List.Where(Function(r) Not r.IsFilteredOut).ToArray()
        End Function

        ''' <summary>Rows on show (not hidden, not filtered out), the filter row included when shown.</summary>
        Public ReadOnly Property VisibleRowCount As Integer
            Get
                Return List.Where(Function(r) r.IsVisible).Count() + If(Grid.FilterRowShown, 1, 0)
            End Get
        End Property

        Public Function IndexOf(row As UltraGridRow) As Integer
            Return List.IndexOf(row)
        End Function

        ''' <summary>
        ''' The action argument is ignored in this stub, so every call only asks the grid to sync.
        ''' In Infragistics, the RefreshRow value passed chooses between repainting, firing
        ''' InitializeRow and reloading the data.
        ''' </summary>
        Public Sub Refresh(action As Integer)
            Grid.RequestSync(False)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New RowEnumerator(List.ToList())
        End Function

        ''' <summary>Applies the column filters to every row again.</summary>
        Friend Sub ApplyFilters()
            For Each r As UltraGridRow In List
                r.IsFilteredOut = Not mFilters.Passes(r)
            Next
        End Sub
    End Class

    ''' <summary>Walks a grid's rows.</summary>
    Public Class RowEnumerator
        Implements IEnumerator
        Private ReadOnly mRows As List(Of UltraGridRow)
        Private mPos As Integer = -1
        Friend Sub New(rows As List(Of UltraGridRow))
            mRows = rows
        End Sub
        Public ReadOnly Property Current As Object Implements IEnumerator.Current
            Get
                Return mRows(mPos)
            End Get
        End Property
        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            mPos += 1
            Return mPos < mRows.Count
        End Function
        Public Sub Reset() Implements IEnumerator.Reset
            mPos = -1
        End Sub
    End Class

    ''' <summary>One row of a grid, bound to a row of the data table.</summary>
    Public Class UltraGridRow
        Friend ReadOnly Grid As UltraGrid
        Friend ReadOnly DataRow As DataRow
        Private ReadOnly mCells As CellsCollection
        Private mHidden As Boolean
        Private mAppearance As Appearance
        Friend IsFilteredOut As Boolean
        ''' <summary>Values the cells had before their first change since the row was last committed.</summary>
        Friend Originals As Dictionary(Of UltraGridColumn, Object)

        Friend Sub New(grid As UltraGrid, dataRow As DataRow)
            Me.Grid = grid
            Me.DataRow = dataRow
            mCells = New CellsCollection(Me)
        End Sub

        ''' <summary>The row's place in the grid's rows (-1 for the filter row).</summary>
        Public Overridable ReadOnly Property Index As Integer
            Get
                Return Grid.Rows.List.IndexOf(Me)
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return Grid.DisplayLayout.Bands(0)
            End Get
        End Property

        Public ReadOnly Property Cells As CellsCollection
            Get
                Return mCells
            End Get
        End Property

        Public Overridable ReadOnly Property IsFilterRow As Boolean
            Get
                Return False
            End Get
        End Property

        Public Property Hidden As Boolean
            Get
                Return mHidden
            End Get
            Set(value As Boolean)
                If mHidden = value Then Return
                mHidden = value
                Grid.RequestSync(False)
            End Set
        End Property

        Public Property Appearance As Appearance
            Get
                If mAppearance Is Nothing Then
                    mAppearance = New Appearance()
                    AddHandler mAppearance.PropertyChanged, Sub() Grid.RequestRepaint()
                End If
                Return mAppearance
            End Get
            Set(value As Appearance)
                mAppearance = value
                AddHandler mAppearance.PropertyChanged, Sub() Grid.RequestRepaint()
                Grid.RequestRepaint()
            End Set
        End Property

        Friend ReadOnly Property HasAppearance As Boolean
            Get
                Return mAppearance IsNot Nothing
            End Get
        End Property

        Public Property Selected As Boolean
            Get
                Return Grid.Selected.Rows.Contains(Me)
            End Get
            Set(value As Boolean)
                Grid.Selected.Rows.SetSelected(Me, value)
            End Set
        End Property

        Public Property Tag As Object

        ' Height of the row on screen.
        Public ReadOnly Property Height As Integer
            Get
                ' Height is read-only in this stub and is always the grid's single row height. In
                ' Infragistics, a row's Height can be set for each row.
                Return Grid.RowHeight
            End Get
        End Property

        Public ReadOnly Property VisibleIndex As Integer
            Get
                Return Grid.VisibleRows.IndexOf(Me)
            End Get
        End Property

        ''' <summary>Shown: not hidden and not filtered out.</summary>
        Friend Overridable ReadOnly Property IsVisible As Boolean
            Get
                Return Not mHidden AndAlso Not IsFilteredOut
            End Get
        End Property

        Public Function Activate() As Boolean
            Grid.ActiveRow = Me
            Return Grid.ActiveRow Is Me
        End Function

        ''' <summary>Commits the row's changes (they are already in the data table).</summary>
        Public Function Update() As Boolean
            ' This stub raises no row-update events: it only forgets the saved original values and
            ' returns True. Infragistics raises BeforeRowUpdate and AfterRowUpdate when it commits
            ' a row.
            Originals = Nothing
            Return True
        End Function

        Public Sub Refresh()
            Grid.RequestRepaint()
        End Sub

        ''' <summary>Removes the row from the grid and the data table.</summary>
        Public Function Delete(displayPrompt As Boolean) As Boolean
            ' displayPrompt is ignored in this stub, so no confirmation is ever shown and the
            ' result is always True. In Infragistics, passing True asks the user to confirm the
            ' delete first.
            If DataRow IsNot Nothing Then DataRow.Delete()
            Return True
        End Function

        Public Function Delete() As Boolean
            Return Delete(False)
        End Function

        ''' <summary>Reads the stored value of a column.</summary>
        Friend Overridable Function GetValue(column As UltraGridColumn) As Object
            If DataRow Is Nothing OrElse column.DataColumn Is Nothing Then Return mCells(column).UnboundValue
            If DataRow.RowState = DataRowState.Deleted OrElse DataRow.RowState = DataRowState.Detached AndAlso DataRow.Table Is Nothing Then Return DBNull.Value
            Return DataRow(column.DataColumn)
        End Function

        ''' <summary>Stores a value of a column.</summary>
        Friend Overridable Sub StoreValue(column As UltraGridColumn, value As Object)
            If DataRow Is Nothing OrElse column.DataColumn Is Nothing Then
                mCells(column).UnboundValue = value
            Else
                If Originals Is Nothing Then Originals = New Dictionary(Of UltraGridColumn, Object)
                If Not Originals.ContainsKey(column) Then Originals(column) = DataRow(column.DataColumn)
                Grid.StoringValue = True
                Try
                    DataRow(column.DataColumn) = value
                Finally
                    Grid.StoringValue = False
                End Try
            End If
        End Sub
    End Class

    ''' <summary>A row that groups rows (the grid shows no group-by rows; the type is for type tests).</summary>
    Public Class UltraGridGroupByRow
        Inherits UltraGridRow
        Private Sub New(grid As UltraGrid)
            MyBase.New(grid, Nothing)
        End Sub
    End Class

    ''' <summary>The row above the data rows where the user types a value to filter a column by.</summary>
    Public Class UltraGridFilterRow
        Inherits UltraGridRow

        Friend Sub New(grid As UltraGrid)
            MyBase.New(grid, Nothing)
        End Sub

        Public Overrides ReadOnly Property Index As Integer
            Get
                Return -1
            End Get
        End Property

        Public Overrides ReadOnly Property IsFilterRow As Boolean
            Get
                Return True
            End Get
        End Property

        Friend Overrides ReadOnly Property IsVisible As Boolean
            Get
                Return Grid.FilterRowShown
            End Get
        End Property

        Friend Overrides Function GetValue(column As UltraGridColumn) As Object
            Return If(Cells(column).UnboundValue, DBNull.Value)
        End Function

        ''' <summary>A value typed in the filter row becomes the column's filter (starts with).</summary>
        Friend Overrides Sub StoreValue(column As UltraGridColumn, value As Object)
            Cells(column).UnboundValue = value
            Dim f As ColumnFilter = Grid.Rows.ColumnFilters(column)
            f.FilterConditions.ClearSilently()
            If value IsNot Nothing AndAlso Not IsDBNull(value) AndAlso Convert.ToString(value) <> "" Then
                f.FilterConditions.AddSilently(New FilterCondition(column, FilterComparisionOperator.StartsWith, value))
            End If
            Grid.FiltersChanged()
        End Sub
    End Class

    ''' <summary>The cells of a row, by column index or key.</summary>
    Public Class CellsCollection
        Implements IEnumerable
        Private ReadOnly mRow As UltraGridRow
        Private ReadOnly mCells As New Dictionary(Of UltraGridColumn, UltraGridCell)

        Friend Sub New(row As UltraGridRow)
            mRow = row
        End Sub

        Private ReadOnly Property Columns As ColumnsCollection
            Get
                Return mRow.Grid.DisplayLayout.Bands(0).Columns
            End Get
        End Property

        Default Public ReadOnly Property Item(column As UltraGridColumn) As UltraGridCell
            Get
                Dim c As UltraGridCell = Nothing
                If Not mCells.TryGetValue(column, c) Then
                    c = New UltraGridCell(mRow, column)
                    mCells(column) = c
                End If
                Return c
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridCell
            Get
                Return Item(Columns(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As UltraGridCell
            Get
                Return Item(Columns(key))
            End Get
        End Property

        Default Public ReadOnly Property Item(key As Object) As UltraGridCell
            Get
                Return Item(Columns(key))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Columns.Count
            End Get
        End Property

        Public Function Exists(key As String) As Boolean
            Return Columns.Exists(key)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Columns.List.Select(Function(c) Item(c)).ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>One cell: a row's value of a column.</summary>
    Public Class UltraGridCell
        Private ReadOnly mRow As UltraGridRow
        Private ReadOnly mColumn As UltraGridColumn
        Private mAppearance As Appearance
        Private mEditor As EmbeddableEditorBase
        Friend UnboundValue As Object

        Friend Sub New(row As UltraGridRow, column As UltraGridColumn)
            mRow = row
            mColumn = column
        End Sub

        Public ReadOnly Property Row As UltraGridRow
            Get
                Return mRow
            End Get
        End Property

        Public ReadOnly Property Column As UltraGridColumn
            Get
                Return mColumn
            End Get
        End Property

        Public ReadOnly Property Band As UltraGridBand
            Get
                Return mColumn.Band
            End Get
        End Property

        Private ReadOnly Property Grid As UltraGrid
            Get
                Return mRow.Grid
            End Get
        End Property

        ''' <summary>The stored value. Setting it goes through BeforeCellUpdate and AfterCellUpdate.</summary>
        Public Property Value As Object
            Get
                Return mRow.GetValue(mColumn)
            End Get
            Set(value As Object)
                Grid.UpdateCellValue(Me, value, True)
            End Set
        End Property

        ''' <summary>Sets the value (storeInUndoStack is accepted only).</summary>
        Public Sub SetValue(value As Object, storeInUndoStack As Boolean)
            Grid.UpdateCellValue(Me, value, True)
        End Sub

        Public Sub SetValue(value As Object, storeInUndoStack As Boolean, suppressCellDataError As Boolean)
            ' suppressCellDataError is dropped in this stub, so the call behaves exactly like the
            ' two-argument overload.
            SetValue(value, storeInUndoStack)
        End Sub

        ''' <summary>The text shown; while the cell is edited, the text in the editor.</summary>
        Public ReadOnly Property Text As String
            Get
                If IsInEditMode Then Return Grid.EditorText
                Return mColumn.FormatValue(Value)
            End Get
        End Property

        ''' <summary>The value before the row's current uncommitted changes.</summary>
        Public ReadOnly Property OriginalValue As Object
            Get
                Dim v As Object = Nothing
                If mRow.Originals IsNot Nothing AndAlso mRow.Originals.TryGetValue(mColumn, v) Then Return v
                Return Value
            End Get
        End Property

        Public Property Tag As Object

        Public Property Appearance As Appearance
            Get
                If mAppearance Is Nothing Then
                    mAppearance = New Appearance()
                    AddHandler mAppearance.PropertyChanged, Sub() Grid.RequestRepaint()
                End If
                Return mAppearance
            End Get
            Set(value As Appearance)
                mAppearance = value
                AddHandler mAppearance.PropertyChanged, Sub() Grid.RequestRepaint()
                Grid.RequestRepaint()
            End Set
        End Property

        Friend ReadOnly Property HasAppearance As Boolean
            Get
                Return mAppearance IsNot Nothing
            End Get
        End Property

        Private mActivation As Activation
        Public Property Activation As Activation
            Get
                Return mActivation
            End Get
            Set(value As Activation)
                mActivation = value
                Grid.RequestRepaint()
            End Set
        End Property

        Public Property Hidden As Boolean

        ' Style of this cell only (EditButton etc.); accepted, the column's style rules.
        Public Property Style As ColumnStyle

        ' An editor control for this cell; a date editor makes the cell take dates.
        Public Property EditorComponent As Object

        ''' <summary>The activation of the cell with its column's and the grid's.</summary>
        Friend ReadOnly Property ResolvedActivation As Activation
            Get
                If mRow.IsFilterRow Then Return Activation.AllowEdit
                Dim a As Activation = mColumn.ResolvedActivation
                If mActivation > a Then a = mActivation
                Return a
            End Get
        End Property

        Public Function Activate() As Boolean
            Grid.ActiveCell = Me
            Return Grid.ActiveCell Is Me
        End Function

        Public Property Selected As Boolean
            Get
                Return Grid.Selected.Cells.Contains(Me)
            End Get
            Set(value As Boolean)
                Grid.Selected.Cells.SetSelected(Me, value)
            End Set
        End Property

        Public ReadOnly Property IsInEditMode As Boolean
            Get
                Return Grid.EditingCell Is Me
            End Get
        End Property

        Public ReadOnly Property CanEnterEditMode As Boolean
            Get
                Return ResolvedActivation = Activation.AllowEdit AndAlso Not mColumn.Hidden AndAlso mRow.IsVisible
            End Get
        End Property

        ''' <summary>Caret position in the editor while editing.</summary>
        Public Property SelStart As Integer
            Get
                Return EditorResolved.SelectionStart
            End Get
            Set(value As Integer)
                EditorResolved.SelectionStart = value
                EditorResolved.SelectionLength = 0
            End Set
        End Property

        ''' <summary>The editor of the cell (a masked one for numbers and dates).</summary>
        Public ReadOnly Property EditorResolved As EmbeddableEditorBase
            Get
                If mEditor Is Nothing Then
                    mEditor = If(mColumn.IsNumeric OrElse mColumn.IsDate OrElse EditorComponent IsNot Nothing, New EditorWithMask(), New EmbeddableEditorBase())
                    mEditor.EditBox = Function() If(IsInEditMode, Grid.EditBox, Nothing)
                    mEditor.Validator = Function() Grid.EditorTextIsValid(Me)
                End If
                Return mEditor
            End Get
        End Property

        Public Sub Refresh()
            Grid.RequestRepaint()
        End Sub
    End Class

    ' ---------------------------------------------------------------- filters

    Public Class FilterCondition
        Friend Sub New(column As UltraGridColumn, op As FilterComparisionOperator, value As Object)
            Me.Column = column
            Me.ComparisionOperator = op
            Me.CompareValue = value
        End Sub
        Public ReadOnly Property Column As UltraGridColumn
        Public Property ComparisionOperator As FilterComparisionOperator
        Public Property CompareValue As Object

        ''' <summary>Whether a row's value of the column meets the condition.</summary>
        Friend Function Meets(row As UltraGridRow) As Boolean
            Dim v As Object = row.Cells(Column).Value
            Dim text As String = Column.FormatValue(v)
            Dim cmp As String = If(CompareValue Is Nothing OrElse IsDBNull(CompareValue), "", Convert.ToString(CompareValue))
            Dim ic As StringComparison = StringComparison.CurrentCultureIgnoreCase
            Select Case ComparisionOperator
                Case FilterComparisionOperator.StartsWith : Return text.StartsWith(cmp, ic)
                Case FilterComparisionOperator.DoesNotStartWith : Return Not text.StartsWith(cmp, ic)
                Case FilterComparisionOperator.EndsWith : Return text.EndsWith(cmp, ic)
                Case FilterComparisionOperator.DoesNotEndWith : Return Not text.EndsWith(cmp, ic)
                Case FilterComparisionOperator.Contains : Return text.IndexOf(cmp, ic) >= 0
                Case FilterComparisionOperator.DoesNotContain : Return text.IndexOf(cmp, ic) < 0
                Case FilterComparisionOperator.Like : Return text.ToUpper() Like cmp.ToUpper()
                Case FilterComparisionOperator.NotLike : Return Not text.ToUpper() Like cmp.ToUpper()
                Case FilterComparisionOperator.Match : Return System.Text.RegularExpressions.Regex.IsMatch(text, cmp, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Case FilterComparisionOperator.DoesNotMatch : Return Not System.Text.RegularExpressions.Regex.IsMatch(text, cmp, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End Select
            Dim c As Integer = RowSorter.CompareValues(v, CompareValue)
            Select Case ComparisionOperator
                Case FilterComparisionOperator.Equals : Return c = 0
                Case FilterComparisionOperator.NotEquals : Return c <> 0
                Case FilterComparisionOperator.LessThan : Return c < 0
                Case FilterComparisionOperator.LessThanOrEqualTo : Return c <= 0
                Case FilterComparisionOperator.GreaterThan : Return c > 0
                Case FilterComparisionOperator.GreaterThanOrEqualTo : Return c >= 0
            End Select
            Return True
        End Function
    End Class

    Public Class FilterConditionsCollection
        Implements IEnumerable
        Private ReadOnly mFilter As ColumnFilter
        Friend ReadOnly List As New List(Of FilterCondition)

        Friend Sub New(filter As ColumnFilter)
            mFilter = filter
        End Sub

        Public Function Add(op As FilterComparisionOperator, compareValue As Object) As FilterCondition
            Dim c As New FilterCondition(mFilter.Column, op, compareValue)
            List.Add(c)
            mFilter.Grid.FiltersChanged()
            Return c
        End Function

        Public Function Add(condition As FilterCondition) As FilterCondition
            List.Add(condition)
            mFilter.Grid.FiltersChanged()
            Return condition
        End Function

        Friend Sub AddSilently(condition As FilterCondition)
            List.Add(condition)
        End Sub

        Friend Sub ClearSilently()
            List.Clear()
        End Sub

        Public Sub Clear()
            List.Clear()
            mFilter.Grid.FiltersChanged()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As FilterCondition
            Get
                Return List(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    ''' <summary>The filter of one column: conditions joined by a logical operator.</summary>
    Public Class ColumnFilter
        Friend ReadOnly Grid As UltraGrid
        Private ReadOnly mColumn As UltraGridColumn
        Private ReadOnly mConditions As FilterConditionsCollection

        Friend Sub New(grid As UltraGrid, column As UltraGridColumn)
            Me.Grid = grid
            mColumn = column
            mConditions = New FilterConditionsCollection(Me)
        End Sub

        Public ReadOnly Property Column As UltraGridColumn
            Get
                Return mColumn
            End Get
        End Property

        Public ReadOnly Property FilterConditions As FilterConditionsCollection
            Get
                Return mConditions
            End Get
        End Property

        Public Property LogicalOperator As FilterLogicalOperator

        Public Sub ClearFilterConditions()
            mConditions.Clear()
        End Sub

        Friend Function Passes(row As UltraGridRow) As Boolean
            If mConditions.List.Count = 0 Then Return True
            If LogicalOperator = FilterLogicalOperator.Or Then Return mConditions.List.Any(Function(c) c.Meets(row))
            Return mConditions.List.All(Function(c) c.Meets(row))
        End Function
    End Class

    ''' <summary>The column filters of a grid's rows, by column index, key or column.</summary>
    Public Class ColumnFiltersCollection
        Implements IEnumerable
        Private ReadOnly mGrid As UltraGrid
        Private ReadOnly mFilters As New Dictionary(Of UltraGridColumn, ColumnFilter)

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
        End Sub

        Private ReadOnly Property Columns As ColumnsCollection
            Get
                Return mGrid.DisplayLayout.Bands(0).Columns
            End Get
        End Property

        Default Public ReadOnly Property Item(column As UltraGridColumn) As ColumnFilter
            Get
                Dim f As ColumnFilter = Nothing
                If Not mFilters.TryGetValue(column, f) Then
                    f = New ColumnFilter(mGrid, column)
                    mFilters(column) = f
                End If
                Return f
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As ColumnFilter
            Get
                Return Item(Columns(index))
            End Get
        End Property

        Default Public ReadOnly Property Item(key As String) As ColumnFilter
            Get
                Return Item(Columns(key))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Columns.Count
            End Get
        End Property

        Public Sub ClearAllFilters()
            For Each f As ColumnFilter In mFilters.Values
                f.FilterConditions.ClearSilently()
            Next
            For Each c As UltraGridCell In mGrid.Rows.FilterRow.Cells
                c.UnboundValue = Nothing
            Next
            mGrid.FiltersChanged()
        End Sub

        Friend Function Passes(row As UltraGridRow) As Boolean
            For Each f As ColumnFilter In mFilters.Values
                If Not f.Passes(row) Then Return False
            Next
            Return True
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Columns.List.Select(Function(c) Item(c)).ToList().GetEnumerator()
        End Function
    End Class

    ' ---------------------------------------------------------------- selection

    ''' <summary>Selected rows, cells and columns of a grid.</summary>
    Public Class Selected
        Private ReadOnly mRows As SelectedRowsCollection
        Private ReadOnly mCells As SelectedCellsCollection
        Private ReadOnly mColumns As New List(Of UltraGridColumn)

        Friend Sub New(grid As UltraGrid)
            mRows = New SelectedRowsCollection(grid)
            mCells = New SelectedCellsCollection(grid)
        End Sub

        Public ReadOnly Property Rows As SelectedRowsCollection
            Get
                Return mRows
            End Get
        End Property

        Public ReadOnly Property Cells As SelectedCellsCollection
            Get
                Return mCells
            End Get
        End Property

        Public ReadOnly Property Columns As List(Of UltraGridColumn)
            Get
                Return mColumns
            End Get
        End Property
    End Class

    Public Class SelectedCellsCollection
        Implements IEnumerable
        Private ReadOnly mGrid As UltraGrid
        Friend ReadOnly List As New List(Of UltraGridCell)

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridCell
            Get
                Return List(index)
            End Get
        End Property

        Public Function Contains(cell As UltraGridCell) As Boolean
            Return List.Contains(cell)
        End Function

        Public Sub Add(cell As UltraGridCell)
            SetSelected(cell, True)
        End Sub

        Public Sub Clear()
            If mGrid Is Nothing Then
                List.Clear()
            Else
                mGrid.ChangeSelection(New List(Of UltraGridCell)())
            End If
        End Sub

        Friend Sub SetSelected(cell As UltraGridCell, value As Boolean)
            If value = List.Contains(cell) Then Return
            Dim l As New List(Of UltraGridCell)(List)
            If value Then l.Add(cell) Else l.Remove(cell)
            mGrid.ChangeSelection(l)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class SelectedRowsCollection
        Implements IEnumerable
        Private ReadOnly mGrid As UltraGrid
        Friend ReadOnly List As New List(Of UltraGridRow)

        Friend Sub New(grid As UltraGrid)
            mGrid = grid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                Return List(index)
            End Get
        End Property

        Public Function Contains(row As UltraGridRow) As Boolean
            Return List.Contains(row)
        End Function

        Public Sub Clear()
            List.Clear()
            mGrid.RequestRepaint()
        End Sub

        Friend Sub SetSelected(row As UltraGridRow, value As Boolean)
            If value AndAlso Not List.Contains(row) Then List.Add(row)
            If Not value Then List.Remove(row)
            mGrid.RequestRepaint()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    ''' <summary>Orders rows by the sorted columns.</summary>
    Friend Class RowSorter
        Implements IComparer(Of UltraGridRow)
        Private ReadOnly mColumns As List(Of UltraGridColumn)
        Private ReadOnly mOldOrder As Dictionary(Of UltraGridRow, Integer)

        Friend Sub New(columns As List(Of UltraGridColumn), oldOrder As Dictionary(Of UltraGridRow, Integer))
            mColumns = columns
            mOldOrder = oldOrder
        End Sub

        Public Function Compare(x As UltraGridRow, y As UltraGridRow) As Integer Implements IComparer(Of UltraGridRow).Compare
            For Each c As UltraGridColumn In mColumns
                Dim a As Object = x.Cells(c).Value, b As Object = y.Cells(c).Value
                Dim r As Integer
                If c.ValueList IsNot Nothing Then
                    r = String.Compare(c.FormatValue(a), c.FormatValue(b), StringComparison.CurrentCultureIgnoreCase)
                Else
                    r = CompareValues(a, b)
                End If
                If c.SortIndicator = SortIndicator.Descending Then r = -r
                If r <> 0 Then Return r
            Next
            Return mOldOrder(x).CompareTo(mOldOrder(y))
        End Function

        ''' <summary>Compares two values (nulls first, numbers and dates by value, text ignoring case).</summary>
        Friend Shared Function CompareValues(a As Object, b As Object) As Integer
            Dim an As Boolean = a Is Nothing OrElse IsDBNull(a)
            Dim bn As Boolean = b Is Nothing OrElse IsDBNull(b)
            If an OrElse bn Then Return If(an AndAlso bn, 0, If(an, -1, 1))
            If TypeOf a Is String OrElse TypeOf b Is String Then
                Dim da, db As Double
                If TypeOf a Is String AndAlso TypeOf b Is String Then Return String.Compare(CStr(a), CStr(b), StringComparison.CurrentCultureIgnoreCase)
                If Double.TryParse(Convert.ToString(a), da) AndAlso Double.TryParse(Convert.ToString(b), db) Then Return da.CompareTo(db)
                Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase)
            End If
            If TypeOf a Is IComparable AndAlso a.GetType() Is b.GetType() Then Return CType(a, IComparable).CompareTo(b)
            Try
                Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
            Catch
                Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase)
            End Try
        End Function
    End Class

End Namespace
