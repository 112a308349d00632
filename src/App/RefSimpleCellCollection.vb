' Walks a row collection and yields each row's calc reference for the cell in one column. The
' object is its own enumerator, so every enumeration shares one row cursor.
Imports Infragistics.Win.CalcEngine
Imports Infragistics.Shared

Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' This class implements IUltraCalcReferenceCollection iterating over all cells 
    ''' in a column (data cells only) 
    ''' </summary>
    Friend Class RefSimpleCellCollection
        Implements IUltraCalcReferenceCollection, IEnumerable, IEnumerator

        Private column As UltraGridColumn
        Private rowsEnumerator As IEnumerator = Nothing

        Public Sub New(ByVal column As UltraGridColumn, ByVal rows As RowsCollection)
            Me.column = column
            ' The row enumerator is taken once here; MoveNext and Reset only advance or rewind it.
            Me.rowsEnumerator = rows.GetEnumerator
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Returns itself, so a second call continues from the current position instead of
            ' starting over.
            Return Me
        End Function


        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                ' Valid only after MoveNext returns True; each item must cast to UltraGridRow.
                Dim row As UltraGridRow = DirectCast(rowsEnumerator.Current, UltraGridRow)
                Dim cell As UltraGridCell = row.Cells(Me.column)
                Return RefUtils.GetCellReference(cell)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            Return Me.rowsEnumerator.MoveNext()
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            Me.rowsEnumerator.Reset()
        End Sub

    End Class
End Namespace
