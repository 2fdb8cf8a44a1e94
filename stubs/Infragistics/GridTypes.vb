' Stands in for the enums and event-argument types of Infragistics.Win.UltraWinGrid that the
' program's grids use.
Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    Public Enum UltraGridAction
        EnterEditMode
        ExitEditMode
        UndoCell
        AboveCell
        BelowCell
        NextCell
        PrevCell
        NextRow
        PrevRow
        NextCellByTab
        PrevCellByTab
        BelowCellIntoEditMode
        AboveCellIntoEditMode
        PageDownCell
        PageUpCell
        FirstRowInGrid
        LastRowInGrid
        FirstCellInRow
        LastCellInRow
        ToggleEditMode
        ToggleCheckbox
        ToggleDropdown
        EnterEditModeAndDropdown
        ExitEditModeAndDropdown
    End Enum

    <Flags>
    Public Enum UltraGridState
        Cell = &H1
        Row = &H2
        InEdit = &H4
        IsCheckbox = &H8
        HasDropdown = &H10
        IsDroppedDown = &H20
        FirstRowInGrid = &H40
        LastRowInGrid = &H80
        FirstCellInRow = &H100
        LastCellInRow = &H200
        FilterRow = &H400
        CellFirst = FirstCellInRow
    End Enum

    <Flags>
    Public Enum SpecialKeys
        Shift = 1
        Ctrl = 2
        Alt = 4
        ShiftCtrl = 3
        ShiftAlt = 5
        CtrlAlt = 6
        AltShift = 5
        All = 7
    End Enum

    Public Enum ColumnStyle
        [Default] = 0
        Edit
        EditButton
        CheckBox
        TriStateCheckBox
        DropDown
        DropDownList
        DropDownValidate
        Button
        DropDownCalendar
        [Date]
        DateWithoutDropDown
        DateWithSpin
        DateTime
        DateTimeWithoutDropDown
        DateTimeWithSpin
        Time
        TimeWithSpin
        [Double]
        DoubleNonNegative
        DoublePositive
        DoubleWithSpin
        [Integer]
        IntegerNonNegative
        IntegerPositive
        IntegerWithSpin
        Currency
        CurrencyNonNegative
        CurrencyPositive
        FormattedText
        URL
        Color
        Font
        Image
    End Enum

    Public Enum Activation
        AllowEdit = 0
        ActivateOnly
        NoEdit
        Disabled
    End Enum

    Public Enum CellClickAction
        [Default] = 0
        Edit
        RowSelect
        CellSelect
        EditAndSelectText
    End Enum

    Public Enum HeaderClickAction
        [Default] = 0
        [Select]
        SortSingle
        SortMulti
        ExternalSortSingle
        ExternalSortMulti
    End Enum

    Public Enum SortIndicator
        None = 0
        Ascending
        Descending
        Disabled
    End Enum

    Public Enum ViewStyle
        SingleBand = 0
        MultiBand
    End Enum

    Public Enum ViewStyleBand
        Vertical = 0
        Horizontal
        OutlookGroupBy
    End Enum

    Public Enum ScrollStyle
        [Default] = 0
        Deferred
        Immediate
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem = 0
        ScrollToFill
    End Enum

    Public Enum Scrollbars
        [Default] = 0
        None
        Horizontal
        Vertical
        Both
        Automatic
    End Enum

    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns
        ExtendLastColumn
    End Enum

    Public Enum RowSizing
        [Default] = 0
        Fixed
        Free
        Sychronized
        AutoFixed
        AutoFree
    End Enum

    Public Enum RowSelectorNumberStyle
        [Default] = 0
        None
        RowIndex
        VisibleIndex
        ListIndex
    End Enum

    Public Enum RowSelectorHeaderStyle
        [Default] = 0
        None
        ExtendFirstColumn
        SeparateElement
        ColumnChooserButton
        ColumnChooserButtonFixedSize
    End Enum

    Public Enum GroupByBoxStyle
        [Default] = 0
        Full
        Compact
    End Enum

    Public Enum FilterUIType
        [Default] = 0
        HeaderIcons
        FilterRow
    End Enum

    Public Enum FilterEvaluationTrigger
        [Default] = 0
        OnCellValueChange
        OnEnterKey
        OnEnterKeyOrLeaveCell
        OnEnterKeyOrLeaveRow
        OnLeaveCell
        OnLeaveRow
    End Enum

    Public Enum FilterComparisionOperator
        Equals = 0
        NotEquals
        LessThan
        LessThanOrEqualTo
        GreaterThan
        GreaterThanOrEqualTo
        [Like]
        Match
        NotLike
        DoesNotMatch
        StartsWith
        DoesNotStartWith
        EndsWith
        DoesNotEndWith
        Contains
        DoesNotContain
        Custom
    End Enum

    Public Enum FilterLogicalOperator
        [And] = 0
        [Or]
    End Enum

    Public Enum ExcludeFromColumnChooser
        [Default] = 0
        [False]
        [True]
    End Enum

    Public Enum ColumnDisplayOrder
        SameAsGrid = 0
        Alphabetical
    End Enum

    <Flags>
    Public Enum PropertyCategories
        None = 0
        Bands = 1
        ColScrollRegions = 2
        Groups = 4
        RowScrollRegions = 8
        SortedColumns = 16
        Summaries = 32
        ValueLists = 64
        AppearanceCollection = 128
        ColumnFilters = 256
        UnboundColumns = 512
        General = 1024
        All = &HFFFF
    End Enum

    Public Enum ButtonDisplayStyle
        Always = 0
        OnMouseEnter
        OnCellActivate
        OnRowActivate
    End Enum

    Public Enum SelectType
        [Default] = 0
        None
        [Single]
        Extended
        SingleAutoDrag
        ExtendedAutoDrag
    End Enum

    Public Enum MultiCellSelectionMode
        [Default] = 0
        Standard
        Snaking
    End Enum

    Public Enum ColumnSizingArea
        [Default] = 0
        HeadersOnly
        CellsOnly
        EntireColumn
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default] = 0
        None
        VisibleRows
        SiblingRowsOnly
        AllRowsInBand
    End Enum

    Public Enum AllowColMoving
        [Default] = 0
        NotAllowed
        WithinBand
        WithinGroup
    End Enum

    Public Enum AllowColSwapping
        [Default] = 0
        NotAllowed
        WithinBand
        WithinGroup
    End Enum

    Public Enum FixedHeaderIndicator
        [Default] = 0
        Button
        None
        InSwapDropDown
    End Enum

    Public Enum AllowAddNew
        [Default] = 0
        No
        Yes
        FixedAddRowOnTop
        FixedAddRowOnBottom
        TemplateOnBottom
        TemplateOnTop
        TemplateOnTopWithTabRepeat
    End Enum

    Public Enum NewColumnLoadStyle
        Show = 0
        Hide
    End Enum

    Public Enum ErrorType
        Generic = 0
        Data
        MaskInput
        Printing
        Export
    End Enum

    ' ---------------------------------------------------------------- event arguments

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs
        Private ReadOnly mLayout As UltraGridLayout
        Friend Sub New(layout As UltraGridLayout)
            mLayout = layout
        End Sub
        Public ReadOnly Property Layout As UltraGridLayout
            Get
                Return mLayout
            End Get
        End Property
    End Class

    Public Class CellEventArgs
        Inherits EventArgs
        Private ReadOnly mCell As UltraGridCell
        Friend Sub New(cell As UltraGridCell)
            mCell = cell
        End Sub
        Public ReadOnly Property Cell As UltraGridCell
            Get
                Return mCell
            End Get
        End Property
    End Class

    Public Class CancelableCellEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mCell As UltraGridCell
        Friend Sub New(cell As UltraGridCell)
            mCell = cell
        End Sub
        Public ReadOnly Property Cell As UltraGridCell
            Get
                Return mCell
            End Get
        End Property
    End Class

    Public Class BeforeCellUpdateEventArgs
        Inherits CancelableCellEventArgs
        Private ReadOnly mNewValue As Object
        Friend Sub New(cell As UltraGridCell, newValue As Object)
            MyBase.New(cell)
            mNewValue = newValue
        End Sub
        Public ReadOnly Property NewValue As Object
            Get
                Return mNewValue
            End Get
        End Property
    End Class

    Public Class DoubleClickCellEventArgs
        Inherits CellEventArgs
        Friend Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class

    Public Class DoubleClickRowEventArgs
        Inherits EventArgs
        Private ReadOnly mRow As UltraGridRow
        Friend Sub New(row As UltraGridRow)
            mRow = row
        End Sub
        Public ReadOnly Property Row As UltraGridRow
            Get
                Return mRow
            End Get
        End Property
    End Class

    Public Class BeforeExitEditModeEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mCancelling As Boolean
        Private ReadOnly mForce As Boolean
        Friend Sub New(forceExit As Boolean, cancellingEditOperation As Boolean)
            mForce = forceExit
            mCancelling = cancellingEditOperation
        End Sub
        Public ReadOnly Property CancellingEditOperation As Boolean
            Get
                Return mCancelling
            End Get
        End Property
        Public ReadOnly Property ForceExit As Boolean
            Get
                Return mForce
            End Get
        End Property
    End Class

    Public Class CellDataErrorEventArgs
        Inherits EventArgs
        Friend Sub New(forceExit As Boolean)
            Me.ForceExit = forceExit
            RaiseErrorEvent = True
            StayInEditMode = True
        End Sub
        Public Property RaiseErrorEvent As Boolean
        Public Property RestoreOriginalValue As Boolean
        Public Property StayInEditMode As Boolean
        Public ReadOnly Property ForceExit As Boolean
    End Class

    Public Class ErrorEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Friend Sub New(errorText As String, errorType As ErrorType, exception As Exception)
            Me.ErrorText = errorText
            Me.ErrorType = errorType
            Me.Exception = exception
        End Sub
        Public Property ErrorText As String
        Public ReadOnly Property ErrorType As ErrorType
        Public ReadOnly Property Exception As Exception
    End Class

    Public Class BandEventArgs
        Inherits EventArgs
        Private ReadOnly mBand As UltraGridBand
        Friend Sub New(band As UltraGridBand)
            mBand = band
        End Sub
        Public ReadOnly Property Band As UltraGridBand
            Get
                Return mBand
            End Get
        End Property
    End Class

    Public Class BeforeSortChangeEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mBand As UltraGridBand
        Friend Sub New(band As UltraGridBand)
            mBand = band
        End Sub
        Public ReadOnly Property Band As UltraGridBand
            Get
                Return mBand
            End Get
        End Property
    End Class

    Public Enum PosChanged
        Moved = 0
        Swapped
        Sized
        Fixed
        Unfixed
        HiddenStateChanged
    End Enum

    Public Class BeforeColPosChangedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mHeaders() As ColumnHeader
        Private ReadOnly mPos As PosChanged
        Friend Sub New(pos As PosChanged, headers() As ColumnHeader)
            mPos = pos
            mHeaders = headers
        End Sub
        Public ReadOnly Property ColumnHeaders As ColumnHeader()
            Get
                Return mHeaders
            End Get
        End Property
        Public ReadOnly Property PosChanged As PosChanged
            Get
                Return mPos
            End Get
        End Property
    End Class

    Public Class AfterColPosChangedEventArgs
        Inherits EventArgs
        Private ReadOnly mHeaders() As ColumnHeader
        Private ReadOnly mPos As PosChanged
        Friend Sub New(pos As PosChanged, headers() As ColumnHeader)
            mPos = pos
            mHeaders = headers
        End Sub
        Public ReadOnly Property ColumnHeaders As ColumnHeader()
            Get
                Return mHeaders
            End Get
        End Property
        Public ReadOnly Property PosChanged As PosChanged
            Get
                Return mPos
            End Get
        End Property
    End Class

    Public Class BeforeSelectChangeEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mNew As Selected
        Friend Sub New(newSelections As Selected)
            mNew = newSelections
        End Sub
        Public ReadOnly Property NewSelections As Selected
            Get
                Return mNew
            End Get
        End Property
    End Class

    ''' <summary>The list of columns the column chooser dialog shows.</summary>
    Public Class ColumnChooserControl
        ''' <summary>
        ''' Only the display order is kept here, while the Infragistics column chooser control has
        ''' many more settings.
        ''' </summary>
        Public Property ColumnDisplayOrder As ColumnDisplayOrder
    End Class

    ''' <summary>The column chooser dialog, described before it is shown.</summary>
    Public Class ColumnChooserDialog
        Private ReadOnly mControl As New ColumnChooserControl()
        Public ReadOnly Property ColumnChooserControl As ColumnChooserControl
            Get
                Return mControl
            End Get
        End Property
    End Class

    Public Class BeforeColumnChooserDisplayedEventArgs
        Inherits System.ComponentModel.CancelEventArgs
        Private ReadOnly mDialog As ColumnChooserDialog
        Friend Sub New(dialog As ColumnChooserDialog)
            mDialog = dialog
        End Sub
        Public ReadOnly Property Dialog As ColumnChooserDialog
            Get
                Return mDialog
            End Get
        End Property
    End Class

End Namespace
