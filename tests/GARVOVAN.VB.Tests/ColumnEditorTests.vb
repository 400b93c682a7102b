Imports System.Reflection

Public Class ColumnEditorTests
    Private m_frm As Form
    Private m_grid As EnhancedDataGrid
    Private m_dt As DataTable

    <SetUp> Public Sub SetUp()
        m_dt = New DataTable()
        m_dt.Columns.Add("Code", GetType(String))
        m_dt.Columns.Add("Due", GetType(DateTime))
        m_dt.Columns.Add("Link", GetType(String))
        m_dt.Columns.Add("Unit", GetType(String))
        m_dt.Rows.Add("Alpha", New DateTime(2024, 3, 5), "www.a.org", "pcs")
        m_dt.Rows.Add("Golf", DBNull.Value, "www.b.org", "kg")
        m_dt.Rows.Add("Foxtrot", New DateTime(2024, 3, 7), "www.c.org", "box")
        m_grid = New EnhancedDataGrid With {.Width = 600, .Height = 300}
        m_frm = Ui.Host(m_grid)
        m_grid.DataSource = m_dt
    End Sub

    <TearDown> Public Sub TearDown()
        m_frm.Close()
    End Sub

    Private Function ApplyStyles(ByVal ParamArray styles() As DataGridColumnStyle) As GridColumnStylesCollection
        m_grid.ApplyColumnStyleSetting(New ArrayList(styles))
        Ui.Pump()
        Return m_grid.TableStyles(0).GridColumnStyles
    End Function

    ''' <summary>A plain DataGrid beside the EnhancedDataGrid, showing m_dt through the given columns.</summary>
    Private Function PlainGrid(ByVal ParamArray columns() As DataGridColumnStyle) As DataGrid
        Dim grid As New DataGrid With {.Width = 400, .Height = 200, .Top = 310}
        m_frm.Controls.Add(grid)
        grid.DataSource = m_dt
        Dim style As New DataGridTableStyle With {.MappingName = m_dt.TableName}
        style.GridColumnStyles.AddRange(columns)
        grid.TableStyles.Add(style)
        Ui.Pump()
        Return grid
    End Function

    <Test> Public Sub DatePickerEditsDateCellsInBritishForm()
        Dim cols = ApplyStyles(m_grid.DataGridColumnStyle("Code", "Code", 80),
                               m_grid.DataGridColumnStyle("Due", "Due", 120, IsReadOnly:=False, FieldType:=EnhancedDataGrid.GridFieldType.grdDateTimePicker))
        Dim colDate As DataGridDTPColumn = CType(cols(1), DataGridDTPColumn)
        m_grid.CurrentCell = New DataGridCell(0, 1)
        Ui.Pump()
        Assert.IsTrue(colDate.ColumnDTP.Visible)
        Assert.AreEqual(New DateTime(2024, 3, 5), colDate.ColumnDTP.Value.Date)

        m_grid.CurrentCell = New DataGridCell(1, 1)
        Ui.Pump()
        Assert.AreEqual(Today, colDate.ColumnDTP.Value.Date)
        colDate.ColumnDTP.Value = New DateTime(2025, 12, 1)
        Ui.Raise(colDate.ColumnDTP, "OnLeave", EventArgs.Empty)
        Assert.AreEqual(New DateTime(2025, 12, 1), m_dt.Rows(1)("Due"))
        Assert.IsFalse(colDate.ColumnDTP.Visible)
    End Sub

    <Test> Public Sub HyperlinkColumnBuildsLinkTextFromKeys()
        Dim cols = ApplyStyles(m_grid.DataGridColumnStyle("Code", "Code", 80),
                               m_grid.DataGridColumnStyle("Link", "Link", 120, FieldType:=EnhancedDataGrid.GridFieldType.grdHyperlink))
        Dim colLink As DataGridHyperlinkColumn = CType(cols(1), DataGridHyperlinkColumn)
        m_grid.CurrentCell = New DataGridCell(0, 1)
        Ui.Pump()
        Assert.AreEqual("www.a.org", colLink.ColumnHlink.Text)
        Ui.Raise(colLink.ColumnHlink, "OnClick", EventArgs.Empty)
        For Each c As Char In "/x" & ChrW(8) & "doc"
            Ui.Raise(colLink.ColumnHlink, "OnKeyPress", New KeyPressEventArgs(c))
        Next
        Assert.AreEqual("www.a.org/doc", colLink.ColumnHlink.Text)
        Ui.Raise(colLink.ColumnHlink, "OnLeave", EventArgs.Empty)
        Assert.AreEqual("www.a.org/doc", m_dt.Rows(0)("Link"))
    End Sub

    <Test> Public Sub ComboColumnPutsThePickedItemInTheCell()
        Dim cols = ApplyStyles(m_grid.DataGridColumnStyle("Code", "Code", 80),
                               m_grid.DataGridColumnStyle("Unit", "Unit", 120, IsReadOnly:=False, FieldType:=EnhancedDataGrid.GridFieldType.grdComboBox, objCombo:=New Object() {"pcs", "kg", "box"}))
        Dim colCombo As DataGridComboBoxColumn = CType(cols(1), DataGridComboBoxColumn)
        m_grid.CurrentCell = New DataGridCell(1, 1)
        Ui.Pump()
        Assert.IsTrue(colCombo.ColumnComboBox.Visible)
        Assert.AreEqual("kg", colCombo.ColumnComboBox.Text)
        colCombo.ColumnComboBox.SelectedIndex = 2
        Ui.Raise(colCombo.ColumnComboBox, "OnSelectionChangeCommitted", EventArgs.Empty)
        Ui.Raise(colCombo.ColumnComboBox, "OnLeave", EventArgs.Empty)
        Assert.AreEqual("box", m_dt.Rows(1)("Unit"))
        Assert.IsFalse(colCombo.ColumnComboBox.Visible)
    End Sub

    <Test> Public Sub ButtonColumnRaisesClickForItsCellsOnly()
        Dim colButton As New DataGridButtonColumn.ButtonColumn With {.MappingName = "Unit", .HeaderText = "Unit", .Width = 80, .BackColor = Color.Orange}
        Dim grid As DataGrid = PlainGrid(New DataGridTextBoxColumn With {.MappingName = "Code", .HeaderText = "Code", .Width = 80}, colButton)
        Dim lstClicks As New List(Of Point)
        AddHandler colButton.Click, Sub(s, e) lstClicks.Add(New Point(e.Row, e.Column))

        For Each cell As Point In {New Point(2, 1), New Point(1, 0)}
            Dim rect As Rectangle = grid.GetCellBounds(cell.X, cell.Y)
            Dim args As New MouseEventArgs(MouseButtons.Left, 1, rect.X + 5, rect.Y + 5, 0)
            Ui.Raise(grid, "OnMouseDown", args)
            Ui.Raise(grid, "OnMouseUp", args)
        Next
        Dim rectHeader As Rectangle = grid.GetCellBounds(0, 1)
        Ui.Raise(grid, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, rectHeader.X + 5, rectHeader.Y - 5, 0))
        Assert.AreEqual(New Point() {New Point(2, 1)}, lstClicks.ToArray())

        Using bmp As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            Assert.AreEqual(Color.Orange.ToArgb(), bmp.GetPixel(rectHeader.X + 3, rectHeader.Bottom - 4).ToArgb())
        End Using
    End Sub

    <Test> Public Sub ColoredColumnPaintsTextAfterFRed()
        Dim grid As DataGrid = PlainGrid(New DataGridColoredTextBoxColumn With {.MappingName = "Code", .HeaderText = "Code", .Width = 120})
        Using bmp As New Bitmap(grid.Width, grid.Height)
            grid.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            Dim colorRow = Function(intRow As Integer) bmp.GetPixel(grid.GetCellBounds(intRow, 0).Right - 4, grid.GetCellBounds(intRow, 0).Bottom - 4)
            Assert.Greater(CInt(colorRow(1).R) - CInt(colorRow(1).G), 40)
            Assert.Less(Math.Abs(CInt(colorRow(0).R) - CInt(colorRow(0).G)), 10)
            Assert.Less(Math.Abs(CInt(colorRow(2).R) - CInt(colorRow(2).G)), 10)
        End Using
    End Sub

    <Test> Public Sub MyDataGridRaisesEnterPressed()
        Dim grid As New MyDataGrid()
        Dim intPressed As Integer = 0
        AddHandler grid.EnterPressed, Sub() intPressed += 1
        Dim method As MethodInfo = GetType(MyDataGrid).GetMethod("ProcessCmdKey", BindingFlags.Instance Or BindingFlags.NonPublic)
        method.Invoke(grid, New Object() {Message.Create(IntPtr.Zero, 256, IntPtr.Zero, IntPtr.Zero), Keys.Enter})
        method.Invoke(grid, New Object() {Message.Create(IntPtr.Zero, 256, IntPtr.Zero, IntPtr.Zero), Keys.Tab})
        Assert.AreEqual(1, intPressed)
    End Sub
End Class
