Public Class EnhancedDataGridTests
    Private m_frm As Form
    Private m_grid As EnhancedDataGrid

    <SetUp> Public Sub SetUp()
        m_frm = New Form()
        m_grid = New EnhancedDataGrid()
        m_frm.Controls.Add(m_grid)
        m_frm.Show()
    End Sub

    <TearDown> Public Sub TearDown()
        m_frm.Close()
        m_frm.Dispose()
    End Sub

    Private Shared Function MakeTable(ByVal intRows As Integer) As DataTable
        Dim dt As New DataTable("Items")
        dt.Columns.Add("ID", GetType(Integer))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Active", GetType(Boolean))
        For i As Integer = 0 To intRows - 1
            dt.Rows.Add(i, "Item" & i, i Mod 2 = 0)
        Next
        dt.AcceptChanges()
        Return dt
    End Function

    <Test> Public Sub NavigatesAndEditsBoundTable()
        Dim dt As DataTable = MakeTable(5)
        Dim lstSeen As New List(Of Object)
        AddHandler m_grid.CurrentRowViewChanged, Sub(drv) lstSeen.Add(drv("ID"))
        m_grid.DataSource = dt

        Assert.AreEqual(5, m_grid.GetRecordCount())
        m_grid.GoToLast()
        Assert.AreEqual(4, m_grid.GetCurrentRowView()("ID"))
        m_grid.GoToNext()
        Assert.AreEqual(4, m_grid.CurrentCell.RowNumber)
        m_grid.GoToPrevious()
        Assert.AreEqual("Item3", m_grid.GetCurrentRowView()("Name"))
        m_grid.GoToFirst()
        m_grid.GoToPrevious()
        Assert.AreEqual(0, m_grid.CurrentCell.RowNumber)
        m_grid.GoToN(2)
        Assert.AreEqual(3, m_grid.m_intPosition)
        Assert.AreEqual("Item1", m_grid.GetDataRowView(1)("Name"))
        CollectionAssert.Contains(lstSeen, 2)

        dt.Rows(0)("Name") = "Changed"
        m_grid.DeleteCurrentRowView()
        Assert.AreEqual(4, dt.Rows.Count)
        Assert.AreEqual(0, dt.Select("ID = 2").Length)
        Assert.AreEqual(DataRowState.Modified, dt.Rows(0).RowState)

        dt.DefaultView.RowFilter = "Active = True"
        Assert.AreEqual(2, m_grid.GetRecordCount())
    End Sub

    <Test> Public Sub AddsNewRowThroughCurrentRowView()
        Dim dt As DataTable = MakeTable(2)
        m_grid.DataSource = dt
        m_grid.AddNewToCurrentRowView()
        Dim drv As DataRowView = m_grid.GetCurrentRowView()
        drv("ID") = 9
        drv("Name") = "New"
        drv("Active") = False
        m_grid.EndCurrentRowViewEdit()
        Assert.AreEqual(3, dt.Rows.Count)
        Assert.IsFalse(dt.DefaultView.AllowNew)
    End Sub

    <Test> Public Sub BindsDataViewAndCountsIt()
        Dim dv As New DataView(MakeTable(4), "ID > 0", "ID DESC", DataViewRowState.CurrentRows)
        m_grid.DataSource = dv
        Assert.AreEqual(3, m_grid.GetRecordCount())
        m_grid.GoToFirst()
        Assert.AreEqual(3, m_grid.GetCurrentRowView()("ID"))
        m_grid.AddNewToCurrentRowView()
        m_grid.GetCurrentRowView()("ID") = 9
        m_grid.EndCurrentRowViewEdit()
        Assert.AreEqual(4, m_grid.GetRecordCount())

        ' After rebinding, a deletion raises one change, and the view left behind raises none.
        Dim dvOther As New DataView(MakeTable(2))
        m_grid.DataSource = dvOther
        m_grid.DataSource = dv
        Dim intChanges As Integer = 0
        AddHandler m_grid.CurrentRowViewChanged, Sub(drv) intChanges += 1
        dvOther.Delete(0)
        m_grid.DeleteCurrentRowView()
        Assert.AreEqual(1, intChanges)
    End Sub

    <Test> Public Sub IndexOfFindsValueInLookupTable()
        Dim dtLookup As New DataTable("Status")
        dtLookup.Columns.Add("Code", GetType(Integer))
        dtLookup.Columns.Add("Text", GetType(String))
        dtLookup.Rows.Add(10, "Open")
        dtLookup.Rows.Add(20, "O'Neil")
        m_grid.DataTables.Add(dtLookup)
        Assert.AreEqual(10, m_grid.IndexOf(0, "Open"))
        Assert.Throws(Of Exception)(Sub() m_grid.IndexOf(0, "Closed"))
    End Sub
End Class
