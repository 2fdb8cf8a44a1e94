Partial Class frmMatrixExtension
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Appearance54 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance53 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance74 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance75 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance78 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance79 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance80 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance72 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance76 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance73 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance64 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance68 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance66 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance67 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance71 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance55 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance57 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance62 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance58 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance60 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance61 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance69 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance65 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance70 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.panbottom = New Infragistics.Win.Misc.UltraPanel()
        Me.lblmsg = New Infragistics.Win.Misc.UltraLabel()
        Me.btnFilter = New Infragistics.Win.Misc.UltraButton()
        Me.lblRowNo = New Infragistics.Win.Misc.UltraLabel()
        Me.Btnexit = New Infragistics.Win.Misc.UltraButton()
        Me.BtnClear = New Infragistics.Win.Misc.UltraButton()
        Me.btnExport = New Infragistics.Win.Misc.UltraButton()
        Me.btnView = New Infragistics.Win.Misc.UltraButton()
        Me.btnedit = New Infragistics.Win.Misc.UltraButton()
        Me.btnUpdate = New Infragistics.Win.Misc.UltraButton()
        Me.pancenter = New Infragistics.Win.Misc.UltraPanel()
        Me.panProgress = New Infragistics.Win.Misc.UltraPanel()
        Me.Progress = New Infragistics.Win.UltraWinProgressBar.UltraProgressBar()
        Me.GrdMatrix = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.PanTop = New Infragistics.Win.Misc.UltraPanel()
        Me.GrdHead = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.DtSrcHead = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.Exporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.PanArea = New Infragistics.Win.Misc.UltraPanel()
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.panbottom.ClientArea.SuspendLayout()
        Me.panbottom.SuspendLayout()
        Me.pancenter.ClientArea.SuspendLayout()
        Me.pancenter.SuspendLayout()
        Me.panProgress.ClientArea.SuspendLayout()
        Me.panProgress.SuspendLayout()
        CType(Me.GrdMatrix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanTop.ClientArea.SuspendLayout()
        Me.PanTop.SuspendLayout()
        CType(Me.GrdHead, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DtSrcHead, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanArea.ClientArea.SuspendLayout()
        Me.PanArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'panbottom
        '
        Appearance54.BackColor = System.Drawing.Color.White
        Me.panbottom.Appearance = Appearance54
        Me.panbottom.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        '
        'panbottom.ClientArea
        '
        Me.panbottom.ClientArea.Controls.Add(Me.lblmsg)
        Me.panbottom.ClientArea.Controls.Add(Me.btnFilter)
        Me.panbottom.ClientArea.Controls.Add(Me.lblRowNo)
        Me.panbottom.ClientArea.Controls.Add(Me.Btnexit)
        Me.panbottom.ClientArea.Controls.Add(Me.BtnClear)
        Me.panbottom.ClientArea.Controls.Add(Me.btnExport)
        Me.panbottom.ClientArea.Controls.Add(Me.btnView)
        Me.panbottom.ClientArea.Controls.Add(Me.btnedit)
        Me.panbottom.ClientArea.Controls.Add(Me.btnUpdate)
        Me.panbottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panbottom.Location = New System.Drawing.Point(0, 430)
        Me.panbottom.Name = "panbottom"
        Me.panbottom.Size = New System.Drawing.Size(775, 70)
        Me.panbottom.TabIndex = 0
        '
        'lblmsg
        '
        Me.lblmsg.AutoSize = True
        Me.lblmsg.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmsg.Location = New System.Drawing.Point(5, 3)
        Me.lblmsg.Name = "lblmsg"
        Me.lblmsg.Size = New System.Drawing.Size(127, 17)
        Me.lblmsg.TabIndex = 14
        Me.lblmsg.Text = "help msg goes here"
        '
        'btnFilter
        '
        Me.btnFilter.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnFilter.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFilter.Location = New System.Drawing.Point(4, 24)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(103, 38)
        Me.btnFilter.TabIndex = 13
        Me.btnFilter.TabStop = False
        Me.btnFilter.Text = "&ADD" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F3"
        '
        'lblRowNo
        '
        Appearance8.TextHAlignAsString = "Right"
        Me.lblRowNo.Appearance = Appearance8
        Me.lblRowNo.AutoSize = True
        Me.lblRowNo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblRowNo.Location = New System.Drawing.Point(771, 22)
        Me.lblRowNo.Name = "lblRowNo"
        Me.lblRowNo.Size = New System.Drawing.Size(0, 0)
        Me.lblRowNo.TabIndex = 12
        '
        'Btnexit
        '
        Me.Btnexit.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.Btnexit.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Btnexit.Location = New System.Drawing.Point(658, 24)
        Me.Btnexit.Name = "Btnexit"
        Me.Btnexit.Size = New System.Drawing.Size(103, 38)
        Me.Btnexit.TabIndex = 10
        Me.Btnexit.TabStop = False
        Me.Btnexit.Text = "Exi&t" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F12"
        '
        'BtnClear
        '
        Me.BtnClear.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.BtnClear.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClear.Location = New System.Drawing.Point(440, 24)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.Size = New System.Drawing.Size(103, 38)
        Me.BtnClear.TabIndex = 9
        Me.BtnClear.TabStop = False
        Me.BtnClear.Text = "&Clear" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F7"
        '
        'btnExport
        '
        Me.btnExport.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnExport.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExport.Location = New System.Drawing.Point(549, 24)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(103, 38)
        Me.btnExport.TabIndex = 8
        Me.btnExport.TabStop = False
        Me.btnExport.Text = "E&xport" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F10"
        '
        'btnView
        '
        Me.btnView.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnView.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnView.Location = New System.Drawing.Point(222, 24)
        Me.btnView.Name = "btnView"
        Me.btnView.Size = New System.Drawing.Size(103, 38)
        Me.btnView.TabIndex = 7
        Me.btnView.TabStop = False
        Me.btnView.Text = "&View" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F5"
        '
        'btnedit
        '
        Me.btnedit.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnedit.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnedit.Location = New System.Drawing.Point(113, 24)
        Me.btnedit.Name = "btnedit"
        Me.btnedit.Size = New System.Drawing.Size(103, 38)
        Me.btnedit.TabIndex = 6
        Me.btnedit.TabStop = False
        Me.btnedit.Text = "&Edit" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F4"
        '
        'btnUpdate
        '
        Me.btnUpdate.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnUpdate.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnUpdate.Location = New System.Drawing.Point(331, 24)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(103, 38)
        Me.btnUpdate.TabIndex = 4
        Me.btnUpdate.TabStop = False
        Me.btnUpdate.Text = "&Save " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "F6"
        '
        'pancenter
        '
        Appearance2.BackColor2 = System.Drawing.SystemColors.Desktop
        Me.pancenter.Appearance = Appearance2
        '
        'pancenter.ClientArea
        '
        Me.pancenter.ClientArea.Controls.Add(Me.panProgress)
        Me.pancenter.ClientArea.Controls.Add(Me.GrdMatrix)
        Me.pancenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pancenter.Location = New System.Drawing.Point(0, 77)
        Me.pancenter.Name = "pancenter"
        Me.pancenter.Size = New System.Drawing.Size(775, 353)
        Me.pancenter.TabIndex = 1
        '
        'panProgress
        '
        Appearance53.BackColor = System.Drawing.Color.Transparent
        Me.panProgress.Appearance = Appearance53
        '
        'panProgress.ClientArea
        '
        Me.panProgress.ClientArea.Controls.Add(Me.Progress)
        Me.panProgress.Location = New System.Drawing.Point(168, 111)
        Me.panProgress.Name = "panProgress"
        Me.panProgress.Size = New System.Drawing.Size(443, 31)
        Me.panProgress.TabIndex = 1
        Me.panProgress.Visible = False
        '
        'Progress
        '
        Appearance1.BackColor = System.Drawing.Color.White
        Me.Progress.Appearance = Appearance1
        Me.Progress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Progress.Location = New System.Drawing.Point(0, 0)
        Me.Progress.Name = "Progress"
        Me.Progress.Size = New System.Drawing.Size(443, 31)
        Me.Progress.TabIndex = 0
        Me.Progress.Text = "[Formatted]"
        Me.Progress.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'GrdMatrix
        '
        Appearance74.BackColor = System.Drawing.SystemColors.Window
        Appearance74.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.GrdMatrix.DisplayLayout.Appearance = Appearance74
        Me.GrdMatrix.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdMatrix.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance75.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance75.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance75.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance75.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdMatrix.DisplayLayout.GroupByBox.Appearance = Appearance75
        Appearance78.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdMatrix.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance78
        Me.GrdMatrix.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance79.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance79.BackColor2 = System.Drawing.SystemColors.Control
        Appearance79.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance79.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdMatrix.DisplayLayout.GroupByBox.PromptAppearance = Appearance79
        Me.GrdMatrix.DisplayLayout.MaxColScrollRegions = 1
        Me.GrdMatrix.DisplayLayout.MaxRowScrollRegions = 1
        Appearance80.BackColor = System.Drawing.SystemColors.Window
        Appearance80.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrdMatrix.DisplayLayout.Override.ActiveCellAppearance = Appearance80
        Appearance72.BackColor = System.Drawing.SystemColors.Highlight
        Appearance72.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.GrdMatrix.DisplayLayout.Override.ActiveRowAppearance = Appearance72
        Me.GrdMatrix.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.GrdMatrix.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance76.BackColor = System.Drawing.SystemColors.Window
        Me.GrdMatrix.DisplayLayout.Override.CardAreaAppearance = Appearance76
        Appearance73.BorderColor = System.Drawing.Color.Silver
        Appearance73.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.GrdMatrix.DisplayLayout.Override.CellAppearance = Appearance73
        Me.GrdMatrix.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.GrdMatrix.DisplayLayout.Override.CellPadding = 0
        Appearance64.BackColor = System.Drawing.SystemColors.Control
        Appearance64.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance64.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance64.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance64.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdMatrix.DisplayLayout.Override.GroupByRowAppearance = Appearance64
        Appearance68.TextHAlignAsString = "Left"
        Me.GrdMatrix.DisplayLayout.Override.HeaderAppearance = Appearance68
        Me.GrdMatrix.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.GrdMatrix.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance66.BackColor = System.Drawing.SystemColors.Window
        Appearance66.BorderColor = System.Drawing.Color.Silver
        Me.GrdMatrix.DisplayLayout.Override.RowAppearance = Appearance66
        Me.GrdMatrix.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance67.BackColor = System.Drawing.SystemColors.ControlLight
        Me.GrdMatrix.DisplayLayout.Override.TemplateAddRowAppearance = Appearance67
        Me.GrdMatrix.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.GrdMatrix.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.GrdMatrix.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.GrdMatrix.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrdMatrix.Location = New System.Drawing.Point(0, 0)
        Me.GrdMatrix.Name = "GrdMatrix"
        Me.GrdMatrix.Size = New System.Drawing.Size(775, 353)
        Me.GrdMatrix.TabIndex = 0
        Me.GrdMatrix.Text = "UltraGrid1"
        '
        'PanTop
        '
        '
        'PanTop.ClientArea
        '
        Me.PanTop.ClientArea.Controls.Add(Me.GrdHead)
        Me.PanTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanTop.Location = New System.Drawing.Point(0, 0)
        Me.PanTop.Name = "PanTop"
        Me.PanTop.Size = New System.Drawing.Size(775, 77)
        Me.PanTop.TabIndex = 1
        '
        'GrdHead
        '
        Me.GrdHead.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Appearance71.BackColor = System.Drawing.SystemColors.Window
        Appearance71.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.GrdHead.DisplayLayout.Appearance = Appearance71
        Me.GrdHead.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdHead.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance55.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance55.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance55.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance55.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdHead.DisplayLayout.GroupByBox.Appearance = Appearance55
        Appearance56.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdHead.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance56
        Me.GrdHead.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance57.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance57.BackColor2 = System.Drawing.SystemColors.Control
        Appearance57.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance57.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdHead.DisplayLayout.GroupByBox.PromptAppearance = Appearance57
        Me.GrdHead.DisplayLayout.MaxColScrollRegions = 1
        Me.GrdHead.DisplayLayout.MaxRowScrollRegions = 1
        Appearance62.BackColor = System.Drawing.SystemColors.Window
        Appearance62.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrdHead.DisplayLayout.Override.ActiveCellAppearance = Appearance62
        Appearance58.BackColor = System.Drawing.SystemColors.Highlight
        Appearance58.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.GrdHead.DisplayLayout.Override.ActiveRowAppearance = Appearance58
        Me.GrdHead.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.GrdHead.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance59.BackColor = System.Drawing.SystemColors.Window
        Me.GrdHead.DisplayLayout.Override.CardAreaAppearance = Appearance59
        Appearance60.BorderColor = System.Drawing.Color.Silver
        Appearance60.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.GrdHead.DisplayLayout.Override.CellAppearance = Appearance60
        Me.GrdHead.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.GrdHead.DisplayLayout.Override.CellPadding = 0
        Appearance61.BackColor = System.Drawing.SystemColors.Control
        Appearance61.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance61.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance61.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance61.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdHead.DisplayLayout.Override.GroupByRowAppearance = Appearance61
        Appearance69.TextHAlignAsString = "Left"
        Me.GrdHead.DisplayLayout.Override.HeaderAppearance = Appearance69
        Me.GrdHead.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.GrdHead.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance65.BackColor = System.Drawing.SystemColors.Window
        Appearance65.BorderColor = System.Drawing.Color.Silver
        Me.GrdHead.DisplayLayout.Override.RowAppearance = Appearance65
        Me.GrdHead.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance70.BackColor = System.Drawing.SystemColors.ControlLight
        Me.GrdHead.DisplayLayout.Override.TemplateAddRowAppearance = Appearance70
        Me.GrdHead.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.GrdHead.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.GrdHead.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.GrdHead.Location = New System.Drawing.Point(3, 0)
        Me.GrdHead.Name = "GrdHead"
        Me.GrdHead.Size = New System.Drawing.Size(770, 75)
        Me.GrdHead.TabIndex = 1
        Me.GrdHead.Text = "UltraGrid1"
        '
        'Exporter1
        '
        '
        'PanArea
        '
        Me.PanArea.AutoSize = True
        '
        'PanArea.ClientArea
        '
        Me.PanArea.ClientArea.Controls.Add(Me.pancenter)
        Me.PanArea.ClientArea.Controls.Add(Me.panbottom)
        Me.PanArea.ClientArea.Controls.Add(Me.PanTop)
        Me.PanArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanArea.Location = New System.Drawing.Point(0, 0)
        Me.PanArea.Name = "PanArea"
        Me.PanArea.Size = New System.Drawing.Size(775, 500)
        Me.PanArea.TabIndex = 2
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'frmMatrixExtension
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(775, 500)
        Me.Controls.Add(Me.PanArea)
        Me.KeyPreview = True
        Me.Name = "frmMatrixExtension"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Matrix Extension"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.panbottom.ClientArea.ResumeLayout(False)
        Me.panbottom.ClientArea.PerformLayout()
        Me.panbottom.ResumeLayout(False)
        Me.pancenter.ClientArea.ResumeLayout(False)
        Me.pancenter.ResumeLayout(False)
        Me.panProgress.ClientArea.ResumeLayout(False)
        Me.panProgress.ResumeLayout(False)
        CType(Me.GrdMatrix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanTop.ClientArea.ResumeLayout(False)
        Me.PanTop.ResumeLayout(False)
        CType(Me.GrdHead, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DtSrcHead, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanArea.ClientArea.ResumeLayout(False)
        Me.PanArea.ResumeLayout(False)
        Me.PanArea.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
