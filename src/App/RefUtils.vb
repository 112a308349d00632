Namespace Infragistics.Win.UltraWinGrid
    ''' <summary>
    ''' Builds formula references to grid objects.
    ''' </summary>
    Friend Class RefUtils

        Public Shared Function GetCellReference(ByVal cell As UltraGridCell) As CellReference
            Return New CellReference(cell)
        End Function

    End Class

    ''' <summary>
    ''' A formula reference to one cell.
    ''' </summary>
    Friend Class CellReference

        Public Sub New(ByVal cell As UltraGridCell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell

    End Class
End Namespace
