Imports System.Reflection

Public Class EnhancedDataGrid2Tests
    Private m_frm As Form
    Private m_grid As EnhancedDataGrid2
    Private m_dt As DataTable
    Private m_dv As DataView
    Private m_style As EnhancedDataGridTableStyle

    <SetUp> Public Sub SetUp()
        m_dt = New DataTable("Lines")
        m_dt.Columns.Add("Item", GetType(String))
        m_dt.Columns.Add("Qty", GetType(Integer))
        m_dt.Columns.Add("Price", GetType(Decimal))
        m_dt.Columns.Add("Due", GetType(DateTime))
        m_dt.Columns.Add("Taxed", GetType(Boolean))
        m_dt.Columns.Add("Unit", GetType(String))
        m_dt.Columns.Add("ID", GetType(Integer)).AutoIncrement = True
        m_dt.Rows.Add("Bolt", 2, 1.5D, New DateTime(2024, 3, 5), True, "pcs")
        m_dt.Rows.Add("Nut", 5, 0.25D, New DateTime(2024, 3, 6), False, "box")
        m_dt.AcceptChanges()
        m_dv = New DataView(m_dt)

        m_grid = New EnhancedDataGrid2 With {.Width = 650, .Height = 300}
        m_frm = Ui.Host(m_grid)
        m_grid.DataSource = m_dv
        m_style = New EnhancedDataGridTableStyle()
        m_style.MappingName = "Lines"
        m_style.AddColumnStyle("Item", "Item", 80, colType:=EnhancedDataGridTableStyle.enumType.grdDropDown)
        m_style.AddColumnStyle("Qty", "Qty ", 50)
        m_style.AddColumnStyle("Price", "Price", 80)
        m_style.AddColumnStyle("Due", "Due", 100, colType:=EnhancedDataGridTableStyle.enumType.grdDate)
        m_style.AddColumnStyle("Taxed", "Taxed", 50, colType:=EnhancedDataGridTableStyle.enumType.grdBoolean)
        m_style.AddColumnStyle("Unit", "Unit", 80, colType:=EnhancedDataGridTableStyle.enumType.grdComboBox)
        m_grid.AddTableStyle(m_style)
        Ui.Pump()
    End Sub

    <TearDown> Public Sub TearDown()
        m_frm.Close()
    End Sub

    Private Function Column(ByVal intIndex As Integer) As EnhancedDataGridTextColumn
        Return CType(m_style.GridColumnStyles(intIndex), EnhancedDataGridTextColumn)
    End Function

    <Test> Public Sub AddTableStyleFormatsColumnsAndAddColumnStyleMakesEachType()
        Assert.AreEqual("#,####0.000", Column(2).Format)
        Assert.AreEqual("Price|", Column(2).HeaderText)
        Assert.AreEqual("Qty|", Column(1).HeaderText)
        Assert.AreEqual(HorizontalAlignment.Right, Column(1).Alignment)
        Assert.AreEqual("dd-MMM-yyyy", Column(3).Format)
        Assert.IsTrue(m_style.RowHeadersVisible)
        Assert.IsInstanceOf(Of DataGridBoolColumn)(m_style.GridColumnStyles(4))
        Assert.IsInstanceOf(Of MyButton)(Column(0).TextBox.Controls(0))
        Assert.AreEqual(CharacterCasing.Upper, Column(0).TextBox.CharacterCasing)
        Assert.IsInstanceOf(Of MyButton)(Column(3).TextBox.Controls(0))
        Assert.IsInstanceOf(Of MyButton)(Column(5).TextBox.Controls(0))
        Assert.AreEqual(0, Column(1).TextBox.Controls.Count)
        Assert.AreSame(Column(2), m_style.GetDataGridColumnStyle("price"))
    End Sub

    <Test> Public Sub ShortcutsAddAndDeleteRowsAndRaiseEvents()
        Dim lstEvents As New List(Of String)
        AddHandler m_grid.RowColumnDeleted, Sub() lstEvents.Add("deleted")
        Dim bolCancel As Boolean = True
        AddHandler m_grid.RowColumnDeleting, Sub(e) e.Cancel = bolCancel

        Ui.ClickCell(m_grid, 0, 1)
        Ui.Type("^n")
        Assert.AreEqual(3, m_dv.Count)
        Assert.IsTrue(m_dv(2).IsNew)
        ' Ctrl+Delete on the pending new row deletes nothing and leaves deletion closed.
        bolCancel = False
        Ui.ClickCell(m_grid, 2, 1)
        Ui.Key(m_grid, "Delete", "Control_L")
        Assert.AreEqual(3, m_dv.Count)
        Assert.IsFalse(m_dv.AllowDelete)
        bolCancel = True
        m_dv(2).CancelEdit()

        Ui.ClickCell(m_grid, 0, 1)
        Ui.Key(m_grid, "Delete", "Control_L")
        Assert.AreEqual(2, m_dt.Rows.Count)
        bolCancel = False
        Ui.Key(m_grid, "Delete", "Control_L")
        Assert.AreEqual(1, m_dt.Rows.Count)
        Assert.AreEqual("Nut", m_dt.Rows(0)("Item"))
        Assert.AreEqual(New String() {"deleted"}, lstEvents.ToArray())
        Assert.IsFalse(m_dv.AllowDelete)

        Ui.Key(m_grid, "Delete")
        Assert.IsFalse(m_dv.AllowDelete)
        ' A click on the row header selects the row; Delete then may delete it.
        Dim rectRow As Rectangle = m_grid.GetCellBounds(0, 0)
        Ui.Click(m_grid, New Point(3, rectRow.Y + 3))
        Ui.Key(m_grid, "Delete")
        Assert.IsTrue(m_dv.AllowDelete)
    End Sub

    <Test> Public Sub DecimalsAreRoundedToTheColumnFormatAndChangesRaised()
        Dim lstEvents As New List(Of String)
        AddHandler m_grid.DataColumnChanging, Sub(t, e) lstEvents.Add("changing " & e.Column.ColumnName)
        AddHandler m_grid.DataColumnChanged, Sub(t, e) lstEvents.Add("changed " & e.Column.ColumnName)
        AddHandler m_grid.RowColumnChanging, Sub(t, e) lstEvents.Add("row " & e.Action.ToString())
        m_grid.CurrentCell = New DataGridCell(0, 2)
        m_dv(0)("Price") = 2.34567D
        Assert.AreEqual(2.346D, m_dt.Rows(0)("Price"))
        m_dv(0).EndEdit()
        CollectionAssert.IsSubsetOf(New String() {"changing Price", "changed Price", "row Change"}, lstEvents)
        m_dv(0)("Price") = DBNull.Value
        Assert.IsTrue(IsDBNull(m_dt.Rows(0)("Price")))

        ' Bound to another view and then cleared, the grid raises each change once, then none.
        m_grid.DataSource = New DataView(m_dt)
        lstEvents.Clear()
        m_dt.Rows(1)("Qty") = 7
        Assert.AreEqual(1, lstEvents.FindAll(Function(s) s = "changing Qty").Count)
        m_grid.DataSource = Nothing
        m_dt.Rows(1)("Qty") = 8
        Assert.AreEqual(1, lstEvents.FindAll(Function(s) s = "changing Qty").Count)
    End Sub

    <Test> Public Sub NumericCellIsEditedInGeneralForm()
        m_dv(0)("Price") = 1234.5D
        m_dv(0).EndEdit()
        m_dv(0).BeginEdit()
        m_grid.CurrentCell = New DataGridCell(0, 2)
        ' Mono's grid sets the editor's text again after giving it the focus, so the focus is
        ' raised here once the text is the formatted one.
        Column(2).TextBox.Text = "1,234.500"
        Ui.Raise(Column(2).TextBox, "OnGotFocus", EventArgs.Empty)
        Assert.AreEqual(1234.5.ToString("G"), Column(2).TextBox.Text)
    End Sub

    <Test> Public Sub ComboAndDateButtonsPutThePickInTheCell()
        AddHandler Column(5).BeforeClick, Sub(col)
                                              Dim dtUnits As New DataTable()
                                              dtUnits.Columns.Add("Unit")
                                              dtUnits.Rows.Add("pcs")
                                              dtUnits.Rows.Add("kg")
                                              col.DataSource = dtUnits
                                          End Sub
        Ui.ClickCell(m_grid, 0, 5)
        Ui.Click(Column(5).TextBox.Controls(0))
        Dim frmCombo As frmDataGridComboBox = Application.OpenForms.OfType(Of frmDataGridComboBox)().Single()
        Dim lstBox As ListBox = CType(Member(frmCombo, "lstBox"), ListBox)
        Ui.Activate(frmCombo)
        Ui.InLoop(Sub() lstBox.Focus())
        Ui.Type("{DOWN}", "{ENTER}")
        Assert.AreEqual("kg", m_dv(0)("Unit"))
        Assert.IsFalse(frmCombo.Visible)
        frmCombo.Close()

        Ui.Activate(m_frm)
        Ui.ClickCell(m_grid, 1, 3)
        Ui.Click(Column(3).TextBox.Controls(0))
        Dim frmDate As frmDataGridDatePicker = Application.OpenForms.OfType(Of frmDataGridDatePicker)().Single()
        Dim mCal As MonthCalendar = CType(Member(frmDate, "mCal"), MonthCalendar)
        Assert.AreEqual(New DateTime(2024, 3, 6), mCal.SelectionStart)
        ' A click on the 7th of March, found where the calendar's hit test names that date.
        Dim ptDay As Point = (From y In Enumerable.Range(0, mCal.Height \ 4) From x In Enumerable.Range(0, mCal.Width \ 4)
                              Let pt = New Point(x * 4, y * 4)
                              Let hit = mCal.HitTest(pt)
                              Where hit.HitArea = MonthCalendar.HitArea.Date AndAlso hit.Time = New DateTime(2024, 3, 7)
                              Select pt).First()
        Ui.Click(mCal, ptDay)
        Assert.AreEqual(New DateTime(2024, 3, 7), m_dv(1)("Due"))
        frmDate.Close()

        ' An empty date cell opens the calendar too.
        m_dt.Rows(0)("Due") = DBNull.Value
        Ui.Activate(m_frm)
        Ui.ClickCell(m_grid, 0, 3)
        Ui.Click(Column(3).TextBox.Controls(0))
        Assert.IsTrue(Application.OpenForms.OfType(Of frmDataGridDatePicker)().Single().Visible)
    End Sub
End Class
