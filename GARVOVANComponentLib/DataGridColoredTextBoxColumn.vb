Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Paints cells whose text starts with a character sorting after "F" with a red gradient and white
''' text; for example "G" is highlighted but "A" and "F" are not.
''' </summary>
Public Class DataGridColoredTextBoxColumn
    Inherits DataGridTextBoxColumn

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)

        ' Any failure, such as an empty value making Substring throw, is swallowed, and Finally
        ' still paints the cell with the grid's default brushes.
        Try

            Dim o As Object = Me.GetColumnValueAtRow(source, rowNum)
            If o Is Nothing = False Then
                Dim cVal As Char = CStr(o).Substring(0, 1)
                If cVal > "F" Then
                    backBrush = New LinearGradientBrush(bounds, Color.FromArgb(255, 200, 200), Color.FromArgb(128, 20, 20), LinearGradientMode.BackwardDiagonal)
                    foreBrush = New SolidBrush(Color.White)
                End If
            End If
        Catch err As Exception
        Finally
            MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        End Try

    End Sub

End Class
