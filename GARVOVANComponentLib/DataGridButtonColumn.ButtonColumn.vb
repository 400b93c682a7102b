Imports System.Windows.Forms

Partial Public Class DataGridButtonColumn

    ''' <summary>
    ''' The painting and pressing half of ButtonColumn: each cell is drawn as a button, pressed on
    ''' MouseDown until tmrRedraw repaints it, and dg_MouseUp raises Click.
    ''' </summary>
    Partial Public Class ButtonColumn

        Protected Overrides Sub SetDataGridInColumn(ByVal value As DataGrid)
            MyBase.SetDataGridInColumn(value)
            dg = value
        End Sub

        Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
            p_SetColumnIndex()
            Dim bolPressed As Boolean = tmrRedraw.Enabled AndAlso ptRedraw.X = rowNum AndAlso ptRedraw.Y = intColumn
            p_PaintButton(g, bounds, p_CellText(source, rowNum), bolPressed)
        End Sub

        Private Sub dg_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dg.MouseDown
            p_SetColumnIndex()
            Dim ht As DataGrid.HitTestInfo = dg.HitTest(New Point(e.X, e.Y))
            If ht.Column = intColumn And ht.Type = DataGrid.HitTestType.Cell Then
                rectPaint = dg.GetCellBounds(ht.Row, ht.Column)
                Dim cm As CurrencyManager = CType(dg.BindingContext(dg.DataSource, dg.DataMember), CurrencyManager)
                Using g As Graphics = dg.CreateGraphics()
                    p_PaintButton(g, rectPaint, p_CellText(cm, ht.Row), True)
                End Using
                ptRedraw = New Point(ht.Row, ht.Column)
                tmrRedraw.Enabled = True
            End If
        End Sub

        ''' <summary>intColumn is the column's index in its table style, as the grid's hit tests count it.</summary>
        Private Sub p_SetColumnIndex()
            If Me.DataGridTableStyle Is Nothing Then Return
            intColumn = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
        End Sub

        Private Function p_CellText(ByVal source As CurrencyManager, ByVal rowNum As Integer) As String
            Dim objValue As Object = GetColumnValueAtRow(source, rowNum)
            If IsDBNull(objValue) OrElse objValue Is Nothing Then Return NullText
            If Format <> "" AndAlso TypeOf objValue Is IFormattable Then Return CType(objValue, IFormattable).ToString(Format, FormatInfo)
            Return objValue.ToString()
        End Function

        Private Sub p_PaintButton(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal strText As String, ByVal bolPressed As Boolean)
            Using brBack As New SolidBrush(m_colBack), brFore As New SolidBrush(m_colFore)
                g.FillRectangle(brBack, bounds)
                ControlPaint.DrawBorder3D(g, bounds, If(bolPressed, Border3DStyle.Sunken, Border3DStyle.Raised))
                Dim sf As New StringFormat
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                g.DrawString(strText, fnt, brFore, New RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height), sf)
            End Using
        End Sub
    End Class

End Class
