Imports System.Reflection

Public Class InsideGridTests
    Private m_frm As Form

    <TearDown> Public Sub TearDown()
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            frm.Close()
        Next
    End Sub

    Private Shared Function Lookup(ByVal ParamArray strNames() As String) As DataTable
        Dim dt As New DataTable()
        For Each strName As String In strNames
            dt.Columns.Add(strName, GetType(String))
        Next
        Return dt
    End Function

    <Test> Public Sub EnhancedDataGridDropDownTableColumnPutsThePickInTheCell()
        Dim dt As DataTable = Lookup("Code", "Unit")
        dt.Rows.Add("A", "")
        dt.Rows.Add("B", "")
        Dim dtUnits As DataTable = Lookup("ID", "Description")
        dtUnits.Rows.Add("KG", "Kilogram")
        dtUnits.Rows.Add("PCS", "Pieces")
        Dim grid As New EnhancedDataGrid With {.Width = 500, .Height = 200, .AllowDelete = True}
        m_frm = Ui.Host(grid)
        grid.DataSource = dt
        Dim colUnit As DataGridColumnStyle = grid.DataGridColumnStyle("Unit", "Unit", 120, IsReadOnly:=False, FieldType:=EnhancedDataGrid.GridFieldType.grdDropDownTable, dtDropDownTable:=dtUnits)
        grid.ApplyColumnStyleSetting(New ArrayList From {grid.DataGridColumnStyle("Code", "Code", 80), colUnit})
        Dim ddtb As DropDownTableButton = CType(CType(colUnit, DataGridTextBoxColumn).TextBox.Controls(0), DropDownTableButton)
        Ui.ClickCell(grid, 1, 1)

        Ui.Click(ddtb)
        Dim frmPopup As Form = CType(Member(ddtb, "m_objfrmDataGrid"), Form)
        Assert.IsTrue(frmPopup.Visible)
        Ui.Activate(frmPopup)
        Ui.ClickCell(CType(Member(frmPopup, "dg"), DataGrid), 1, 0)
        Ui.Type("{ENTER}")
        Assert.IsFalse(frmPopup.Visible)
        Ui.Activate(m_frm)
        Ui.ClickCell(grid, 0, 0)
        Assert.AreEqual("PCS", dt.Rows(1)("Unit"))
    End Sub

    <Test> Public Sub TableStyleEmptyWhenLoadLoadsTheSchemaOnEveryClick()
        Dim cn As New SqlClient.SqlConnection("Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("GARVOVAN_SQL_PORT") & ";Initial Catalog=InsideGrid" & Guid.NewGuid().ToString("N").Substring(0, 8) & ";User ID=sa;Password=x")
        cn.Open()
        Call New SqlClient.SqlCommand("CREATE TABLE Part (ID nvarchar(10), Description nvarchar(50)); INSERT INTO Part VALUES ('P1', 'Pin')", cn).ExecuteNonQuery()
        Dim dt As DataTable = Lookup("Item", "Note")
        dt.Rows.Add("", "")
        Dim grid As New EnhancedDataGrid2 With {.Width = 500, .Height = 200}
        m_frm = Ui.Host(grid)
        grid.DataSource = New DataView(dt)
        Dim style As New EnhancedDataGridTableStyle With {.MappingName = dt.TableName}
        style.AddColumnStyle("Item", "Item", 120, colType:=EnhancedDataGridTableStyle.enumType.grdDropDown)
        style.AddColumnStyle("Note", "Note", 120)
        grid.AddTableStyle(style)
        Dim colItem As EnhancedDataGridTextColumn = CType(style.GridColumnStyles(0), EnhancedDataGridTextColumn)
        colItem.EmptyWhenLoad = True
        colItem.DataObject = New SqlClient.SqlCommand("SELECT ID, Description FROM Part", cn)
        For intClick As Integer = 1 To 2
            Ui.ClickCell(grid, 0, 1)
            Ui.ClickCell(grid, 0, 0)
            Ui.Click(colItem.TextBox.Controls(0))
            Dim frmGrid As frmDataGrid = Application.OpenForms.OfType(Of frmDataGrid)().Single()
            Dim dtLoaded As DataTable = CType(CType(Member(frmGrid, "dg"), DataGrid).DataSource, DataTable)
            Assert.AreEqual(2, dtLoaded.Columns.Count)
            Assert.AreEqual(0, dtLoaded.Rows.Count)
            frmGrid.Close()
            Ui.Activate(m_frm)
        Next
        Assert.AreEqual("SELECT ID, Description FROM Part", colItem.DataObject.CommandText)
        cn.Close()
    End Sub

    <Test> Public Sub TableStyleDropDownColumnsRaiseOnSelectAndFillTheCell()
        Dim dt As DataTable = Lookup("Item", "Group")
        dt.Rows.Add("", "")
        Dim dv As New DataView(dt)
        Dim grid As New EnhancedDataGrid2 With {.Width = 500, .Height = 200}
        m_frm = Ui.Host(grid)
        grid.DataSource = dv
        Dim style As New EnhancedDataGridTableStyle With {.MappingName = dt.TableName}
        style.AddColumnStyle("Item", "Item", 120, colType:=EnhancedDataGridTableStyle.enumType.grdDropDown)
        style.AddColumnStyle("Group", "Group", 120, colType:=EnhancedDataGridTableStyle.enumType.grdDropDownTree)
        grid.AddTableStyle(style)
        Dim colItem As EnhancedDataGridTextColumn = CType(style.GridColumnStyles(0), EnhancedDataGridTextColumn)
        Dim colGroup As EnhancedDataGridTextColumn = CType(style.GridColumnStyles(1), EnhancedDataGridTextColumn)
        Dim lstEvents As New List(Of String)
        AddHandler colItem.BeforeClick, Sub(col)
                                            Dim dtItems As DataTable = Lookup("ID", "Description")
                                            dtItems.Rows.Add("BOLT", "Bolt")
                                            dtItems.Rows.Add("NUT", "Nut")
                                            col.DataSource = dtItems
                                        End Sub
        AddHandler colItem.OnSelect, Sub(col, e) lstEvents.Add("OnSelect " & e.DataRow("ID").ToString())
        AddHandler colGroup.BeforeClick, Sub(col)
                                             Dim dtGroups As DataTable = Lookup("strID", "strDescription", "strDimensionID")
                                             dtGroups.Rows.Add("ALL", "All", "")
                                             dtGroups.Rows.Add("HW", "Hardware", "ALL")
                                             col.DataSource = dtGroups
                                         End Sub
        AddHandler colGroup.OnSelectTree, Sub(col, e) lstEvents.Add("OnSelectTree " & e.Data.strID)

        Ui.ClickCell(grid, 0, 1)
        Ui.ClickCell(grid, 0, 0)
        Dim btnItem As MyButton = CType(colItem.TextBox.Controls(0), MyButton)
        Ui.Click(btnItem)
        Dim frmGrid As frmDataGrid = Application.OpenForms.OfType(Of frmDataGrid)().Single()
        ' 400 x 222, the width scaled as the form scales to the host's font.
        Assert.AreEqual(222, frmGrid.Height)
        Assert.GreaterOrEqual(frmGrid.Width, 400)
        Ui.Activate(frmGrid)
        Ui.ClickCell(CType(Member(frmGrid, "dg"), DataGrid), 1, 0)
        Ui.Type(" ")
        Assert.AreEqual("NUT", dv(0)("Item"))

        Ui.Activate(m_frm)
        Ui.ClickCell(grid, 0, 1)
        Ui.Click(colGroup.TextBox.Controls(0))
        Dim frmTree As frmTreeView = Application.OpenForms.OfType(Of frmTreeView)().Single()
        Dim trv As TreeView = CType(Member(frmTree, "trvMain"), TreeView)
        Ui.Activate(frmTree)
        trv.Nodes(0).Expand()
        Ui.ClickNode(trv.Nodes(0).Nodes(0))
        Ui.Type("{ENTER}")
        Assert.AreEqual("HW", dv(0)("Group"))
        Assert.AreEqual(New String() {"OnSelect NUT", "OnSelectTree HW"}, lstEvents.ToArray())
    End Sub
End Class
