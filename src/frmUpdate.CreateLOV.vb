' Turns a column of grdData into a drop-down list filled from a per-column SQL query. CreateLOV
' reads the query and the value and display field names from hashtables keyed by the shared
' ColName. It fills in placeholders, runs the query through Con within TransactionObj, and adds
' one item per returned row. A numbered placeholder takes its value from the first item of another
' column's list, so that list must already be filled.
Option Explicit On

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics
Imports Infragistics.Win.Misc
Imports Infragistics.Excel
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.CompareMethod
Partial Public Class frmUpdate
    Inherits System.Windows.Forms.Form

    Public Sub CreateLOV(ByVal colKey As String)

        Dim strSQL As String, dt As DataTable, dr As DataRow, vl As Infragistics.Win.ValueList
        Dim vallistitem As Infragistics.Win.ValueListItem, Attribnum As Integer
        Dim n As Integer, m As Integer, AttribID As String, DataValueField As String, DisplayText As String
        Dim vli As ValueListItemsCollection
        Dim vlm As Infragistics.Win.ValueListItem
        Try
            ' The list is created and bound to the column before the query runs, so an empty query
            ' still leaves the column with an empty drop-down.
            grdData.DisplayLayout.ValueLists.Add("Lov" & ColName)
            With grdData.DisplayLayout.Bands(0)
                .Columns(colKey).Style = ColumnStyle.DropDownList
                .Columns(colKey).ValueList = grdData.DisplayLayout.ValueLists("Lov" & ColName)
            End With

            vli = grdData.DisplayLayout.ValueLists("Lov" & ColName).ValueListItems
            strSQL = Trim(hshSQL(ColName))
            DataValueField = Trim(hshListID(ColName))
            DisplayText = Trim(hshListName(ColName))

            If strSQL.Contains("<<") Or strSQL.Contains(">>") Then
                If strSQL.Contains("<<VERTICALID>>") Then
                    strSQL = strSQL.Replace("<<VERTICALID>>", vertid)
                End If
                If strSQL.Contains("<<") Then
                    ' InStr is 1-based while Substring is 0-based: for "x=<<12>>", n is 3, m is 7,
                    ' and Substring(4, 2) yields "12". Only the first numbered placeholder is
                    ' replaced.
                    n = InStr(strSQL, "<<")
                    m = InStr(strSQL, ">>")
                    Attribnum = CInt(strSQL.Substring(n + 1, m - n - 2))
                    AttribID = CStr(hshAttribPk(Attribnum))
                    vl = CType(grdData.DisplayLayout.Bands(0).Columns(AttribID).ValueList, Infragistics.Win.ValueList)
                    vlm = vl.ValueListItems(0)

                    ' Text attributes are quoted, with embedded apostrophes doubled; other types
                    ' are inserted unquoted.
                    If hshDtype(hshAttribPk(Attribnum)).ToString.ToUpper = "TEXT" Then
                        strSQL = Replace(strSQL, "<<" & Trim(Attribnum) & ">>", "'" & Convert.ToString(vlm.DataValue).Replace("'", "''") & "'")
                    Else
                        strSQL = Replace(strSQL, "<<" & Trim(Attribnum) & ">>", vlm.DataValue)
                    End If
                End If
            ElseIf strSQL.EndsWith("=") = True Then
                strSQL = strSQL & vertid.ToString & " order by " & DisplayText
            End If
            If strSQL = "" Then Exit Sub
            dt = Con.GetDataTable(strSQL, TransactionObj)
            For Each dr In dt.Rows
                vallistitem = New Infragistics.Win.ValueListItem
                vallistitem.DataValue = dr(DataValueField)
                vallistitem.DisplayText = Convert.ToString(dr(DisplayText))
                vli.Add(vallistitem)
            Next
            vli.ValueList.SortStyle = ValueListSortStyle.Ascending
            vli = Nothing
        Catch ex As Exception
            ' Any failure, such as a missing referenced column or an empty referenced list, is
            ' shown to the user and logged rather than rethrown.
            MsgBox("Attribute settings failed" & vbCrLf & "Column Name : " & ColName, MsgBoxStyle.Critical, "MELLANIA Bulk Update")
            WriteErrorLog(ex.Message, True, "frmUpdate", "Create_LOV", False, "")
        End Try
    End Sub

End Class
