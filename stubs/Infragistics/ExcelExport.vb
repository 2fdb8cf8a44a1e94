' Stands in for Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter: writes the
' grid's visible columns and rows (in the grid's order, as the grid shows them) to an Excel file
' through NPOI: .xlsx as Office Open XML, any other name as an Excel 97-2003 workbook.
Imports Infragistics.Win.UltraWinGrid
Imports NPOI.SS.UserModel

Namespace Infragistics.Win.UltraWinGrid.ExcelExport

    Public Class UltraGridExcelExporter
        Inherits System.ComponentModel.Component

        Public Sub New()
        End Sub

        Public Sub New(container As System.ComponentModel.IContainer)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        ''' <summary>
        ''' Export returns nothing in this stub, unlike Infragistics, whose Export(grid, fileName)
        ''' returns the Workbook it wrote.
        ''' </summary>
        Public Sub Export(grid As UltraGrid, fileName As String)
            grid.UpdateData()
            Dim wb As IWorkbook
            If IO.Path.GetExtension(fileName).Equals(".xlsx", StringComparison.OrdinalIgnoreCase) Then
                wb = New NPOI.XSSF.UserModel.XSSFWorkbook()
            Else
                wb = New NPOI.HSSF.UserModel.HSSFWorkbook()
            End If
            Dim sheet As ISheet = wb.CreateSheet("Sheet1")
            Dim bold As IFont = wb.CreateFont()
            bold.Boldweight = CShort(FontBoldWeight.Bold)
            Dim headStyle As ICellStyle = wb.CreateCellStyle()
            headStyle.SetFont(bold)
            Dim dateStyle As ICellStyle = wb.CreateCellStyle()
            dateStyle.DataFormat = wb.CreateDataFormat().GetFormat("dd/mm/yyyy")

            Dim cols As List(Of UltraGridColumn) = grid.VisibleColumns()
            Dim head As IRow = sheet.CreateRow(0)
            For i As Integer = 0 To cols.Count - 1
                Dim c As ICell = head.CreateCell(i)
                c.SetCellValue(cols(i).Header.Caption)
                c.CellStyle = headStyle
            Next
            Dim n As Integer = 1
            For Each r As UltraGridRow In grid.VisibleRows()
                If r.IsFilterRow Then Continue For
                Dim xr As IRow = sheet.CreateRow(n)
                n += 1
                For i As Integer = 0 To cols.Count - 1
                    Dim col As UltraGridColumn = cols(i)
                    Dim v As Object = r.Cells(col).Value
                    If v Is Nothing OrElse IsDBNull(v) Then Continue For
                    Dim xc As ICell = xr.CreateCell(i)
                    If col.ValueList Is Nothing AndAlso Not col.IsCheckBox AndAlso String.IsNullOrEmpty(col.Format) AndAlso UltraGridColumn.IsNumericType(v.GetType()) Then
                        xc.SetCellValue(Convert.ToDouble(v))
                    ElseIf TypeOf v Is DateTime AndAlso String.IsNullOrEmpty(col.Format) Then
                        xc.SetCellValue(CDate(v))
                        xc.CellStyle = dateStyle
                    Else
                        xc.SetCellValue(r.Cells(col).Text)
                    End If
                Next
            Next
            For i As Integer = 0 To cols.Count - 1
                sheet.SetColumnWidth(i, Math.Min(255, Math.Max(8, cols(i).Width \ 7)) * 256)
            Next
            Using fs As New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write)
                wb.Write(fs)
            End Using
        End Sub
    End Class

End Namespace
