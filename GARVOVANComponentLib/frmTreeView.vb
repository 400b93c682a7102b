' Shows the rows of a DataTable as a tree and writes the chosen row's ID back to a related text
' control. Rows are linked through an ID column, a description column and a parent-ID column. The
' tree is rebuilt on Load and each time the form becomes visible, and the node matching the
' related control's current text is preselected. On activation that text starts a search; the
' matching rows and a cursor are kept so Next steps through them and wraps around. Enter or a left
' double-click raises a selection event whose Cancel flag decides whether the ID is written back.
Imports System.Data.SqlClient
Imports ComponentLibConstant
Public Class frmTreeView
    Inherits System.Windows.Forms.Form
    Public m_dataSource As DataTable
    Public m_strRelatedControlText As String
    Public m_strOriginalCmdTxt As String
    ''' <summary>
    ''' Column names in fixed order: index 0 is the ID, 1 the description, 2 the parent ID. Load
    ''' reads all three, so an array shorter than three throws there.
    ''' </summary>
    Public m_strFieldsMappingName() As String = New String() {"strID", "strDescription", "strDimensionID"}
    Public m_Maximized As Boolean = True
    Public m_EmptyWhenLoad As Boolean = False
    Private ddtvBtn As DropDownTableButton
    Private m_RelatedControl As Control
    ''' <summary>
    ''' True only while btnNext_Click runs, so only Next advances the search cursor and activation
    ''' does not.
    ''' </summary>
    Private m_IsNextClicked As Boolean
    Public m_strMainForm As String
    Public m_objParentForm As Form
    Public m_DataObject As SqlCommand

    Public Event OnSelected(ByVal sender As Object, ByVal e As DropDownTreeViewEventArgs)
    ''' <summary>
    ''' These defaults are replaced on Load by the trimmed entries of m_strFieldsMappingName.
    ''' </summary>
    Friend m_strFieldNameForID As String = "strID"
    Friend m_strFieldNameForDescription As String = "strDescription"
    Friend m_strFieldNameForParentID As String = "strDimensionID"

    ''' <summary>
    ''' Maps node Text to the tree node built for it, so a search hit can find its node.
    ''' Hashtable.Add throws if two nodes share the same Text.
    ''' </summary>
    Private m_htNodes As New Hashtable
    ''' <summary>
    ''' Search state: rows matching m_strStringToFind, and the position of the current hit within
    ''' them.
    ''' </summary>
    Private aDrSearchResult() As DataRow
    Private intSearchIndex As Integer = 0
    Private m_strStringToFind As String = String.Empty

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal ctrl As DropDownTableButton)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ddtvBtn = ctrl

    End Sub
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region
    Public Property DGSource() As DataTable
        Get
            Return m_dataSource
        End Get
        Set(ByVal Value As DataTable)
            m_dataSource = Value
        End Set
    End Property
    Public Property RelatedControl() As Control
        Get
            Return m_RelatedControl
        End Get
        Set(ByVal Value As Control)
            m_RelatedControl = Value
        End Set
    End Property

    ''' <summary>
    ''' Handlers see the grid holding m_RelatedControl as sender, or the drop-down button when there
    ''' is no related control.
    ''' </summary>
    Friend Function RaisingOnSelectedEvent(Optional ByVal objData As DropDownTreeViewData = Nothing) As Boolean

        '*** Tạo tham số giúp xác định giá trị trả về khi send sự kiện
        Dim MyEventArgs As New DropDownTreeViewEventArgs(objData)

        '*** Gọi sự kiện
        If Not m_RelatedControl Is Nothing Then
            RaiseEvent OnSelected(m_RelatedControl.Parent, MyEventArgs)
        Else
            RaiseEvent OnSelected(ddtvBtn, MyEventArgs)
        End If

        ' Tells the caller whether a handler set Cancel, so it can skip writing the ID back.
        Return MyEventArgs.Cancel
    End Function

    Private Sub frmTreeView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try 'FullFill treeview
            If m_strFieldsMappingName.Length = 0 Then
                m_strFieldsMappingName = New String() {"strID", "strDescription", "strDimensionID"}
            End If
            m_strFieldNameForID = m_strFieldsMappingName(0).Trim
            m_strFieldNameForDescription = m_strFieldsMappingName(1).Trim
            m_strFieldNameForParentID = m_strFieldsMappingName(2).Trim
            p_FullFillTreeView()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Hiding on deactivation makes the form close like a drop-down when focus goes elsewhere.
    ''' </summary>
    Private Sub frmTreeView_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            Visible = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub frmTreeView_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            txtKeyWord.SelectAll()
            If m_RelatedControl Is Nothing Then
                ' This path does not trim the text, unlike the m_RelatedControl path below.
                p_FindSequenceNext(ddtvBtn.m_RelatedControl.Text.ToLower)
            Else
                p_FindSequenceNext(m_RelatedControl.Text.Trim.ToLower)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub frmTreeView_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Visible Then
                ' Rebuilding on every show picks up changes to m_dataSource and preselects the
                ' node for the control's current text.
                p_FullFillTreeView()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub p_FillTextBox(ByVal objNode As DropDownTreeViewNode)
        ' Without m_RelatedControl, the choice goes through ddtvBtn. Otherwise m_RelatedControl
        ' must sit in a DataGrid, and the code is written both to it and to the grid's current
        ' cell. A handler that sets Cancel leaves the text and the cell unchanged.
        If m_RelatedControl Is Nothing Then 'Raise event in DropDownTreeView
            Dim IsCancel As Boolean = ddtvBtn.RaisingOnTreeSelectedEvent(objNode.Data)
            If Not IsCancel Then ddtvBtn.RelatedControl.Text = objNode.Data.strID
            Me.Visible = False
            ddtvBtn.RelatedControl.Focus()

        Else
            Dim IsCancel As Boolean = RaisingOnSelectedEvent(objNode.Data)
            Dim objdatagrid As DataGrid = CType(m_RelatedControl.Parent, DataGrid)
            If Not IsCancel Then
                m_RelatedControl.Text = objNode.Data.strID
                ' Writing to the current cell as well as the editing control updates the grid's
                ' own value.
                objdatagrid.Item(objdatagrid.CurrentCell) = objNode.Data.strID
            End If
            Me.Visible = False
            m_RelatedControl.Focus()
        End If
    End Sub

    Private Sub p_FullFillTreeView()
        If Not m_dataSource Is Nothing Then
            Dim tmpNodes As TreeNodeCollection = trvMain.Nodes
            tmpNodes.Clear()
            m_htNodes.Clear()
            ' A table with no rows leaves the tree empty.
            If m_dataSource.Rows.Count > 0 Then p_SetNodes(tmpNodes, m_dataSource, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Recursive build. The root call takes rows whose parent ID is not the ID of any row. Each row
    ''' then collects, as children, the rows naming its ID as parent. Example: A (parent X) and B
    ''' (parent A) give the root filter NOT parent IN ('A', 'B'), which picks A; the call for 'A'
    ''' then picks B.
    ''' </summary>
    Private Sub p_SetNodes(ByVal nodeColl As TreeNodeCollection, ByVal dt As DataTable, ByVal strParentID As String)
        Dim strFilterCriteria As String
        If strParentID = String.Empty Then
            strFilterCriteria = "NOT " & m_strFieldNameForParentID & " IN " & p_GetAllIDInString(dt) & ""
        Else
            ' Single quotes are doubled so an ID containing a quote stays a valid filter literal.
            strFilterCriteria = m_strFieldNameForParentID & " = '" & strParentID.Replace("'", "''") & "'"
        End If
        Dim aDr() As DataRow = dt.Select(strFilterCriteria)
        For Each dr As DataRow In aDr
            Dim objDTVData As DropDownTreeViewData = p_CreateTreeViewDataFromDataRow(dr)
            Dim objNode As New DropDownTreeViewNode(objDTVData)
            ' The node is registered before its children are built, and it is added to its
            ' parent's collection only after its subtree is filled.
            m_htNodes.Add(objNode.Text, objNode)
            p_SetNodes(objNode.Nodes(), dt, objDTVData.strID)
            nodeColl.Add(objNode)
            ' Selects the node whose ID equals the related control's text, so reopening the form
            ' shows the current value.
            If m_RelatedControl Is Nothing Then
                If ddtvBtn.m_RelatedControl.Text <> String.Empty Then
                    If objDTVData.strID = ddtvBtn.m_RelatedControl.Text Then
                        p_SetSelectedNode(objNode)
                    End If
                End If
            Else
                If m_RelatedControl.Text.Trim <> String.Empty Then
                    If objDTVData.strID = m_RelatedControl.Text.Trim Then
                        p_SetSelectedNode(objNode)
                    End If
                End If
            End If

        Next

    End Sub

    Private Sub p_SetSelectedNode(ByVal objNode As DropDownTreeViewNode)
        trvMain.SelectedNode = objNode
        ' Gives the tree focus so Enter acts on the preselected node.
        trvMain.Select()
    End Sub

    Private Function p_CreateTreeViewDataFromDataRow(ByVal dr As DataRow) As DropDownTreeViewData
        Dim strID As String = CType(dr.Item(m_strFieldNameForID), String)
        Dim strDescription As String = CType(dr.Item(m_strFieldNameForDescription), String)
        Dim strParentID As String = CType(dr.Item(m_strFieldNameForParentID), String)
        Return New DropDownTreeViewData(strID, strDescription, strParentID)
    End Function

    ''' <summary>
    ''' Builds the list for the IN filter. For IDs A and B the loop gives ", 'A', 'B'" and removing
    ''' the first character gives "( 'A', 'B')". Callers must pass a table with at least one row;
    ''' otherwise Remove fails on an empty string.
    ''' </summary>
    Private Function p_GetAllIDInString(ByVal dt As DataTable) As String
        Dim strResult As String = String.Empty
        For Each dr As DataRow In dt.Rows
            strResult += ", '" + dr(m_strFieldNameForID).Trim.Replace("'", "''") + "'"
        Next
        strResult = "(" & strResult.Remove(0, 1) & ")"
        Return strResult
    End Function

    ''' <summary>
    ''' An empty string clears the remembered term, so the next non-empty term runs a new query.
    ''' </summary>
    Private Sub p_FindSequenceNext(ByVal strStringToFind As String)
        If strStringToFind = String.Empty Then
            m_strStringToFind = String.Empty
            Exit Sub
        End If
        ' This increment happens before the term check, so a changed term still starts at its
        ' first hit even when Next was clicked.
        If m_IsNextClicked Then
            intSearchIndex += 1
        End If
        If m_strStringToFind <> strStringToFind Then
            intSearchIndex = 0
            ' Matches the term anywhere in the ID or the description.
            aDrSearchResult = m_dataSource.Select(m_strFieldNameForID & " LIKE '%" & strStringToFind.Trim.Replace("'", "''") & "%' OR " & m_strFieldNameForDescription & " LIKE '%" & strStringToFind.Trim.Replace("'", "''") & "%'")
            m_strStringToFind = strStringToFind
        End If

        If aDrSearchResult.Length > 0 Then
            ' Wraps around: with 3 hits the cursor goes 0, 1, 2, then 3 becomes 0.
            If intSearchIndex = aDrSearchResult.Length Then
                intSearchIndex = 0
            End If
            Dim objDTVData As DropDownTreeViewData = p_CreateTreeViewDataFromDataRow(aDrSearchResult(intSearchIndex))
            Dim objNode As New DropDownTreeViewNode(objDTVData)
            ' The temporary node is built only to get the same Text key used in p_SetNodes. The
            ' node actually shown in the tree is then selected. A row that is not in the tree
            ' yields Nothing here.
            p_SetSelectedNode(CType(m_htNodes(objNode.Text), DropDownTreeViewNode))
        End If
    End Sub

    Private Sub btnCollapseAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCollapseAll.Click
        Try
            trvMain.CollapseAll()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub btnExpandAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpandAll.Click
        Try
            trvMain.ExpandAll()
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Try
            ' The flag is set only for this call, so the Activated handler's search never advances
            ' the cursor.
            m_IsNextClicked = True
            p_FindSequenceNext(txtKeyWord.Text.Trim.ToLower)
            m_IsNextClicked = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Visible = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub trvMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles trvMain.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                p_FillTextBox(CType(trvMain.SelectedNode, DropDownTreeViewNode))
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    Private Sub trvMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles trvMain.MouseDown
        ' Errors below, such as having no selected node when a double-click arrives, are ignored
        ' rather than raised.
        On Error Resume Next
        If e.Button = MouseButtons.Left And e.Clicks = 2 Then
            p_FillTextBox(CType(trvMain.SelectedNode, DropDownTreeViewNode))
            Exit Sub
        End If
        If e.Button = MouseButtons.Right Then
            ' The context menu opens only when a main form name has been given to jump to.
            If Not m_strMainForm Is Nothing Then
                cmnTreeview.Show(trvMain, New Point(e.X, e.Y))
            End If
        End If
    End Sub

    Private Sub cmnMnuItmGoToMainTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnMnuItmGoToMainTable.Click
        Try
            ShowMainForm(Me.m_strMainForm, Me.m_objParentForm)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub mnuNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNext.Click
        Try
            ' The menu items reuse the button handlers through PerformClick, so each action is
            ' defined in one place.
            btnNext.PerformClick()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub mnuExpand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuExpand.Click
        Try
            btnExpandAll.PerformClick()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub mnuCollapse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCollapse.Click
        Try
            btnCollapseAll.PerformClick()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
