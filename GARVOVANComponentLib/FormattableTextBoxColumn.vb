' When the owning EnhancedDataGrid has AutoRowColor off, this text column paints each cell with
' the grid's RowColor for that row and the grid's ForeColor, instead of the brushes it was given.
Imports System.Drawing
Imports System.Windows.Forms


Public Class FormattableTextBoxColumn
    Inherits DataGridTextBoxColumn

    Public strColName As String
    Public strOriginName As String
    Public enumType As Type

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)

        ' The owning grid must be an EnhancedDataGrid, since the cast throws for any other grid
        ' type.
        Dim bolOwnBrushes As Boolean = Not CType(Me.DataGridTableStyle.DataGrid, EnhancedDataGrid).AutoRowColor
        If bolOwnBrushes Then
            backBrush = New SolidBrush(CType(Me.DataGridTableStyle.DataGrid, EnhancedDataGrid).RowColor(rowNum))
            foreBrush = New SolidBrush(Me.DataGridTableStyle.DataGrid.ForeColor)
        End If

        MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        ' The brushes made above are released once the cell is painted.
        If bolOwnBrushes Then
            backBrush.Dispose()
            foreBrush.Dispose()
        End If
    End Sub

End Class
