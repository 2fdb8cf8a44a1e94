<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmItemTranHistory
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.PanArea = New Infragistics.Win.Misc.UltraPanel()
        Me.panBottom = New Infragistics.Win.Misc.UltraPanel()
        Me.btnLoad = New Infragistics.Win.Misc.UltraButton()
        Me.BtnFilter = New Infragistics.Win.Misc.UltraButton()
        Me.Btnexit = New Infragistics.Win.Misc.UltraButton()
        Me.BtnClear = New Infragistics.Win.Misc.UltraButton()
        Me.btnExport = New Infragistics.Win.Misc.UltraButton()
        Me.PanMid = New Infragistics.Win.Misc.UltraPanel()
        Me.DateEditor = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor()
        Me.grdDetails = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.PanTop = New Infragistics.Win.Misc.UltraPanel()
        Me.GrdHdr = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.ExlExport = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.PanArea.ClientArea.SuspendLayout()
        Me.PanArea.SuspendLayout()
        Me.panBottom.ClientArea.SuspendLayout()
        Me.panBottom.SuspendLayout()
        Me.PanMid.ClientArea.SuspendLayout()
        Me.PanMid.SuspendLayout()
        CType(Me.DateEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanTop.ClientArea.SuspendLayout()
        Me.PanTop.SuspendLayout()
        CType(Me.GrdHdr, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanArea
        '
        '
        'PanArea.ClientArea
        '
        Me.PanArea.ClientArea.Controls.Add(Me.panBottom)
        Me.PanArea.ClientArea.Controls.Add(Me.PanMid)
        Me.PanArea.ClientArea.Controls.Add(Me.PanTop)
        Me.PanArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanArea.Location = New System.Drawing.Point(0, 0)
        Me.PanArea.Name = "PanArea"
        Me.PanArea.Size = New System.Drawing.Size(592, 417)
        Me.PanArea.TabIndex = 0
        '
        'panBottom
        '
        '
        'panBottom.ClientArea
        '
        Me.panBottom.ClientArea.Controls.Add(Me.btnLoad)
        Me.panBottom.ClientArea.Controls.Add(Me.BtnFilter)
        Me.panBottom.ClientArea.Controls.Add(Me.Btnexit)
        Me.panBottom.ClientArea.Controls.Add(Me.BtnClear)
        Me.panBottom.ClientArea.Controls.Add(Me.btnExport)
        Me.panBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panBottom.Location = New System.Drawing.Point(0, 350)
        Me.panBottom.Name = "panBottom"
        Me.panBottom.Size = New System.Drawing.Size(592, 67)
        Me.panBottom.TabIndex = 2
        '
        'btnLoad
        '
        Me.btnLoad.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnLoad.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.btnLoad.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnLoad.Location = New System.Drawing.Point(9, 13)
        Me.btnLoad.Name = "btnLoad"
        Me.btnLoad.Size = New System.Drawing.Size(103, 38)
        Me.btnLoad.TabIndex = 21
        Me.btnLoad.TabStop = False
        Me.btnLoad.Text = "&Load" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F5"
        '
        'BtnFilter
        '
        Me.BtnFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnFilter.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.BtnFilter.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnFilter.Location = New System.Drawing.Point(227, 13)
        Me.BtnFilter.Name = "BtnFilter"
        Me.BtnFilter.Size = New System.Drawing.Size(103, 38)
        Me.BtnFilter.TabIndex = 20
        Me.BtnFilter.TabStop = False
        Me.BtnFilter.Text = "&Hide Filter" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F8"
        '
        'Btnexit
        '
        Me.Btnexit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Btnexit.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.Btnexit.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btnexit.Location = New System.Drawing.Point(445, 13)
        Me.Btnexit.Name = "Btnexit"
        Me.Btnexit.Size = New System.Drawing.Size(103, 38)
        Me.Btnexit.TabIndex = 19
        Me.Btnexit.TabStop = False
        Me.Btnexit.Text = "Exi&t" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F12"
        '
        'BtnClear
        '
        Me.BtnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnClear.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.BtnClear.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClear.Location = New System.Drawing.Point(118, 13)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.Size = New System.Drawing.Size(103, 38)
        Me.BtnClear.TabIndex = 18
        Me.BtnClear.TabStop = False
        Me.BtnClear.Text = "&Clear" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F7"
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExport.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless
        Me.btnExport.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(336, 13)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(103, 38)
        Me.btnExport.TabIndex = 17
        Me.btnExport.TabStop = False
        Me.btnExport.Text = "E&xport" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F10"
        '
        'PanMid
        '
        '
        'PanMid.ClientArea
        '
        Me.PanMid.ClientArea.Controls.Add(Me.DateEditor)
        Me.PanMid.ClientArea.Controls.Add(Me.grdDetails)
        Me.PanMid.Location = New System.Drawing.Point(3, 105)
        Me.PanMid.Name = "PanMid"
        Me.PanMid.Size = New System.Drawing.Size(577, 225)
        Me.PanMid.TabIndex = 1
        '
        'DateEditor
        '
        Me.DateEditor.Location = New System.Drawing.Point(372, 201)
        Me.DateEditor.Name = "DateEditor"
        Me.DateEditor.Size = New System.Drawing.Size(144, 21)
        Me.DateEditor.TabIndex = 3
        Me.DateEditor.Visible = False
        '
        'grdDetails
        '
        Appearance1.BackColor = System.Drawing.Color.White
        Me.grdDetails.DisplayLayout.Appearance = Appearance1
        Me.grdDetails.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance2.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance2.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance2.BorderColor = System.Drawing.SystemColors.Window
        Me.grdDetails.DisplayLayout.GroupByBox.Appearance = Appearance2
        Appearance3.ForeColor = System.Drawing.SystemColors.GrayText
        Me.grdDetails.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance3
        Me.grdDetails.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance4.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance4.BackColor2 = System.Drawing.SystemColors.Control
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance4.ForeColor = System.Drawing.SystemColors.GrayText
        Me.grdDetails.DisplayLayout.GroupByBox.PromptAppearance = Appearance4
        Me.grdDetails.DisplayLayout.MaxColScrollRegions = 1
        Me.grdDetails.DisplayLayout.MaxRowScrollRegions = 1
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.grdDetails.DisplayLayout.Override.ActiveCellAppearance = Appearance5
        Appearance6.BackColor = System.Drawing.SystemColors.Highlight
        Appearance6.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.grdDetails.DisplayLayout.Override.ActiveRowAppearance = Appearance6
        Me.grdDetails.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.grdDetails.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance9.BackColor = System.Drawing.SystemColors.Window
        Me.grdDetails.DisplayLayout.Override.CardAreaAppearance = Appearance9
        Appearance7.BorderColor = System.Drawing.Color.Silver
        Appearance7.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.grdDetails.DisplayLayout.Override.CellAppearance = Appearance7
        Me.grdDetails.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.grdDetails.DisplayLayout.Override.CellPadding = 0
        Appearance8.BackColor = System.Drawing.SystemColors.Control
        Appearance8.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance8.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance8.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance8.BorderColor = System.Drawing.SystemColors.Window
        Me.grdDetails.DisplayLayout.Override.GroupByRowAppearance = Appearance8
        Appearance10.TextHAlignAsString = "Left"
        Me.grdDetails.DisplayLayout.Override.HeaderAppearance = Appearance10
        Me.grdDetails.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.grdDetails.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance11.BackColor = System.Drawing.SystemColors.Window
        Appearance11.BorderColor = System.Drawing.Color.Silver
        Me.grdDetails.DisplayLayout.Override.RowAppearance = Appearance11
        Me.grdDetails.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance12.BackColor = System.Drawing.SystemColors.ControlLight
        Me.grdDetails.DisplayLayout.Override.TemplateAddRowAppearance = Appearance12
        Me.grdDetails.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.grdDetails.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.grdDetails.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.grdDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdDetails.Location = New System.Drawing.Point(0, 0)
        Me.grdDetails.Name = "grdDetails"
        Me.grdDetails.Size = New System.Drawing.Size(577, 225)
        Me.grdDetails.TabIndex = 3
        Me.grdDetails.Text = "UltraGrid1"
        '
        'PanTop
        '
        '
        'PanTop.ClientArea
        '
        Me.PanTop.ClientArea.Controls.Add(Me.GrdHdr)
        Me.PanTop.Location = New System.Drawing.Point(0, 8)
        Me.PanTop.Name = "PanTop"
        Me.PanTop.Size = New System.Drawing.Size(592, 72)
        Me.PanTop.TabIndex = 0
        '
        'GrdHdr
        '
        Appearance13.BackColor = System.Drawing.SystemColors.Window
        Appearance13.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.GrdHdr.DisplayLayout.Appearance = Appearance13
        Me.GrdHdr.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdHdr.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance14.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance14.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance14.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance14.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdHdr.DisplayLayout.GroupByBox.Appearance = Appearance14
        Appearance15.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdHdr.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance15
        Me.GrdHdr.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance16.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance16.BackColor2 = System.Drawing.SystemColors.Control
        Appearance16.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance16.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdHdr.DisplayLayout.GroupByBox.PromptAppearance = Appearance16
        Me.GrdHdr.DisplayLayout.MaxColScrollRegions = 1
        Me.GrdHdr.DisplayLayout.MaxRowScrollRegions = 1
        Appearance17.BackColor = System.Drawing.SystemColors.Window
        Appearance17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrdHdr.DisplayLayout.Override.ActiveCellAppearance = Appearance17
        Appearance18.BackColor = System.Drawing.SystemColors.Highlight
        Appearance18.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.GrdHdr.DisplayLayout.Override.ActiveRowAppearance = Appearance18
        Me.GrdHdr.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.GrdHdr.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance19.BackColor = System.Drawing.SystemColors.Window
        Me.GrdHdr.DisplayLayout.Override.CardAreaAppearance = Appearance19
        Appearance20.BorderColor = System.Drawing.Color.Silver
        Appearance20.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.GrdHdr.DisplayLayout.Override.CellAppearance = Appearance20
        Me.GrdHdr.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.GrdHdr.DisplayLayout.Override.CellPadding = 0
        Appearance21.BackColor = System.Drawing.SystemColors.Control
        Appearance21.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance21.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance21.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance21.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdHdr.DisplayLayout.Override.GroupByRowAppearance = Appearance21
        Appearance22.TextHAlignAsString = "Left"
        Me.GrdHdr.DisplayLayout.Override.HeaderAppearance = Appearance22
        Me.GrdHdr.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.GrdHdr.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance23.BackColor = System.Drawing.SystemColors.Window
        Appearance23.BorderColor = System.Drawing.Color.Silver
        Me.GrdHdr.DisplayLayout.Override.RowAppearance = Appearance23
        Me.GrdHdr.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance24.BackColor = System.Drawing.SystemColors.ControlLight
        Me.GrdHdr.DisplayLayout.Override.TemplateAddRowAppearance = Appearance24
        Me.GrdHdr.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.GrdHdr.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.GrdHdr.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.GrdHdr.Location = New System.Drawing.Point(0, 0)
        Me.GrdHdr.Name = "GrdHdr"
        Me.GrdHdr.Size = New System.Drawing.Size(592, 72)
        Me.GrdHdr.TabIndex = 4
        Me.GrdHdr.Text = "UltraGrid1"
        '
        'frmItemTranHistory
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(592, 417)
        Me.Controls.Add(Me.PanArea)
        Me.KeyPreview = True
        Me.Name = "frmItemTranHistory"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Item Transaction History"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.PanArea.ClientArea.ResumeLayout(False)
        Me.PanArea.ResumeLayout(False)
        Me.panBottom.ClientArea.ResumeLayout(False)
        Me.panBottom.ResumeLayout(False)
        Me.PanMid.ClientArea.ResumeLayout(False)
        Me.PanMid.ClientArea.PerformLayout()
        Me.PanMid.ResumeLayout(False)
        CType(Me.DateEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanTop.ClientArea.ResumeLayout(False)
        Me.PanTop.ResumeLayout(False)
        CType(Me.GrdHdr, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanArea As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanTop As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents panBottom As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanMid As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents grdDetails As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents BtnClear As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnExport As Infragistics.Win.Misc.UltraButton
    Friend WithEvents Btnexit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents GrdHdr As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents BtnFilter As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ExlExport As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents btnLoad As Infragistics.Win.Misc.UltraButton
    Friend WithEvents DateEditor As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
End Class
