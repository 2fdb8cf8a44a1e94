' Holds the update form's shared state: per-column hashtables, a detail table and a view,
' highlight colours, copy and paste flags, find-and-replace values and category counters, plus a
' constructor that builds the designer controls.
Imports System.Data
Imports System.Collections.Hashtable
Imports System.Globalization.CultureInfo
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinGrid.CellClickAction
Imports Infragistics.Win.UltraWinEditors
Imports System.IO.SeekOrigin

Partial Public Class frmUpdate

#Region "Declarations"

    Private hshAttribPk As New Hashtable
    Private hshdontallowsplchar As New Hashtable
    Private hshalwNul As New Hashtable
    ''' <summary>
    ''' Declaring several names on one line with As New gives each its own separate, empty
    ''' Hashtable, not one shared instance.
    ''' </summary>
    Private hshcol, hshUniq, hshDistype, hshDtype, hshDecpattern, hshlen, hshMax, hshcaps As New Hashtable
    Private hshEditable, hshLst As New Hashtable
    Private hshSQL, hshDup, hshLock, hshLookup As New Hashtable
    Private hshListID, hshListName, hshDefID, hshDefName As New Hashtable
    Private hshCantHide As New Hashtable
    Private hshIsbulkupdate As New Hashtable
    Private hshCategName As New Hashtable
    Private hshVwQry As New Hashtable
    Private hshgetattpk As New Hashtable

    Private ColName As String
    Private dtDtl As DataTable
    Private VwDtl As DataView

    Private clrSelRowBckClr As Color
    Private clrSelRowForeClr As Color
    Private clrColNotEdit As Color
    Private clrChangedCell As Color
    Private canCopy, canPaste As Boolean
    Private lastcolindx As Integer
#End Region
    Dim dtdup As DataTable

    Private str As String
    Private PrmKey As String = ""
    '------ For applying Paste by copying from Excel sheets shifting from LR - TB
    Private IsPasting As Boolean = False
    Private PasteVlaue As String = ""

    Private Col2Focus As String

    ''' <summary>
    ''' The find and replace values are held both as Decimal here and as strings below.
    ''' </summary>
    Private FindVal As Decimal
    Private ReplaceVal As Decimal
    Private Repstr As String
    Private FindStr As String

    Private formloaded As Boolean
    Dim PharMaCat As New DataTable
    Dim scheduledcat As Integer
    Dim nonsceduledcat As Integer
    Dim otherscat As Integer

    ''' <summary>
    ''' InitializeComponent must run first, since the form's controls exist only after it has built
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
