Public Class EnhancedDataGridColumnTests
    Private m_frm As Form
    Private m_grid As EnhancedDataGrid

    <SetUp> Public Sub SetUp()
        m_grid = New EnhancedDataGrid With {.Width = 600, .Height = 300}
        m_frm = Ui.Host(m_grid)
    End Sub

    <TearDown> Public Sub TearDown()
        m_frm.Close()
    End Sub

    Private Shared Function MakeTable() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("Sold", GetType(DateTime))
        dt.Columns.Add("Paid", GetType(Boolean))
        dt.Columns.Add("Status", GetType(String))
        dt.Rows.Add("A", 1234.5D, New DateTime(2024, 3, 5), False, "Open")
        dt.Rows.Add("B", 2D, New DateTime(2024, 3, 6), True, "Closed")
        Return dt
    End Function

    <Test> Public Sub CreateAutoColumnMakesBooleanTextDateAndLookupColumns()
        Dim dt As DataTable = MakeTable()
        dt.TableName = "Sales"
        Dim dtStatus As New DataTable("Status")
        dtStatus.Columns.Add("Value", GetType(String))
        dtStatus.Columns.Add("Text", GetType(String))
        dtStatus.Rows.Add("Open", "Open order")
        ' A lookup named after the filled Decimal column leaves that column's type as it is.
        Dim dtPrice As New DataTable("Price")
        dtPrice.Columns.Add("Value", GetType(Decimal))
        dtPrice.Columns.Add("Text", GetType(String))
        m_grid.DataSource = dt
        m_grid.CreateAutoColumn(dtPrice, dtStatus)
        Assert.AreEqual(GetType(Decimal), dt.Columns("Price").DataType)

        Dim cols As GridColumnStylesCollection = m_grid.TableStyles("Sales").GridColumnStyles
        Assert.AreEqual(5, cols.Count)
        Assert.IsInstanceOf(Of DataGridBoolColumn)(cols("Paid"))
        Assert.IsInstanceOf(Of DataGridTextBoxColumn)(cols("Code"))
        Assert.IsTrue(CType(cols("Sold"), DataGridTextBoxColumn).TextBox.Controls.Contains(m_grid.DateTimePicker))
        Assert.IsTrue(CType(cols("Status"), DataGridTextBoxColumn).TextBox.Controls.Contains(m_grid.ComboBox))
        Assert.AreSame(dtStatus, m_grid.ComboBox.DataSource)
        Assert.AreEqual("Text", m_grid.ComboBox.DisplayMember)

        ' Made again over another lookup, the combo's new selection writes into no cell.
        m_grid.TableStyles.Clear()
        m_grid.CreateAutoColumn(dtPrice, dtStatus.Copy())
        Assert.AreEqual("A", dt.Rows(0)("Code"))
    End Sub

    ''' <summary>Right-clicks a column's header and, once its menu is open, presses the keys (X keysym names) in it.</summary>
    Private Sub ColumnMenu(ByVal intColumn As Integer, ByVal ParamArray keys() As String)
        Dim rect As Rectangle = m_grid.GetCellBounds(0, intColumn)
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 tmr.Stop()
                                 For Each strKey As String In keys
                                     Ui.Key(m_grid, strKey)
                                 Next
                             End Sub
        tmr.Start()
        Ui.Click(m_grid, New Point(rect.X + 20, rect.Y - 8), 3)
        tmr.Dispose()
    End Sub

    <Test> Public Sub ColumnStylesAreFormattedHiddenAndUnhidden()
        Dim dt As DataTable = MakeTable()
        dt.TableName = "Items"
        m_grid.DataSource = dt
        m_grid.NumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Three
        Dim lstStyles As New ArrayList From {
            m_grid.DataGridColumnStyle("Code", "Code", 150),
            m_grid.DataGridColumnStyle("Price", "Price", 150),
            m_grid.DataGridColumnStyle("Sold", "Sold", 150),
            m_grid.DataGridColumnStyle("Paid", "Paid", 60, FieldType:=EnhancedDataGrid.GridFieldType.grdBoolean),
            m_grid.DataGridColumnStyle("Status", "Status", 90, FieldType:=EnhancedDataGrid.GridFieldType.grdComboBox, objCombo:=New Object() {"Open", "Closed"})}
        m_grid.ApplyColumnStyleSetting(lstStyles)

        Dim cols As GridColumnStylesCollection = m_grid.TableStyles("Items").GridColumnStyles
        ' The grid shows the named table through the style: its widths, and its format in the cell clicked.
        Assert.AreEqual(150, m_grid.GetCellBounds(0, 1).Width)
        Ui.ClickCell(m_grid, 0, 1)
        Assert.AreEqual(1234.5.ToString("#,####0.000"), m_grid.Controls.OfType(Of DataGridTextBox)().Single(Function(t) t.Visible).Text)
        Assert.AreEqual("#,####0.000", CType(cols(1), FormattableTextBoxColumn).Format)
        Assert.AreEqual("Price|", cols(1).HeaderText)
        Assert.AreEqual(HorizontalAlignment.Right, cols(1).Alignment)
        Assert.AreEqual("dd-MMM-yyyy", CType(cols(2), FormattableTextBoxColumn).Format)
        Assert.AreEqual(75, cols(2).Width)
        Assert.IsInstanceOf(Of ClickableBooleanColumn)(cols(3))
        Assert.AreEqual(2, CType(cols(4), DataGridComboBoxColumn).ColumnComboBox.Items.Count)
        Assert.AreEqual(Color.Gainsboro, m_grid.TableStyles(0).AlternatingBackColor)

        ColumnMenu(0, "Down", "Return")
        Assert.AreEqual(0, cols(0).Width)
        Assert.AreEqual("", cols(0).HeaderText)
        Dim mnuUnhide As MenuItem = CType(Member(m_grid, "cmnMnuItmUnhide"), MenuItem)
        Assert.IsTrue(mnuUnhide.Enabled)
        Assert.AreEqual(New String() {"ALL", "-", "Code"}, mnuUnhide.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray())
        ColumnMenu(1, "Down", "Down", "Right", "Down", "Return")
        Assert.AreEqual(150, cols(0).Width)
        Assert.AreEqual("Code", cols(0).HeaderText)
        Assert.IsFalse(mnuUnhide.Enabled)

        ColumnMenu(1, "Down", "Return")
        ColumnMenu(2, "Down", "Return")
        ColumnMenu(0, "Down", "Down", "Right", "Return")
        Assert.AreEqual(150, cols(1).Width)
        Assert.AreEqual(75, cols(2).Width)

        m_grid.AutoAdjustColumnWidth = True
        m_grid.Width = 1200
        Assert.AreEqual(300, cols(0).Width)
    End Sub

    <Test> Public Sub SingleClickTogglesBooleanCell()
        Dim dt As DataTable = MakeTable()
        m_grid.SingleClickForBooleanColumn = True
        m_grid.DataSource = dt
        m_grid.AllowDelete = True
        m_grid.ApplyColumnStyleSetting(New ArrayList From {
            m_grid.DataGridColumnStyle("Code", "Code", 100, IsReadOnly:=False),
            m_grid.DataGridColumnStyle("Paid", "Paid", 60, IsReadOnly:=False, FieldType:=EnhancedDataGrid.GridFieldType.grdBoolean)})
        Dim rect As Rectangle = m_grid.GetCellBounds(1, 1)
        Ui.Click(m_grid, New Point(rect.X + rect.Width \ 2, rect.Y + rect.Height \ 2))
        Assert.IsFalse(CBool(dt.Rows(1)("Paid")))
    End Sub

    <Test> Public Sub RowColorPaintsRowsWhenAutoRowColorIsOff()
        Dim dt As DataTable = MakeTable()
        m_grid.AutoRowColor = False
        m_grid.DataSource = dt
        m_grid.ApplyColumnStyleSetting(New ArrayList From {m_grid.DataGridColumnStyle("Code", "Code", 100)})
        m_grid.RowColor(1) = Color.Red
        Assert.AreEqual(Color.Red, m_grid(1))
        Ui.Pump()
        Dim rect As Rectangle = m_grid.GetCellBounds(1, 0)
        Using bmp As New Bitmap(m_grid.Width, m_grid.Height)
            m_grid.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            Assert.AreEqual(Color.Red.ToArgb(), bmp.GetPixel(rect.Right - 3, rect.Bottom - 3).ToArgb())
            Assert.AreNotEqual(Color.Red.ToArgb(), bmp.GetPixel(rect.Right - 3, m_grid.GetCellBounds(0, 0).Bottom - 3).ToArgb())
        End Using
    End Sub
End Class
