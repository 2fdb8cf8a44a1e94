' Holds the controls and per-instance state of a Windows form built from Infragistics panels,
' grids, buttons, a progress bar, a tooltip manager and a grid-to-Excel exporter. The constructor
' builds the controls through InitializeComponent. Dispose releases the designer's component
' container before the base form cleans up.
Option Explicit On
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinMaskedEdit
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Documents.Excel
Imports Infragistics.Win.Misc

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes the base form's Dispose run even when releasing the component
        ' container throws.
        Try
            ' The container is released only when disposing is True, because other managed objects
            ' must not be touched during finalization; it stays Nothing when the form has no
            ' container-held components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PanTop As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents panbottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents GrdMatrix As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents pancenter As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents GrdHead As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents DtSrcHead As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents btnedit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnUpdate As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnView As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnExport As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Exporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents BtnClear As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Btnexit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblRowNo As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents PanArea As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents btnFilter As Infragistics.Win.Misc.UltraButton
    Friend WithEvents panProgress As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents Progress As Infragistics.Win.UltraWinProgressBar.UltraProgressBar
    Friend WithEvents lblmsg As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager

    Dim sql As String
    Dim mode As String
    Dim colname As String
    Dim PasteVlaue As String
    ''' <summary>
    ''' Created empty with each form instance, so it is never Nothing but has no columns or rows
    ''' until filled.
    ''' </summary>
    Dim DtMatrix As New DataTable
    Dim GoBelow As Boolean
    Dim GoNext As Boolean
    Dim ishowall As Boolean
    Dim IsPasting As Boolean
    Dim checkForExistence As Boolean
    Dim lastcolindx As Long

    Private cathdr As New Hashtable
    ''' <summary>
    ''' VB array bounds are inclusive, so this is an 11-by-2 string grid indexed 0–10 by 0–1.
    ''' </summary>
    Private cathdr1(10, 1) As String
    ''' <summary>
    ''' Twenty slots, 0 through 19; each starts as Nothing and must be assigned a Hashtable before
    ''' use.
    ''' </summary>
    Dim CatCom(19) As Hashtable
    Private lastIndex As Integer
    Private TotCatCount As Integer
    ''' <summary>
    ''' Point is a value type, so this starts at (0, 0).
    ''' </summary>
    Dim pt As New Point

End Class
