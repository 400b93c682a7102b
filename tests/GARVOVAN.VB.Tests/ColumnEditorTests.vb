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
        Ui.ClickCell(m_grid, 0, 1)
        Assert.IsTrue(colDate.ColumnDTP.Visible)
        Assert.AreEqual(New DateTime(2024, 3, 5), colDate.ColumnDTP.Value.Date)

        Ui.ClickCell(m_grid, 1, 1)
        Assert.AreEqual(Today, colDate.ColumnDTP.Value.Date)
        ' The day part, clicked, takes the typed 15; leaving the cell writes the date back.
        Ui.Click(colDate.ColumnDTP, New Point(6, colDate.ColumnDTP.Height \ 2))
        Ui.Type("1", "5")
        Ui.ClickCell(m_grid, 1, 0)
        Assert.AreEqual(New DateTime(Today.Year, Today.Month, 15), m_dt.Rows(1)("Due"))
        Assert.IsFalse(colDate.ColumnDTP.Visible)
    End Sub

    <Test> Public Sub HyperlinkColumnBuildsLinkTextFromKeys()
        Dim cols = ApplyStyles(m_grid.DataGridColumnStyle("Code", "Code", 80),
                               m_grid.DataGridColumnStyle("Link", "Link", 120, FieldType:=EnhancedDataGrid.GridFieldType.grdHyperlink))
        Dim colLink As DataGridHyperlinkColumn = CType(cols(1), DataGridHyperlinkColumn)
        ' The grid is read-only until AllowDelete is on: the link takes no keys.
        Ui.ClickCell(m_grid, 2, 1)
        Ui.Type("q")
        Ui.ClickCell(m_grid, 2, 0)
        Assert.AreEqual("www.c.org", m_dt.Rows(2)("Link"))
        m_grid.ReadOnly = False

        Ui.ClickCell(m_grid, 0, 1)
        Assert.AreEqual("www.a.org", colLink.ColumnHlink.Text)
        Ui.Click(colLink.ColumnHlink)
        Ui.Type("/x", "{BACKSPACE}", "doc")
        Assert.AreEqual("www.a.org/doc", colLink.ColumnHlink.Text)
        Ui.ClickCell(m_grid, 1, 0)
        Assert.AreEqual("www.a.org/doc", m_dt.Rows(0)("Link"))
    End Sub

    <Test> Public Sub ComboColumnPutsThePickedItemInTheCell()
        Dim cols = ApplyStyles(m_grid.DataGridColumnStyle("Code", "Code", 80),
                               m_grid.DataGridColumnStyle("Unit", "Unit", 120, IsReadOnly:=False, FieldType:=EnhancedDataGrid.GridFieldType.grdComboBox, objCombo:=New Object() {"pcs", "kg", "box"}))
        Dim colCombo As DataGridComboBoxColumn = CType(cols(1), DataGridComboBoxColumn)
        Ui.ClickCell(m_grid, 1, 1)
        Dim cbo As ComboBox = colCombo.ColumnComboBox
        Assert.IsTrue(cbo.Visible)
        Assert.AreEqual("kg", cbo.Text)
        ' Opens the list with its arrow and picks its third item, then leaves the cell.
        Ui.Click(cbo, New Point(cbo.Width - 5, cbo.Height \ 2))
        Ui.Click(cbo, New Point(10, cbo.Height + cbo.ItemHeight * 5 \ 2))
        Ui.ClickCell(m_grid, 1, 0)
        Assert.AreEqual("box", m_dt.Rows(1)("Unit"))
        Assert.IsFalse(colCombo.ColumnComboBox.Visible)
    End Sub

    <Test> Public Sub ButtonColumnRaisesClickForItsCellsOnly()
        Dim colButton As New DataGridButtonColumn.ButtonColumn With {.MappingName = "Unit", .HeaderText = "Unit", .Width = 80, .BackColor = Color.Orange}
        Dim grid As DataGrid = PlainGrid(New DataGridTextBoxColumn With {.MappingName = "Code", .HeaderText = "Code", .Width = 80}, colButton)
        Dim lstClicks As New List(Of Point)
        AddHandler colButton.Click, Sub(s, e) lstClicks.Add(New Point(e.Row, e.Column))

        Ui.ClickCell(grid, 2, 1)
        Ui.ClickCell(grid, 1, 0)
        Dim rectHeader As Rectangle = grid.GetCellBounds(0, 1)
        Ui.Click(grid, New Point(rectHeader.X + 5, rectHeader.Y - 5))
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
        Dim grid As New MyDataGrid With {.Width = 400, .Height = 200, .Top = 310, .DataSource = m_dt}
        m_frm.Controls.Add(grid)
        Dim intPressed As Integer = 0
        AddHandler grid.EnterPressed, Sub() intPressed += 1
        Ui.ClickCell(grid, 1, 0)
        Ui.Type("{ENTER}", "{TAB}")
        Assert.AreEqual(1, intPressed)

        ' Other command keys still reach the form's menu shortcuts.
        Dim intRefreshed As Integer = 0
        Dim mnuRefresh As New MenuItem("Refresh", Sub(s, e) intRefreshed += 1, Shortcut.F5)
        m_frm.Menu = New MainMenu(New MenuItem() {New MenuItem("View", New MenuItem() {mnuRefresh})})
        Ui.ClickCell(grid, 1, 0)
        Ui.Key(grid, "F5")
        Assert.AreEqual(1, intRefreshed)
    End Sub
End Class
