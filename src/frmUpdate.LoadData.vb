' Binds the detail table dtDtl to grdData, sets the grid's look and behaviour, then walks each
' column of the first band and applies per-column rules taken from hashtables keyed by column
' name. Those rules decide whether a column can be hidden, whether it is editable, and its casing,
' length, format, input mask and range, and they add a drop-down list or a list-of-values button.
' Read-only columns get NoEdit and a Cornsilk tint, and nothing in LoadData turns editing back on,
' so any one matching rule locks a column. The form-level ColName is set for each column before
' CreateDropDownColumn or CreateLOV runs, because those helpers read it rather than their key
' argument. Last, dtdup gets a primary key on the column whose source field in hshcol equals
' MstMainCol.
Imports System.Data.OleDb
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports System.Text.RegularExpressions
Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs dtDtl, dtdup and the hsh lookup tables filled first. A column name missing from tables
    ''' such as hshUniq or hshDistype raises an exception in the loop, which ends the whole setup in
    ''' the Catch block.
    ''' </summary>
    Public Sub LoadData()
        Try
            With grdData
                .DataSource = dtDtl
                ' Resetting straight after binding clears any layout left from an earlier load, so
                ' the settings below always start from defaults.
                .DisplayLayout.Reset()
                .DisplayLayout.CaptionVisible = DefaultableBoolean.False
                .DisplayLayout.Bands(0).Override.WrapHeaderText = DefaultableBoolean.False
                .DisplayLayout.Bands(0).ColHeaderLines = 3
                .DisplayLayout.Bands(0).Override.HeaderAppearance.BackColor = Color.Lavender
                .DisplayLayout.Bands(0).Override.HeaderAppearance.ForeColor = Color.Black
                .DisplayLayout.Bands(0).Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True
                '//UI functions
                .DisplayLayout.Bands(0).Override.HeaderClickAction = HeaderClickAction.SortSingle
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                ' The filter row applies typed criteria only when Enter is pressed, not on each
                ' keystroke.
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnEnterKey
                .DisplayLayout.Bands(0).Override.AllowColMoving = AllowColMoving.Default
                .DisplayLayout.Bands(0).Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Bands(0).Override.AllowGroupBy = DefaultableBoolean.False
                .DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
                .DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorAppearance.BackColor = Color.White
                .DisplayLayout.Override.RowSelectorHeaderAppearance.BackColor = Color.White
                .DisplayLayout.Override.FilterRowSelectorAppearance.BackColor = Color.White
                .DisplayLayout.Override.SelectTypeRow = SelectType.Extended
                .DisplayLayout.Override.SelectTypeCol = SelectType.Single
                .DisplayLayout.Override.SelectTypeCell = SelectType.Extended
                .DisplayLayout.Override.MultiCellSelectionMode = MultiCellSelectionMode.Standard
                .DisplayLayout.Override.ColumnSizingArea = ColumnSizingArea.EntireColumn
                .DisplayLayout.Override.CellClickAction = CellClickAction.CellSelect
                .DisplayLayout.UseFixedHeaders = True
                ' Pins the first column on the left while scrolling sideways; the button indicator
                ' lets the user unpin it.
                .DisplayLayout.Bands(0).Columns(0).Header.Fixed = True
                .DisplayLayout.Bands(0).Columns(0).Header.FixedHeaderIndicator = FixedHeaderIndicator.Button
                .DisplayLayout.MaxRowScrollRegions = 1
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.Bands(0).Override.CellAppearance.BorderColor = Color.Turquoise
                .DisplayLayout.Bands(0).Override.RowAppearance.BorderColor = Color.PaleTurquoise
                .DisplayLayout.BorderStyle = UIElementBorderStyle.Rounded4Thick
                .DisplayLayout.Override.BorderStyleHeader = UIElementBorderStyle.None
                .UseOsThemes = DefaultableBoolean.False
                .DisplayLayout.Bands(0).Override.ColumnAutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
                ' Font name and font colour adjustment
                .DisplayLayout.Bands(0).Override.RowAppearance.BackColor = Color.White
                .DisplayLayout.Bands(0).Override.RowAppearance.ForeColor = Color.Black
                .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
                .DisplayLayout.Bands(0).Override.CellAppearance.FontData.SizeInPoints = 9
                .DisplayLayout.Bands(0).Override.CellAppearance.FontData.Bold = DefaultableBoolean.False
                .DisplayLayout.Override.DefaultRowHeight = 20

                .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderAlpha = Alpha.Default
                .DisplayLayout.Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black

                .DisplayLayout.Override.ActiveRowAppearance.BackColor = Color.WhiteSmoke
                .DisplayLayout.Override.ActiveRowAppearance.ForeColor = Color.Black
                .DisplayLayout.Override.ActiveCellAppearance.BackColor = Color.LightCyan
                .DisplayLayout.Override.ActiveCellAppearance.ForeColor = Color.Black
                .DisplayLayout.Override.ActiveCellAppearance.BorderColor = Color.Blue
                .DisplayLayout.Override.FixedCellSeparatorColor = Color.YellowGreen

                ' An empty menu replaces the grid's default right-click menu, so right-clicking
                ' shows no items.
                .ContextMenu = New ContextMenu()
            End With

            ' Repaints are held until EndUpdate in the Finally block, which runs even if a column
            ' rule throws.
            grdData.BeginUpdate()
            Dim cBand As UltraGridBand = grdData.DisplayLayout.Bands(0)
            For Each col As UltraGridColumn In cBand.Columns
                Dim strcolkey As String = col.Key
                ' ColName is a form-level field, not a local. It is set here so the helpers called
                ' below and the error log in the Catch block see the current column.
                ColName = Trim(cBand.Columns(strcolkey).ToString)
                If hshCategName.ContainsKey(ColName) Then
                    ' Maps a display name to its category name when one exists. Every later lookup
                    ' in this pass uses the mapped name.
                    ColName = hshCategName.Item(ColName)
                End If
                ' Columns flagged with 1 in hshCantHide, or whose mapped name is itself a category
                ' key, are kept out of the column chooser so the user cannot hide them.
                If hshCantHide.Item(ColName) = 1 Or hshCategName.ContainsKey(ColName) Then
                    cBand.Columns(strcolkey).ExcludeFromColumnChooser = ExcludeFromColumnChooser.True
                End If

                ' A unique column, or a lock flag of 1, makes the column read-only. A DBNull lock
                ' value counts as 0, so it stays editable.
                If hshUniq.Item(ColName).ToString.ToUpper = "Y" Or If(IsDBNull(hshLock.Item(ColName)), 0, hshLock.Item(ColName)) = 1 Then
                    cBand.Columns(strcolkey).CellActivation = Activation.NoEdit
                    cBand.Columns(strcolkey).CellAppearance.BackColor = Color.Cornsilk
                End If

                ' A bulk-update flag of 0 also locks the column.
                If hshIsbulkupdate.Item(ColName) = 0 Then
                    cBand.Columns(strcolkey).CellActivation = Activation.NoEdit
                    cBand.Columns(strcolkey).CellAppearance.BackColor = Color.Cornsilk
                End If

                ' Any non-empty view query locks the column; both DBNull and an empty string leave
                ' it editable.
                If Not IsDBNull(hshVwQry.Item(ColName)) Then
                    If hshVwQry.Item(ColName).ToString.Length > 0 Then
                        cBand.Columns(strcolkey).CellActivation = Activation.NoEdit
                        cBand.Columns(strcolkey).CellAppearance.BackColor = Color.Cornsilk
                    End If
                End If

                ' to set max length and uppercase
                If hshDistype(ColName).ToString.ToUpper = "TEXT" Then
                    ' With caps set to "Y", typed text is forced to upper case.
                    If hshcaps(ColName).ToString.ToUpper = "Y" Then
                        cBand.Columns(strcolkey).CharacterCasing = Windows.Forms.CharacterCasing.Upper
                    End If
                    If hshDtype(ColName).ToString.ToUpper = "TEXT" Then
                        ' The length limit applies only when the stored type is TEXT as well as
                        ' the display type.
                        cBand.Columns(strcolkey).MaxLength = hshlen(ColName)
                        ' A TEXT column bound to a DateTime field gets a day/month/year format,
                        ' and it is locked when hshEditable is "N".
                        If cBand.Columns(strcolkey).DataType.ToString = "System.DateTime" Then ' to set date format
                            cBand.Columns(strcolkey).Format = "dd/MM/yyyy"
                            If hshEditable.Item(ColName) = "N" Then
                                cBand.Columns(strcolkey).CellActivation = Activation.NoEdit
                                cBand.Columns(strcolkey).CellAppearance.BackColor = Color.Cornsilk
                            End If
                        End If

                    ElseIf hshDtype(ColName).ToString.ToUpper = "MONEY" Then
                        ' Decimal pattern for MRP adjustment
                        If hshDecpattern(ColName).ToString <> "" Then
                            ' The pattern drives both the display format and the mask. For
                            ' example, pattern "0.000" gives DecValue 5 - 2 = 3, and hshMax
                            ' "99999.999" gives FirValue 5, so the mask becomes "{double:5.3}".
                            cBand.Columns(strcolkey).Format = hshDecpattern(ColName).ToString
                            cBand.Columns(strcolkey).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DoublePositive
                            Dim DecValue As Integer = Len(hshDecpattern(ColName).ToString) - InStr(hshDecpattern(ColName).ToString, ".")
                            ' The mask's integer-digit count is the number of characters before
                            ' the dot in the maximum value. The range then runs from 0 up to that
                            ' maximum.
                            Dim FirValue As Integer = Len(Split(hshMax(ColName), ".")(0))

                            cBand.Columns(strcolkey).MaskInput = "{double:" & FirValue & "." & DecValue & "}"
                            cBand.Columns(strcolkey).MaxValue = hshMax(ColName)
                            cBand.Columns(strcolkey).MinValue = 0.0
                        Else
                            ' With no pattern, two decimals are used. For example, hshMax "999.99"
                            ' gives the mask "{double:3.2}".
                            cBand.Columns(strcolkey).Format = "0.00"
                            cBand.Columns(strcolkey).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DoublePositive
                            Dim FirValue As Integer = Len(Split(hshMax(ColName), ".")(0))
                            cBand.Columns(strcolkey).MaskInput = "{double:" & FirValue & ".2" & "}"
                            cBand.Columns(strcolkey).MaxValue = hshMax(ColName)
                            cBand.Columns(strcolkey).MinValue = 0.0
                        End If
                    ElseIf hshDtype(ColName).ToString.ToUpper = "DATE" Then
                        cBand.Columns(strcolkey).Format = "dd/MM/yyyy"
                        ' DATE columns get a spin editor and the same day/month/year display as
                        ' the text-date case above.
                        cBand.Columns(strcolkey).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateWithSpin
                    ElseIf hshDtype(ColName).ToString.ToUpper = "INT" Then
                        ' INT columns accept only non-negative whole numbers from 0 up to hshMax.
                        cBand.Columns(strcolkey).Style = ColumnStyle.IntegerNonNegative
                        cBand.Columns(strcolkey).MaxValue = hshMax(ColName)
                        cBand.Columns(strcolkey).MinValue = 0
                    End If
                ElseIf hshDistype(ColName).ToString.ToUpper = "LIST" Then
                    cBand.Columns(strcolkey).ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
                    ' This sets the button colour on the whole band, not just this column, so the
                    ' last LIST or LOV column processed decides it for all.
                    cBand.Override.CellButtonAppearance.BackColor = Color.PowderBlue
                    ' Builds the value list from hshLst using the ColName set above, not
                    ' strcolkey.
                    CreateDropDownColumn(strcolkey)
                ElseIf hshDistype(ColName).ToString.ToUpper = "LOV" Then

                    cBand.Columns(strcolkey).ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always
                    cBand.Override.CellButtonAppearance.BackColor = Color.PowderBlue
                    ' Like the LIST case, a button is always shown; CreateLOV is given the column
                    ' key while ColName still holds this column's name.
                    CreateLOV(strcolkey)
                End If
                'Therapeutic Classification / Branch of Medicine cannot be changed except from the withcode button

                If VertID = 1 And ProdName = "RPOS7" AndAlso (cBand.Columns(strcolkey).Header.Caption = "Therapeutic Classification" Or cBand.Columns(strcolkey).Header.Caption = "Branch of Medicine") Then
                    ' For VertID 1 under RPOS7, the two columns with these captions are locked
                    ' whatever the earlier rules decided.
                    cBand.Columns(strcolkey).CellActivation = Activation.NoEdit
                    cBand.Columns(strcolkey).CellAppearance.BackColor = Color.Cornsilk
                End If
            Next

            ' For these MStPk values under RPOS7, outside the GST template, a company or division
            ' column is locked when its source field in hshcol is one of the listed ids. The grid
            ' column key must equal the hshcol key for the lookup to find it.
            If ProdName = "RPOS7" And (MStPk = 1 Or MStPk = 3 Or MStPk = 11) And Not IsGSTupdateTemplate Then
                If hshcol.ContainsKey("Company Name") AndAlso (hshcol.Item("Company Name") = "mih_compid" Or hshcol.Item("Company Name") = "mcm_compid" Or hshcol.Item("Company Name") = "mdm_compid") Then  ' to check whether column is Updateable or not
                    cBand.Columns("Company Name").CellActivation = Activation.NoEdit
                    cBand.Columns("Company Name").CellAppearance.BackColor = Color.Cornsilk
                End If
                If hshcol.ContainsKey("Division Name") AndAlso (hshcol.Item("Division Name") = "mih_diviid" Or hshcol.Item("Division Name") = "mcm_diviid") Then  ' to check whether column is Updateable or not
                    cBand.Columns("Division Name").CellActivation = Activation.NoEdit
                    cBand.Columns("Division Name").CellAppearance.BackColor = Color.Cornsilk
                End If
                If hshcol.ContainsKey("Division") AndAlso hshcol.Item("Division") = "mdm_diviid" Then
                    cBand.Columns("Division").CellActivation = Activation.NoEdit
                    cBand.Columns("Division").CellAppearance.BackColor = Color.Cornsilk
                End If
            End If

            ' Same idea for RPOS6 (compared case-insensitively here). Each MStPk value checks its
            ' own caption and field pair, so a column whose hshcol value names a different field
            ' stays editable.
            If ProdName.ToUpper = "RPOS6" And (MStPk = 15 Or MStPk = 5 Or MStPk = 3) And Not IsGSTupdateTemplate Then
                Select Case MStPk
                    Case 15
                        If hshcol.ContainsKey("Company Code") AndAlso hshcol.Item("Company Code") = "mih_compid" Then ' to check whether column is Updateable or not
                            cBand.Columns("Company Code").CellActivation = Activation.NoEdit
                            cBand.Columns("Company Code").CellAppearance.BackColor = Color.Cornsilk
                        End If
                        If hshcol.ContainsKey("Division Name") Then
                            If hshcol.Item("Division Name") = "mih_diviid" Then
                                cBand.Columns("Division Name").CellActivation = Activation.NoEdit
                                cBand.Columns("Division Name").CellAppearance.BackColor = Color.Cornsilk
                            End If
                        End If
                    Case 5
                        If hshcol.ContainsKey("Company") AndAlso hshcol.Item("Company") = "mdm_compid" Then
                            cBand.Columns("Company").CellActivation = Activation.NoEdit
                            cBand.Columns("Company").CellAppearance.BackColor = Color.Cornsilk
                        End If
                        If hshcol.ContainsKey("Division") Then
                            If hshcol.Item("Division") = "mdm_diviid" Then
                                cBand.Columns("Division").CellActivation = Activation.NoEdit
                                cBand.Columns("Division").CellAppearance.BackColor = Color.Cornsilk
                            End If
                        End If
                    Case 3
                        If hshcol.ContainsKey("Company") AndAlso hshcol.Item("Company") = "mcm_compid" Then
                            cBand.Columns("Company").CellActivation = Activation.NoEdit
                            cBand.Columns("Company").CellAppearance.BackColor = Color.Cornsilk
                        End If
                        If hshcol.ContainsKey("Division") Then
                            If hshcol.Item("Division") = "mcm_diviid" Then
                                cBand.Columns("Division").CellActivation = Activation.NoEdit
                                cBand.Columns("Division").CellAppearance.BackColor = Color.Cornsilk
                            End If
                        End If
                End Select

            End If

            cBand = Nothing
            ' Finds the hshcol key whose trimmed field name matches MstMainCol, ignoring case. If
            ' several match, the last one visited wins.
            For Each Prm As String In hshcol.Keys
                If Trim(hshcol.Item(Prm)).ToUpper = MstMainCol.ToUpper Then
                    PrmKey = Prm
                End If
            Next
            Dim Key(1) As DataColumn
            Key(0) = dtdup.Columns(PrmKey)
            ' Setting this key lets dtdup find rows by that column and makes it reject duplicate
            ' or null values there.
            dtdup.PrimaryKey = Key
        Catch ex As Exception
            ' Reports the failure and logs ColName, which at that point holds the last column
            ' reached. It then calls EnableDisableControls and enables the exit button so the user
            ' can still leave the form.
            MsgBox("Loading Failed" + vbNewLine + ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message + vbNewLine + "Column Name:" + ColName, True, "frmUpdate", "LoadData", False, "")
            EnableDisableControls()
            btnexit.Enabled = True
        Finally
            grdData.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the comma-separated list in hshLst into a drop-down for one column. The value list is
    ''' named "Lst" plus the form-level ColName, so the caller must set ColName to this column's
    ''' name first.
    ''' </summary>
    Public Sub CreateDropDownColumn(ByVal colKey As String)
        Try
            grdData.DisplayLayout.ValueLists.Add(("Lst" & ColName))
            Dim tmpBand As UltraGridBand = grdData.DisplayLayout.Bands(0)

            ' DropDownList style limits entry to the list's items; free text is not accepted.
            tmpBand.Columns(colKey).Style = ColumnStyle.DropDownList
            tmpBand.Columns(colKey).ValueList = grdData.DisplayLayout.ValueLists("Lst" & ColName)
            tmpBand = Nothing

            Dim tmpItems As ValueListItemsCollection = grdData.DisplayLayout.ValueLists("Lst" & ColName).ValueListItems
            Dim sLS As String = hshLst.Item(ColName)
            ' An empty list string still leaves the column as a drop-down, but one with no items.
            If sLS <> "" Then
                Dim sLine As String = ""
                Dim sLines() As String
                Dim sClms() As String
                ' Each comma-separated entry is value~text. For example, "A~Active,I~Inactive"
                ' gives two items, storing "A" and "I" while showing "Active" and "Inactive".
                sLines = Regex.Split(sLS, ",")
                For Each sLine In sLines
                    sClms = Regex.Split(sLine, "~")
                    Dim vwItem As New ValueListItem
                    vwItem.DataValue = sClms(0)
                    ' An entry without "~" has no second part, so indexing it throws. The Catch
                    ' below then reports the column, and items added before it remain.
                    vwItem.DisplayText = sClms(1)
                    tmpItems.Add(vwItem)
                Next
            End If

            tmpItems = Nothing

        Catch ex As Exception
            ' Reports which column failed, using ColName, and writes only the exception message to
            ' the log. It does not rethrow, so LoadData goes on with the next column.
            MsgBox("Attribute settings failed." & vbNewLine & "Column Name : " & ColName, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "MELLANIA Bulk Update")
            ErrorHandler.WriteErrorLog(ex.Message, True, "frmUpdate", "CreateDropDownColumn", False, "")
        End Try
    End Sub
End Class
