Imports Infragistics.Win.UltraWinGrid
Imports Xunit

Public Class Item
    Public Property Name As String
End Class

Public Class RefSimpleCellCollectionTests

    ''' <summary>
    ''' Unwraps each CellReference that the collection enumerates into its cell, keeping the order,
    ''' so tests can compare plain cell lists.
    ''' </summary>
    Private Shared Function CellsOf(ByVal collection As IEnumerable) As List(Of UltraGridCell)
        Dim cells As New List(Of UltraGridCell)
        For Each reference As CellReference In collection
            cells.Add(reference.Cell)
        Next
        Return cells
    End Function

    <Fact>
    Public Sub YieldsAReferenceToTheColumnsCellOfEachRowOnceUntilReset()
        Dim grid As New UltraGrid()
        ' Three items bind as three rows, so the expected Name values are Ann, Bob and Cid, in
        ' that order.
        grid.DataSource = New List(Of Item) From {New Item With {.Name = "Ann"}, New Item With {.Name = "Bob"}, New Item With {.Name = "Cid"}}
        Dim column As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")
        Dim collection As New RefSimpleCellCollection(column, grid.Rows)

        Dim cells As List(Of UltraGridCell) = CellsOf(collection)
        Assert.Equal(grid.Rows.Select(Function(row) row.Cells(column)), cells)
        Assert.Equal(New Object() {"Ann", "Bob", "Cid"}, cells.Select(Function(cell) cell.Value))

        ' A second pass without Reset must yield nothing, so one enumeration uses up the
        ' collection.
        Assert.Empty(CellsOf(collection))
        ' After Reset, the same three cells come back in the same order.
        collection.Reset()
        Assert.Equal(cells, CellsOf(collection))
    End Sub

End Class
