' Stands in for Infragistics.Win.UltraWinDataSource.UltraDataSource: an in-memory data source
' whose band columns and rows live in a DataTable (Table) that the grid binds to.
Imports System.ComponentModel

Namespace Infragistics.Win.UltraWinDataSource

    Public Class UltraDataSource
        Inherits Component
        Implements ISupportInitialize, IListSource

        Private ReadOnly mTable As New DataTable("Band 0")
        Private ReadOnly mBand As UltraDataBand
        Private ReadOnly mRows As UltraDataRowsCollection

        Public Sub New()
            mBand = New UltraDataBand(mTable)
            mRows = New UltraDataRowsCollection(mTable)
        End Sub

        Public Sub New(ByVal container As IContainer)
            Me.New()
            container.Add(Me)
        End Sub

        ''' <summary>The table holding the band's columns and the rows; bind a grid to it.</summary>
        Public ReadOnly Property Table As DataTable
            Get
                Return mTable
            End Get
        End Property

        Public ReadOnly Property Band As UltraDataBand
            Get
                Return mBand
            End Get
        End Property

        Public ReadOnly Property Rows As UltraDataRowsCollection
            Get
                Return mRows
            End Get
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Private ReadOnly Property ContainsListCollection As Boolean Implements IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property

        Private Function GetList() As IList Implements IListSource.GetList
            Return mTable.DefaultView
        End Function
    End Class

    Public Class UltraDataBand
        Private ReadOnly mColumns As UltraDataColumnsCollection

        Friend Sub New(ByVal table As DataTable)
            mColumns = New UltraDataColumnsCollection(table)
        End Sub

        Public ReadOnly Property Columns As UltraDataColumnsCollection
            Get
                Return mColumns
            End Get
        End Property
    End Class

    Public Class UltraDataColumnsCollection
        Private ReadOnly mTable As DataTable

        Friend Sub New(ByVal table As DataTable)
            mTable = table
        End Sub

        ''' <summary>Adds a column; a numeric key becomes its text ("0", "1", ...).</summary>
        Public Function Add(ByVal key As String, ByVal dataType As Type) As DataColumn
            Return mTable.Columns.Add(key, dataType)
        End Function

        ''' <summary>Removes every column, and with them the rows.</summary>
        Public Sub Clear()
            mTable.Rows.Clear()
            mTable.Columns.Clear()
        End Sub
    End Class

    Public Class UltraDataRowsCollection
        Private ReadOnly mTable As DataTable

        Friend Sub New(ByVal table As DataTable)
            mTable = table
        End Sub

        ''' <summary>Adds a row whose cells take the values in column order; cells without a value
        ''' keep their column default.</summary>
        Public Function Add(ByVal setDefaultValues As Boolean, ByVal ParamArray cellValues() As Object) As DataRow
            Return mTable.Rows.Add(cellValues)
        End Function

        Public Sub Clear()
            mTable.Rows.Clear()
        End Sub
    End Class

End Namespace
