Imports System.Data.SqlClient
Imports System.Reflection

Public Class DropDownTableButtonTests
    ''' <summary>The main form that Go To Main opens, named by its full type name.</summary>
    Public Class frmMainStub
        Inherits Form
        Public strFormAssemblyName As String
    End Class

    Private m_frm As Form
    Private m_txt As EnhancedTextBox
    Private m_ddtb As DropDownTableButton
    Private m_dt As DataTable
    Private m_lstEvents As List(Of String)
    Private m_bolSourceOnClick As Boolean

    <SetUp> Public Sub SetUp()
        m_dt = New DataTable("Items")
        m_dt.Columns.Add("ID", GetType(String))
        m_dt.Columns.Add("Description", GetType(String))
        m_dt.Columns.Add("Price", GetType(Decimal))
        m_dt.Columns.Add("Created", GetType(DateTime))
        m_dt.Rows.Add("A1", "Apple", 2.5D, New DateTime(2024, 3, 5))
        m_dt.Rows.Add("B2", "Banana", 1.25D, New DateTime(2024, 3, 6))
        m_dt.Rows.Add("A3", "Apricot", 2.5D, New DateTime(2024, 3, 5))
        m_txt = New EnhancedTextBox With {.Location = New Point(10, 10)}
        m_ddtb = New DropDownTableButton With {.Location = New Point(120, 10)}
        m_frm = Ui.Host(m_txt, m_ddtb)
        m_lstEvents = New List(Of String)
        m_bolSourceOnClick = True
        m_ddtb.Maximized = False
        m_ddtb.RelatedControl = m_txt
        AddHandler m_ddtb.BeforeClick, Sub(s, e)
                                           m_lstEvents.Add("BeforeClick")
                                           If s.Type = DropDownTableButton.enumDropDownType.GridView And m_bolSourceOnClick Then s.DataSource = m_dt
                                       End Sub
        AddHandler m_ddtb.ClickOnEmpty, Sub(s) m_lstEvents.Add("ClickOnEmpty")
    End Sub

    <TearDown> Public Sub TearDown()
        For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            frm.Close()
        Next
    End Sub

    Private ReadOnly Property Popup() As Form
        Get
            Return CType(Member(m_ddtb, "m_objfrmDataGrid"), Form)
        End Get
    End Property

    Private ReadOnly Property Grid() As MyDataGrid
        Get
            Return CType(Member(Popup, "dg"), MyDataGrid)
        End Get
    End Property

    Private Function PopupControl(Of T)(ByVal strName As String) As T
        Return CType(Member(Popup, strName), T)
    End Function

    ''' <summary>Clicks the drop-down button; the pop-up it opens becomes the active window.</summary>
    Private Sub ClickButton()
        Ui.Click(m_ddtb)
        For Each frm As Form In New Form() {Popup, CType(Member(m_ddtb, "m_objfrmTreeView"), Form)}
            If frm.Visible Then Ui.Activate(frm)
        Next
    End Sub

    <Test> Public Sub ClickOrF4OpensTheGridUnderTheBoxAndASecondCloses()
        ClickButton()
        Assert.AreEqual(New String() {"BeforeClick"}, m_lstEvents.ToArray())
        Assert.IsTrue(Popup.Visible)
        Dim ptBox As Point = m_txt.PointToScreen(New Point())
        Assert.AreEqual(New Point(ptBox.X - 2, ptBox.Y + m_txt.Height - 2), Popup.Location)
        Dim cols As GridColumnStylesCollection = Grid.TableStyles(0).GridColumnStyles
        Assert.AreEqual(New String() {"ID", "Description"}, cols.Cast(Of DataGridColumnStyle)().Select(Function(c) c.HeaderText).ToArray())
        Assert.AreEqual(200, cols(1).Width)
        ClickButton()
        Assert.IsFalse(Popup.Visible)

        Ui.Activate(m_frm)
        Ui.InLoop(Sub() m_txt.Focus())
        Ui.Key(m_txt, "F4")
        Assert.IsTrue(Popup.Visible)

        ' A date picker as the related control opens the grid as well.
        ClickButton()
        Dim dtp As New EnhancedDateTimePicker With {.Location = New Point(10, 40)}
        m_frm.Controls.Add(dtp)
        m_ddtb.RelatedControl = dtp
        ClickButton()
        Assert.IsTrue(Popup.Visible)
    End Sub

    <Test> Public Sub FiltersByTheChosenColumnAndCountsRecords()
        m_ddtb.ColumnName = "Code,Name,Price,Date"
        m_ddtb.ColumnSize = "60,150,80,90"
        ClickButton()
        Dim cols As GridColumnStylesCollection = Grid.TableStyles(0).GridColumnStyles
        Assert.AreEqual("Price|", cols(2).HeaderText)
        Assert.AreEqual(150, cols(1).Width)
        Dim cmbFilterBy As ComboBox = PopupControl(Of ComboBox)("cmbFilterBy")
        Dim txtFilter As TextBox = PopupControl(Of TextBox)("txtFilter")
        Dim lblRecord As Label = PopupControl(Of Label)("lblRecord")
        Assert.AreEqual(2, cmbFilterBy.SelectedIndex)

        cmbFilterBy.SelectedIndex = 1
        txtFilter.Text = "ap"
        Assert.AreEqual("[Description] LIKE 'ap%'", m_dt.DefaultView.RowFilter)
        Assert.AreEqual(2, m_dt.DefaultView.Count)
        StringAssert.StartsWith("2", lblRecord.Text)
        PopupControl(Of CheckBox)("chkIncrement").Checked = False
        txtFilter.Text = "an"
        Assert.AreEqual(1, m_dt.DefaultView.Count)

        cmbFilterBy.SelectedIndex = 2
        txtFilter.Text = "2.5"
        Assert.AreEqual("[Price] = 2.5", m_dt.DefaultView.RowFilter)
        Assert.AreEqual(2, m_dt.DefaultView.Count)

        cmbFilterBy.SelectedIndex = 3
        PopupControl(Of DateTimePicker)("dtpFilter").Value = New DateTime(2024, 3, 6)
        PopupControl(Of Button)("btnFilter").PerformClick()
        Assert.AreEqual(1, m_dt.DefaultView.Count)
        Assert.AreEqual("B2", m_dt.DefaultView(0)("ID"))
    End Sub

    <Test> Public Sub TextInTheBoxFiltersOrSelectsItsRow()
        m_txt.Text = "a*"
        ClickButton()
        Assert.AreEqual("[ID] LIKE 'a*'", m_dt.DefaultView.RowFilter)
        Assert.AreEqual(2, m_dt.DefaultView.Count)
        ClickButton()

        m_txt.Text = "b2"
        ClickButton()
        Assert.AreEqual("", m_dt.DefaultView.RowFilter)
        Assert.AreEqual(1, Grid.CurrentCell.RowNumber)
        ClickButton()

        m_txt.Text = "a'*"
        ClickButton()
        Assert.AreEqual("[ID] LIKE 'a''*'", m_dt.DefaultView.RowFilter)
        Assert.AreEqual(0, m_dt.DefaultView.Count)
    End Sub

    <Test> Public Sub PickingARowRaisesOnSelectedAndFillsTheBox()
        Dim bolCancel As Boolean = True
        Dim lstPicked As New List(Of Object)
        AddHandler m_ddtb.OnSelected, Sub(s, e)
                                          lstPicked.Add(e.DataRow("ID"))
                                          e.Cancel = bolCancel
                                      End Sub
        m_ddtb.ReturnColumnIndex = 1
        ClickButton()
        Ui.ClickCell(Grid, 1, 1)
        Ui.Type(" ")
        Assert.AreEqual("", m_txt.Text)
        Assert.IsFalse(Popup.Visible)

        bolCancel = False
        ClickButton()
        Ui.ClickCell(Grid, 2, 1)
        Ui.Type("{ENTER}")
        Assert.AreEqual("Apricot", m_txt.Text)
        Assert.AreEqual(New Object() {"B2", "A3"}, lstPicked.ToArray())
    End Sub

    <Test> Public Sub RowsFoundAfterASearchThatFoundNothingCanBePicked(<Values(True, False)> ByVal bolSourceOnClick As Boolean)
        m_bolSourceOnClick = bolSourceOnClick
        m_ddtb.DataSource = m_dt
        ClickButton()
        Ui.Click(PopupControl(Of CheckBox)("chkIncrement"))
        Ui.Click(PopupControl(Of TextBox)("txtFilter"))
        Ui.Type("zz", "{BACKSPACE 2}", "ap")
        Assert.AreEqual(2, Grid.VisibleRowCount)
        Ui.ClickCell(Grid, 1, 1)
        Ui.Type("{ENTER}")
        Assert.AreEqual("A3", m_txt.Text)

        ' Closed while nothing matches, then opened again.
        ClickButton()
        Ui.Click(PopupControl(Of TextBox)("txtFilter"))
        Ui.Type("zz")
        ClickButton()
        ClickButton()
        Ui.ClickCell(Grid, 1, 1)
        Ui.Type("{ENTER}")
        Assert.AreEqual("B2", m_txt.Text)
    End Sub

    <Test> Public Sub KeyboardChoiceReturnsTheRowTheUserIsOn()
        m_ddtb.ColumnName = "ID,Description,Price"
        m_ddtb.ColumnSize = "60,150,80"
        m_ddtb.NumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Two
        ClickButton()
        Assert.AreEqual("3" & ControlChars.NewLine & "records", PopupControl(Of Label)("lblRecord").Text)
        ' The named table is shown through the pop-up's style: its widths, headers and number format.
        Assert.AreEqual(150, Grid.GetCellBounds(2, 1).Width)
        Assert.AreEqual("Price|", Grid.TableStyles("Items").GridColumnStyles(2).HeaderText)
        Ui.ClickCell(Grid, 2, 2)
        Assert.AreEqual(2.5.ToString("#,####0.00"), Grid.Controls.OfType(Of DataGridTextBox)().Single(Function(t) t.Visible).Text)
        Ui.Type("{ENTER}")
        Assert.AreEqual("A3", m_txt.Text)

    End Sub

    <Test> Public Sub EmptyWhenLoadQueriesTheServer()
        Dim cn As New SqlConnection("Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("GARVOVAN_SQL_PORT") & ";Initial Catalog=DropDown" & Guid.NewGuid().ToString("N").Substring(0, 8) & ";User ID=sa;Password=x")
        cn.Open()
        Call New SqlCommand("CREATE TABLE Fruit (ID nvarchar(10), Description nvarchar(50)); INSERT INTO Fruit VALUES ('A1', 'Apple'); INSERT INTO Fruit VALUES ('B2', 'Banana'); INSERT INTO Fruit VALUES ('A3', 'Apricot')", cn).ExecuteNonQuery()
        m_ddtb.EmptyWhenLoad = True
        ' The host supplies the command on each ClickOnEmpty, since a search rewrites its text.
        AddHandler m_ddtb.ClickOnEmpty, Sub(s) s.DataObject = New SqlCommand("SELECT ID, Description FROM Fruit ORDER BY Description", cn)
        ClickButton()
        Assert.AreEqual(New String() {"ClickOnEmpty"}, m_lstEvents.ToArray())
        Dim dtLoaded As DataTable = CType(m_ddtb.DataSource, DataTable)
        Assert.AreEqual(2, dtLoaded.Columns.Count)
        Assert.AreEqual(0, dtLoaded.Rows.Count)

        Ui.Click(PopupControl(Of TextBox)("txtFilter"))
        Ui.Type("ap", "{ENTER}")
        Assert.AreEqual(2, CType(m_ddtb.DataSource, DataTable).Rows.Count)
        ' A double click picks the row.
        Ui.ClickCell(Grid, 1, 1)
        Ui.ClickCell(Grid, 1, 1)
        Assert.AreEqual("A3", m_txt.Text)

        ' Tables of one row, loaded after the second row was picked or chosen, take clicks.
        Dim lstThrown As New List(Of Exception)
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(s, e) lstThrown.Add(e.Exception)
        AddHandler Application.ThreadException, handler
        Try
            m_txt.Text = "B2"
            ClickButton()
            Assert.AreEqual(1, CType(m_ddtb.DataSource, DataTable).Rows.Count)
            StringAssert.EndsWith("WHERE ID = @RelatedValue ORDER BY Description", m_ddtb.DataObject.CommandText)
            Ui.ClickCell(Grid, 0, 1)
            Ui.Type("{ENTER}")
            Assert.AreEqual("B2", m_txt.Text)

            ClickButton()
            Ui.Click(PopupControl(Of TextBox)("txtFilter"))
            Ui.Type("ap", "{ENTER}")
            Ui.ClickCell(Grid, 1, 1)
            Ui.Click(PopupControl(Of TextBox)("txtFilter"))
            Ui.Type("apr", "{ENTER}")
            Ui.ClickCell(Grid, 0, 1)
        Finally
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.IsEmpty(lstThrown)
        cn.Close()
    End Sub

    <Test> Public Sub TreeViewBuildsFindsAndPicksNodes()
        Dim dtTree As New DataTable()
        dtTree.Columns.Add("Code", GetType(String))
        dtTree.Columns.Add("Name", GetType(String))
        dtTree.Columns.Add("ParentCode", GetType(String))
        dtTree.Rows.Add("ROOT", "All", "")
        dtTree.Rows.Add("FRU", "Fruit", "ROOT")
        dtTree.Rows.Add("APL", "Apple", "FRU")
        dtTree.Rows.Add("VEG", "Vegetable", "ROOT")
        dtTree.Rows.Add("APR", "Apricot", "FRU")
        m_ddtb.Type = DropDownTableButton.enumDropDownType.TreeView
        m_ddtb.FieldsMappingName = New String() {"Code", "Name", "ParentCode"}
        m_ddtb.DataSource = dtTree
        Dim lstPicked As New List(Of String)
        Dim bolCancel As Boolean = False
        AddHandler m_ddtb.OnSelectedTree, Sub(s, e)
                                              lstPicked.Add(e.Data.strDescription)
                                              e.Cancel = bolCancel
                                          End Sub
        m_txt.Text = "FRU"
        ClickButton()

        Dim frmTree As Form = CType(Member(m_ddtb, "m_objfrmTreeView"), Form)
        Dim trv As TreeView = CType(Member(frmTree, "trvMain"), TreeView)
        Assert.IsTrue(frmTree.Visible)
        Assert.AreEqual(1, trv.Nodes.Count)
        Assert.AreEqual("ROOT - All", trv.Nodes(0).Text)
        Assert.AreEqual("FRU - Fruit", trv.SelectedNode.Text)

        Ui.Click(CType(Member(frmTree, "btnExpandAll"), Button))
        Assert.IsTrue(trv.Nodes(0).Nodes(0).IsExpanded)
        Ui.Click(CType(Member(frmTree, "btnCollapseAll"), Button))
        Assert.IsFalse(trv.Nodes(0).IsExpanded)

        Ui.Click(CType(Member(frmTree, "txtKeyWord"), TextBox))
        Ui.Type("ap")
        Dim btnNext As Button = CType(Member(frmTree, "btnNext"), Button)
        Dim lstFound As New List(Of String)
        For i As Integer = 1 To 3
            Ui.Click(btnNext)
            lstFound.Add(trv.SelectedNode.Text)
        Next
        Assert.AreEqual(New String() {"APL - Apple", "APR - Apricot", "APL - Apple"}, lstFound.ToArray())

        Ui.ClickNode(trv.SelectedNode)
        Ui.Type("{ENTER}")
        Assert.AreEqual("APL", m_txt.Text)
        Assert.AreEqual(New String() {"Apple"}, lstPicked.ToArray())
        Assert.IsFalse(frmTree.Visible)

        ' A handler that cancels the pick leaves the box as it was.
        bolCancel = True
        ClickButton()
        Ui.ClickNode(trv.Nodes(0))
        Ui.Type("{ENTER}")
        Assert.AreEqual("APL", m_txt.Text)
        Assert.AreEqual(New String() {"Apple", "All"}, lstPicked.ToArray())
    End Sub

    <Test> Public Sub TreeViewEmptyWhenLoadRunsTheSchemaOnlyQuery()
        Dim cn As New SqlConnection("Data Source=127.0.0.1," & Environment.GetEnvironmentVariable("GARVOVAN_SQL_PORT") & ";Initial Catalog=DropDownTree;User ID=sa;Password=x")
        cn.Open()
        Call New SqlCommand("CREATE TABLE IF NOT EXISTS Dim (strID nvarchar(10), strDescription nvarchar(50), strDimensionID nvarchar(10)); INSERT INTO Dim VALUES ('ALL', 'All', '')", cn).ExecuteNonQuery()
        m_ddtb.Type = DropDownTableButton.enumDropDownType.TreeView
        m_ddtb.EmptyWhenLoad = True
        m_ddtb.DataObject = New SqlCommand("SELECT strID, strDescription, strDimensionID FROM Dim", cn)
        ClickButton()
        Assert.AreEqual(New String() {"ClickOnEmpty"}, m_lstEvents.ToArray())
        Dim frmTree As Form = CType(Member(m_ddtb, "m_objfrmTreeView"), Form)
        Assert.IsTrue(frmTree.Visible)
        Assert.AreEqual(0, CType(Member(frmTree, "trvMain"), TreeView).Nodes.Count)
        Assert.AreEqual(3, CType(m_ddtb.DataSource, DataTable).Columns.Count)
        Assert.AreEqual(0, CType(m_ddtb.DataSource, DataTable).Rows.Count)
        ' The command keeps its own text for the next click.
        Assert.AreEqual("SELECT strID, strDescription, strDimensionID FROM Dim", m_ddtb.DataObject.CommandText)
        cn.Close()
    End Sub

    <Test> Public Sub GoToMainOpensTheMainFormInBothPopups()
        Dim frmParent As New Form With {.IsMdiContainer = True}
        frmParent.Show()
        m_ddtb.MainForm = GetType(frmMainStub).FullName
        m_ddtb.ParentForm = frmParent
        ClickButton()
        PopupControl(Of MenuItem)("cmnMnuGoTo").PerformClick()
        Assert.IsFalse(Popup.Visible)
        Dim frmTree As Form = CType(Member(m_ddtb, "m_objfrmTreeView"), Form)
        CType(Member(frmTree, "cmnMnuItmGoToMainTable"), MenuItem).PerformClick()
        Dim children() As Form = frmParent.MdiChildren
        Assert.AreEqual(2, children.Length)
        Assert.IsTrue(children.All(Function(f) TypeOf f Is frmMainStub AndAlso CType(f, frmMainStub).strFormAssemblyName = GetType(frmMainStub).FullName))
    End Sub
End Class
