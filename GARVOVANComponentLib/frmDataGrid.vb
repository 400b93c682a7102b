' Shows a pop-up lookup grid over a DataTable, lets the user narrow it by one column, and writes
' the chosen row's value back into a text control. It serves one of two owners: the
' DropDownTableButton given to the constructor, whose RelatedControl receives the value, or a
' control set through RelatedControl that sits inside a parent DataGrid, whose current cell is
' also written. Binding a table raises dg_DataSourceChanged, which builds the column styles from
' m_strColName and m_strColSize and then fills the filter-column combo. Each time the form becomes
' visible it looks up the owner's current text. With m_EmptyWhenLoad the search runs as SQL
' through m_DataObject, built from m_strOriginalCmdTxt; otherwise it is a RowFilter on the bound
' table's DefaultView. Picking a row raises OnSelected, and the value is written only if no
' handler sets Cancel.
Imports System.Data.SqlClient

Public Class frmDataGrid
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Owning drop-down button, set only by the second constructor. Whenever m_RelatedControl is
    ''' Nothing, the code reads ddtb and its RelatedControl. So one of the two must be set before
    ''' the form is shown.
    ''' </summary>
    Dim ddtb As DropDownTableButton
    ''' <summary>
    ''' Comma-separated column widths, paired by position with the names in m_strColName. Each entry
    ''' must parse as an Integer, and there must be at least as many widths as names.
    ''' </summary>
    Public m_strColSize As String
    ''' <summary>
    ''' Comma-separated header texts. Their count decides how many leading table columns get a
    ''' style, and so how many columns the grid shows.
    ''' </summary>
    Public m_strColName As String

    Public m_strMainForm As String
    ''' <summary>
    ''' Base SELECT text for database searches. Conditions are spliced in before its last ORDER BY,
    ''' and the text is scanned to find how a column is named or aliased.
    ''' </summary>
    Public m_strOriginalCmdTxt As String
    Public m_objParentForm As System.Windows.Forms.Form
    ''' <summary>
    ''' Combo index chosen after the filter combo is filled. It only stands when the combo has one
    ''' or two entries, because more than two forces index 2.
    ''' </summary>
    Public m_intSearchIndex As Integer = 1
    ''' <summary>
    ''' Only decides whether the "Press ENTER" hint is shown when the form loads in empty mode.
    ''' </summary>
    Public m_Maximized As Boolean = True
    ''' <summary>
    ''' When True, searches query the database through m_DataObject instead of filtering in memory.
    ''' Typing and ticking chkIncrement no longer filter live; ENTER in txtFilter starts the search.
    ''' </summary>
    Public m_EmptyWhenLoad As Boolean = False
    Dim m_bolChecked As Boolean
    ''' <summary>
    ''' Set by cmbFilterBy when a Decimal column is chosen. While True, txtFilter rejects keys that
    ''' IsValidKeyForNumber refuses.
    ''' </summary>
    Dim m_bolIsNumber As Boolean
    ''' <summary>
    ''' Header text the tooltip last showed, so mouse moves over the same header do not reset the
    ''' tooltip each time.
    ''' </summary>
    Dim m_strColHeader As String
    ''' <summary>
    ''' Position of the column style whose value is written back on selection and whose column is
    ''' searched when the form is shown.
    ''' </summary>
    Public m_intReturnColumnIndex As Integer = 0
    Public m_DataObject As SqlCommand
    ''' <summary>
    ''' When set, selections go to this control and to the DataGrid that is its parent, instead of
    ''' to ddtb.
    ''' </summary>
    Private m_RelatedControl As Control

#Region " General Windows Code "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' Keeps the owning button, which the form then uses for decimal formatting, full-row selection
    ''' and writing back the value.
    ''' </summary>
    Public Sub New(ByVal ctrl As DropDownTableButton)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ddtb = ctrl
    End Sub
#End Region

#Region " Added Properties And Methods "
    ''' <summary>
    ''' The sender is the owning button, or the related control's parent grid when RelatedControl is
    ''' set. Handlers may set Cancel on the args to stop the value from being written.
    ''' </summary>
    Public Event OnSelected(ByVal sender As Object, ByVal e As DropDownTableEventArgs)
    ''' <summary>
    ''' Assigning a new table here raises dg_DataSourceChanged, so the column styles and the filter
    ''' combo are rebuilt.
    ''' </summary>
    Public Property DGSource() As Object
        Get
            DGSource = dg.DataSource
        End Get
        Set(ByVal Value As Object)
            dg.DataSource = Value
        End Set
    End Property
    ''' <summary>
    ''' p_FillTextBox casts this control's Parent to DataGrid, so the control must be hosted in a
    ''' DataGrid.
    ''' </summary>
    Public Property RelatedControl() As Control
        Get
            RelatedControl = m_RelatedControl
        End Get
        Set(ByVal Value As Control)
            m_RelatedControl = Value
        End Set
    End Property
    ''' <summary>
    ''' Wraps the row in event args, raises OnSelected and returns the Cancel flag a handler left. A
    ''' Nothing row is passed through unchanged. p_FillTextBox uses this only in related-control
    ''' mode; in button mode it calls the button's own method instead.
    ''' </summary>
    Friend Function RaisingOnSelectedEvent(Optional ByVal datarow As DataRowView = Nothing) As Boolean
        Dim dt As New DropDownTableEventArgs(datarow)
        If m_RelatedControl Is Nothing Then
            RaiseEvent OnSelected(ddtb, dt)
        Else
            RaiseEvent OnSelected(m_RelatedControl.Parent, dt)
        End If
        RaisingOnSelectedEvent = dt.Cancel
    End Function
    ''' <summary>
    ''' Unselects the current row before another table is bound, since the grid keeps its selected
    ''' rows across tables. UnSelect needs the row to be in the table still bound.
    ''' </summary>
    Friend Sub UnSelectBeforeBinding()
        ' CurrentRowIndex is -1 when there is no current row. The upper bound check covers a view
        ' that a filter has shrunk below the current row.
        If dg.CurrentRowIndex > -1 AndAlso dg.CurrentRowIndex < CType(dg.DataSource, DataTable).DefaultView.Count Then dg.UnSelect(dg.CurrentRowIndex)
    End Sub
    ''' <summary>
    ''' Builds one column style per name and maps the i-th name to the i-th table column by
    ''' position, not by name. For example, names "Code,Name,Price" with widths "80,200,90" over
    ''' ItemCode, ItemName and a Decimal UnitPrice give headers "Code", "Name" and "Price|". The
    ''' last is right-aligned and, with no owning button, formatted to two decimals. Table columns
    ''' beyond the name count get no style and are not shown.
    ''' </summary>
    Private Sub p_RefreshColumnStyle()
        Dim i As Integer
        Dim strSplitSize() As String
        Dim strSplitName() As String
        Dim ts As DataGridTableStyle
        Dim dtb As DataTable
        Dim dtc As DataGridColumnStyle
        Dim typColumn As Type
        Dim strColumnName As String
        Dim dgtb As DataGridTextBox

        If m_strColSize Is Nothing Then
            m_strColSize = "100,200"
        End If
        If m_strColName Is Nothing Then
            m_strColName = "ID,Description"
        End If
        ' When the form sits at the screen origin and the default widths are still in use, the
        ' wider 150 and 500 pair replaces them.
        If Location.X = 0 And Location.Y = 0 Then
            If m_strColSize = "100,200" Then
                m_strColSize = "150,500"
            End If
        End If
        strSplitSize = Split(m_strColSize, ",")
        strSplitName = Split(m_strColName, ",")
        ts = New DataGridTableStyle

        dtb = CType(dg.DataSource, DataTable)
        ts.MappingName = dtb.TableName
        ' Each loop step reads strSplitSize(i) and dtb.Columns(i). Fewer widths or fewer table
        ' columns than names throws here, while extra widths are ignored.
        For i = 0 To UBound(strSplitName)
            strColumnName = dtb.Columns(i).ColumnName.Trim
            typColumn = dtb.Columns(strColumnName).DataType
            ' Boolean columns show as centred, read-only check boxes. A null value shows as the
            ' text "False" because AllowNull is off.
            If typColumn Is GetType(System.Boolean) Then
                dtc = New DataGridBoolColumn
                dtc.MappingName = strColumnName
                dtc.HeaderText = strSplitName(i).Trim
                dtc.Width = CType(strSplitSize(i).Trim, Integer)
                dtc.Alignment = HorizontalAlignment.Center
                dtc.NullText = CType(False, String)
                dtc.ReadOnly = True
                CType(dtc, DataGridBoolColumn).AllowNull = False
            Else
                ' Each text column's edit box gets the form's MouseDown and KeyDown handlers, so a
                ' click or Space/Enter inside the cell still picks the row. The styles are new
                ' objects on each rebuild, so no edit box collects handlers twice.
                dtc = New DataGridTextBoxColumn
                CType(dtc, DataGridTextBoxColumn).Format = String.Empty
                CType(dtc, DataGridTextBoxColumn).TextBox.BackColor = Color.White
                dtc.MappingName = strColumnName
                dtc.HeaderText = strSplitName(i).Trim
                dtc.Width = CType(strSplitSize(i).Trim, Integer)
                dtc.Alignment = HorizontalAlignment.Left
                dtc.NullText = String.Empty
                dgtb = CType(CType(dtc, DataGridTextBoxColumn).TextBox, DataGridTextBox)
                AddHandler dgtb.MouseDown, AddressOf p_TextBoxMouseDown
                AddHandler dgtb.KeyDown, AddressOf dg_KeyDown
                If typColumn Is GetType(System.DateTime) Then
                    CType(dtc, DataGridTextBoxColumn).Format = "dd-MMM-yyyy"
                ElseIf typColumn Is GetType(System.Decimal) Then
                    If Not (ddtb Is Nothing) Then
                        If ddtb.m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Two Then
                            CType(dtc, DataGridTextBoxColumn).Format = "#,####0.00"
                        ElseIf ddtb.m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Three Then
                            CType(dtc, DataGridTextBoxColumn).Format = "#,####0.000"
                        ElseIf ddtb.m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Four Then
                            CType(dtc, DataGridTextBoxColumn).Format = "#,####0.0000"
                        End If
                    Else
                        CType(dtc, DataGridTextBoxColumn).Format = "#,####0.00"
                    End If

                    ' A trailing "|" marks a numeric header. p_FillCombo and dg_MouseMove strip it
                    ' before showing the name.
                    If Not dtc.HeaderText.EndsWith("|") Then
                        dtc.HeaderText += "|"
                    End If
                    dtc.Alignment = HorizontalAlignment.Right
                End If
            End If
            ts.GridColumnStyles.Add(dtc)
        Next
        ts.RowHeadersVisible = False
        ts.AlternatingBackColor = Color.Gainsboro
        EnhancedDataGrid2.HideCellBoxes(dg)
        ' Clearing first leaves exactly one table style, the one built here, in the grid.
        dg.TableStyles.Clear()
        dg.TableStyles.Add(ts)
        dg.BackgroundColor = Color.White

        ' The combo must be filled after the styles exist, because p_FillCombo reads them from
        ' TableStyles(0).
        p_FillCombo()
    End Sub
    ''' <summary>
    ''' Also attached to every text column's edit box by p_RefreshColumnStyle. Space or Enter picks
    ''' the grid's current row.
    ''' </summary>
    Private Sub dg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dg.KeyDown
        If e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Then
            p_FillTextBox(dg.CurrentRowIndex)
        End If
    End Sub
    ''' <summary>
    ''' Attached to each text column's edit box, so a left click inside a cell picks that row.
    ''' </summary>
    Private Sub p_TextBoxMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Left Then
            p_FillTextBox(dg.CurrentRowIndex)
        End If
    End Sub
    ''' <summary>
    ''' Clears the view's filter while the grid is unbound, so the grid rebuilds its rows even when
    ''' they come back to an empty view. Binding again skips dg_DataSourceChanged, which would
    ''' rebuild the styles and the filter combo.
    ''' </summary>
    Private Sub p_ClearRowFilter(ByVal dTable As DataTable)
        ' Without this, rebinding would run p_FillCombo again and reset the filter column chosen
        ' in cmbFilterBy.
        RemoveHandler dg.DataSourceChanged, AddressOf dg_DataSourceChanged
        dg.DataSource = Nothing
        dTable.DefaultView.RowFilter = String.Empty
        dg.DataSource = dTable
        AddHandler dg.DataSourceChanged, AddressOf dg_DataSourceChanged
    End Sub
    ''' <summary>
    ''' Looks up the owner's text in the bound table. Text that starts or ends with % or * becomes a
    ''' LIKE RowFilter on the return column. For example, "AB*" gives [Code] LIKE 'AB*'. Any other
    ''' text is matched exactly, trimmed and case-insensitively, against column 0 of the view. A hit
    ''' selects that row; a miss clears the owner's text.
    ''' </summary>
    Private Sub p_FilterDataGridView(ByVal dTable As DataTable)
        Dim strColumnName As String
        ' Needs the column styles to exist, so the grid must already be bound and styled when this
        ' runs.
        strColumnName = dg.TableStyles(0).GridColumnStyles(m_intReturnColumnIndex).MappingName
        Dim strText As String
        Dim bolSearch As Boolean
        Dim intIndex As Integer
        ' Clearing the old filter first lets the exact-match scan below see every row of the
        ' table.
        p_ClearRowFilter(dTable)
        If m_RelatedControl Is Nothing Then
            If Not ddtb.RelatedControl.Text.Trim = String.Empty Then
                strText = p_GetValidKeyWord(ddtb.RelatedControl.Text.Trim)
                If p_IsStartOrEndWithWildCharacter(ddtb.RelatedControl.Text.Trim) Then
                    dTable.DefaultView.RowFilter = "[" & strColumnName & "] LIKE '" & strText & "'"
                Else
                    bolSearch = False
                    For intIndex = 0 To dTable.DefaultView.Count - 1
                        If dTable.DefaultView.Item(intIndex).Item(0).ToString.ToUpper.Trim = ddtb.RelatedControl.Text.ToUpper.Trim Then
                            bolSearch = True
                            Exit For
                        End If
                    Next
                    If bolSearch = True Then
                        dg.UnSelect(dg.CurrentCell.RowNumber)
                        ' Exit For leaves intIndex at the matching view position, which is also
                        ' the grid row.
                        dg.CurrentCell = New DataGridCell(intIndex, 0)
                        dg.Select(intIndex)
                    Else
                        If dg.CurrentCell.RowNumber > 0 Then
                            dg.UnSelect(dg.CurrentCell.RowNumber)
                        End If
                        ' A miss empties the owner's text, so no value is kept that has no row in
                        ' the list.
                        ddtb.RelatedControl.Text = String.Empty
                    End If
                End If
            End If
        Else
            ' Same lookup as above, but reading and clearing the related control instead of the
            ' button's control.
            If Not m_RelatedControl.Text.Trim = String.Empty Then
                strText = p_GetValidKeyWord(m_RelatedControl.Text.Trim)
                If p_IsStartOrEndWithWildCharacter(m_RelatedControl.Text.Trim) Then
                    dTable.DefaultView.RowFilter = "[" & strColumnName & "] LIKE '" & strText & "'"
                Else
                    bolSearch = False
                    For intIndex = 0 To dTable.DefaultView.Count - 1
                        If dTable.DefaultView.Item(intIndex).Item(0).ToString.ToUpper.Trim = m_RelatedControl.Text.ToUpper.Trim Then
                            bolSearch = True
                            Exit For
                        End If
                    Next
                    If bolSearch = True Then
                        dg.UnSelect(dg.CurrentCell.RowNumber)
                        dg.CurrentCell = New DataGridCell(intIndex, 0)
                        dg.Select(intIndex)
                    Else
                        If dg.CurrentCell.RowNumber > 0 Then
                            dg.UnSelect(dg.CurrentCell.RowNumber)
                        End If
                        m_RelatedControl.Text = String.Empty
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Adds one combo entry per column style wider than 0. The value is the column's MappingName
    ''' and the display is the header without its "|" marker. With three visible styles the combo
    ''' gets three entries and ends on index 2, the third column.
    ''' </summary>
    Private Sub p_FillCombo()
        Dim cs As GridColumnStylesCollection
        Dim dtb As DataTable
        Dim intIndex As Integer
        Dim dtr As DataRow
        Dim strColName As String
        Dim e As Exception

        If dg.DataSource Is Nothing Then
            Exit Sub
        End If

        If dg.TableStyles.Count = 0 Then
            Exit Sub
        End If

        Try
            dtb = New DataTable
            dtb.Columns.Add("strColumnID", System.Type.GetType("System.String"))
            dtb.Columns.Add("strColumnName", System.Type.GetType("System.String"))
            cs = dg.TableStyles(0).GridColumnStyles
            For intIndex = 0 To cs.Count - 1
                If cs.Item(intIndex).Width > 0 Then
                    dtr = dtb.NewRow
                    strColName = cs.Item(intIndex).HeaderText.Trim
                    If strColName.EndsWith("|") Then
                        strColName = strColName.Remove(strColName.Length - 1, 1)
                    End If
                    dtr.Item("strColumnID") = cs.Item(intIndex).MappingName
                    dtr.Item("strColumnName") = strColName
                    dtb.Rows.Add(dtr)
                End If
            Next
            With cmbFilterBy
                ' BeginUpdate and EndUpdate hold off repainting while the list and its display and
                ' value members are replaced.
                .BeginUpdate()
                .DataSource = dtb
                .DisplayMember = "strColumnName"
                .ValueMember = "strColumnID"
                .EndUpdate()
            End With

            ' Setting SelectedIndex raises cmbFilterBy_SelectedIndexChanged, which switches the
            ' filter input to suit the column's type.
            If cmbFilterBy.Items.Count > 0 Then
                cmbFilterBy.SelectedIndex = m_intSearchIndex
            End If

            If cmbFilterBy.Items.Count > 2 Then
                cmbFilterBy.SelectedIndex = 2
            End If

        Catch e
            Throw e
        End Try
    End Sub
    ''' <summary>
    ''' Hides the popup and raises OnSelected with the row at intRowIndex in the DefaultView, which
    ''' is the view the grid shows. Unless a handler cancels, it writes the return column's trimmed
    ''' value, or an empty string for DBNull. Focus goes back to the owner's control in every case.
    ''' </summary>
    Private Sub p_FillTextBox(ByVal intRowIndex As Integer)
        If m_RelatedControl Is Nothing Then
            Me.Visible = False
            Dim bolCancel As Boolean = ddtb.RaisingOnSelectedEvent(CType(dg.DataSource, DataTable).DefaultView.Item(intRowIndex))
            If Not bolCancel Then
                If IsDBNull(dg.Item(intRowIndex, m_intReturnColumnIndex)) Then
                    ddtb.RelatedControl.Text = String.Empty
                Else
                    ddtb.RelatedControl.Text = dg.Item(intRowIndex, m_intReturnColumnIndex).ToString.Trim
                End If
            End If
            ddtb.RelatedControl.Focus()
        Else
            Me.Visible = False
            Dim bolCancel As Boolean = RaisingOnSelectedEvent(CType(dg.DataSource, DataTable).DefaultView.Item(intRowIndex))
            If Not bolCancel Then
                Dim dgParent As DataGrid
                ' The parent grid's current cell gets the same value, so the chosen value lands in
                ' the cell being edited.
                dgParent = CType(m_RelatedControl.Parent, DataGrid)
                If IsDBNull(dg.Item(intRowIndex, m_intReturnColumnIndex)) Then
                    m_RelatedControl.Text = String.Empty
                    dgParent.Item(dgParent.CurrentCell) = String.Empty
                Else
                    m_RelatedControl.Text = dg.Item(intRowIndex, m_intReturnColumnIndex).ToString.Trim
                    dgParent.Item(dgParent.CurrentCell) = dg.Item(intRowIndex, m_intReturnColumnIndex).ToString.Trim
                End If
            End If
            m_RelatedControl.Focus()
        End If
    End Sub
    ''' <summary>
    ''' True only when % or * is the first or last character. A wildcard in the middle does not
    ''' count.
    ''' </summary>
    Private Function p_IsStartOrEndWithWildCharacter(ByVal strText As String) As Boolean
        If strText.StartsWith("%") Or strText.StartsWith("*") Or strText.EndsWith("%") Or _
            strText.EndsWith("*") Then
            p_IsStartOrEndWithWildCharacter = True
        Else
            p_IsStartOrEndWithWildCharacter = False
        End If
    End Function
    ''' <summary>
    ''' Encloses %, *, [ and ] in brackets when they are not at either end, so RowFilter LIKE treats
    ''' them as literal characters while the end characters stay wildcards. For example, "*AB[1]%"
    ''' becomes "*AB[[]1[]]%".
    ''' </summary>
    Private Function p_GetValidKeyWord(ByVal strText As String) As String
        Dim intIndex As Integer
        Dim strChar As String
        Dim strRet As String = String.Empty

        For intIndex = 0 To strText.Length - 1
            strChar = strText.Substring(intIndex, 1)
            If (strChar = "%" Or strChar = "*" Or strChar = "[" Or strChar = "]") And (intIndex > 0 And intIndex < strText.Length - 1) Then
                strRet += "[" + strChar + "]"
            ElseIf strChar = "'" Then
                ' A quote is doubled so it stays inside the filter's quoted pattern.
                strRet += "''"
            Else
                strRet += strChar
            End If
        Next
        p_GetValidKeyWord = strRet
    End Function
#End Region

#Region " Windows Controls Event "
    ''' <summary>
    ''' Hides the popup as soon as another window is activated, which closes it when the user clicks
    ''' elsewhere.
    ''' </summary>
    Private Sub frmDataGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            Me.Visible = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Incremental (prefix) matching is the default. Empty mode turns it off and hides the
    ''' checkbox, showing the ENTER hint only when m_Maximized is set. Go To Main is disabled when
    ''' no main form name was given.
    ''' </summary>
    Private Sub frmDataGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            lblInfo.Visible = False
            lblSearching.Text = String.Empty
            If m_strMainForm Is Nothing Then btnGoToMain.Enabled = False

            chkIncrement.Checked = True
            If m_EmptyWhenLoad Then
                chkIncrement.Checked = False
                chkIncrement.Visible = False
                lblInfo.Text = "Press ENTER to start searching"
                If m_Maximized Then
                    lblInfo.Visible = True
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' When the form becomes visible in empty mode and the owner has text, it loads from the
    ''' database only the rows whose return column equals that text. It then runs
    ''' p_FilterDataGridView. The grid must already have column styles, since the column name is
    ''' read from TableStyles(0).
    ''' </summary>
    Private Sub frmDataGrid_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        Try
            If Me.Visible Then
                If m_EmptyWhenLoad Then
                    Dim strSQL As String = String.Empty
                    Dim strValue As String = String.Empty
                    Dim colName As String = dg.TableStyles(0).GridColumnStyles(m_intReturnColumnIndex).MappingName
                    Dim intIndexDot As Integer
                    Dim strFilter As String = m_strOriginalCmdTxt
                    Dim strTemporary As String = String.Empty
                    ' The trailing ORDER BY is cut off and put back after the condition added below,
                    ' so the condition lands before it.
                    Dim intIndexTemporary As Integer = m_strOriginalCmdTxt.LastIndexOf("ORDER BY")
                    ' For example, "SELECT c.Code, c.Name FROM Customer c ORDER BY c.Name" leaves
                    ' strFilter ending at "Customer c " and strTemporary " ORDER BY c.Name".
                    If intIndexTemporary > -1 Then
                        strTemporary = " " & m_strOriginalCmdTxt.Substring(intIndexTemporary).Trim
                        strFilter = strFilter.Remove(intIndexTemporary, strFilter.Length - intIndexTemporary)
                    End If

                    If m_RelatedControl Is Nothing Then
                        If Not ddtb.RelatedControl.Text.Trim = String.Empty Then
                            ' The column is found by its first case-sensitive occurrence anywhere
                            ' in the command text.
                            intIndexDot = m_strOriginalCmdTxt.IndexOf(colName)
                            If intIndexDot > -1 Then
                                ' An alias prefix is carried over. In the example, "c.Code" splits
                                ' on "." to "SELECT c", whose last word gives the condition c.Code
                                ' = @RelatedValue.
                                If m_strOriginalCmdTxt.Substring(intIndexDot - 1).StartsWith(".") Then
                                    Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndexDot + colName.Length)
                                    Dim strSplit() As String = strTemp.Split(CType(".", Char))
                                    Dim strR As String = strSplit(strSplit.Length - 2)
                                    If strR.LastIndexOf(" ") > -1 Then
                                        Dim strSplitR() As String = strR.Split(CType(" ", Char))
                                        colName = strSplitR(strSplitR.Length - 1) + "." + colName
                                    End If
                                Else
                                    ' For a column written as "CustNo AS Code", the word before AS
                                    ' becomes the column, because SQL Server does not accept a
                                    ' select-list alias in WHERE.
                                    If m_strOriginalCmdTxt.Substring(intIndexDot - 3).StartsWith("AS") Then
                                        Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndexDot - 3).Trim
                                        If strTemp.LastIndexOf(" ") > -1 Then
                                            Dim strSplitS() As String = strTemp.Split(CType(" ", Char))
                                            colName = strSplitS(strSplitS.Length - 1)
                                        End If
                                    End If
                                End If
                            End If
                            strValue = ddtb.RelatedControl.Text.Trim
                            ' The presence of "WHERE " anywhere in the original text decides
                            ' between appending with AND and starting a WHERE clause.
                            If Not m_strOriginalCmdTxt.IndexOf("WHERE ") = -1 Then
                                strSQL = strFilter + " AND " + colName + " = @RelatedValue" + strTemporary
                            Else
                                strSQL = strFilter + " WHERE " + colName + " = @RelatedValue" + strTemporary
                            End If
                        End If
                    Else
                        If Not m_RelatedControl.Text.Trim = String.Empty Then
                            intIndexDot = m_strOriginalCmdTxt.IndexOf(colName)
                            If intIndexDot > -1 Then
                                If m_strOriginalCmdTxt.Substring(intIndexDot - 1).StartsWith(".") Then
                                    Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndexDot + colName.Length)
                                    Dim strSplit() As String = strTemp.Split(CType(".", Char))
                                    Dim strR As String = strSplit(strSplit.Length - 2)
                                    If strR.LastIndexOf(" ") > -1 Then
                                        Dim strSplitR() As String = strR.Split(CType(" ", Char))
                                        colName = strSplitR(strSplitR.Length - 1) + "." + colName
                                    End If
                                Else
                                    If m_strOriginalCmdTxt.Substring(intIndexDot - 3).StartsWith("AS") Then
                                        Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndexDot - 3).Trim
                                        If strTemp.LastIndexOf(" ") > -1 Then
                                            Dim strSplitS() As String = strTemp.Split(CType(" ", Char))
                                            colName = strSplitS(strSplitS.Length - 1)
                                        End If
                                    End If
                                End If
                            End If
                            strValue = m_RelatedControl.Text.Trim
                            If Not m_strOriginalCmdTxt.IndexOf("WHERE ") = -1 Then
                                strSQL = strFilter + " AND " + colName + " = @RelatedValue" + strTemporary
                            Else
                                strSQL = strFilter + " WHERE " + colName + " = @RelatedValue" + strTemporary
                            End If
                        End If
                    End If

                    If Not strSQL = String.Empty Then
                        m_DataObject.CommandText = strSQL
                        ' Any previous @RelatedValue is removed first, so showing the form again
                        ' does not add a duplicate parameter.
                        If m_DataObject.Parameters.Contains("@RelatedValue") Then
                            m_DataObject.Parameters.RemoveAt("@RelatedValue")
                        End If
                        m_DataObject.Parameters.AddWithValue("@RelatedValue", strValue)
                        Dim adp As New SqlDataAdapter(m_DataObject)
                        Dim dtb As New DataTable

                        adp.Fill(dtb)
                        ' The old row is unselected before the new table replaces it. Binding then
                        ' raises dg_DataSourceChanged, which rebuilds the styles and the combo.
                        UnSelectBeforeBinding()
                        dg.DataSource = dtb
                    End If
                End If
                p_FilterDataGridView(CType(dg.DataSource, DataTable))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub dg_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dg.MouseDown
        ' Any error in this handler is skipped, so a failed hit test or selection does nothing.
        On Error Resume Next
        Dim softHit As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)
        If softHit.Type = DataGrid.HitTestType.Cell Then
            ' A left double-click on a cell picks the row under the mouse, not the current row.
            If e.Button = MouseButtons.Left And e.Clicks = 2 Then
                p_FillTextBox(softHit.Row)
            ElseIf e.Button = MouseButtons.Right Then
                ' The context menu only leads to the main form, so it appears only when a main
                ' form name was given.
                If Not m_strMainForm Is Nothing Then
                    cmnDataGrid.Show(dg, New Point(e.X, e.Y))
                End If
            End If
        ElseIf (Not softHit.Type = DataGrid.HitTestType.ColumnHeader) And e.Button = MouseButtons.Right Then
            If Not m_strMainForm Is Nothing Then cmnDataGrid.Show(dg, New Point(e.X, e.Y))
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the column styles and filter combo for every new table, updates the record count
    ''' and keeps the grid read-only.
    ''' </summary>
    Private Sub dg_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg.DataSourceChanged
        Try
            If dg.DataSource Is Nothing Then
                Exit Sub
            End If

            p_RefreshColumnStyle()
            lblRecord.Text = CType(dg.DataSource, DataTable).DefaultView.Count.ToString + ControlChars.NewLine + "records"

            dg.ReadOnly = True
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub dg_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dg.MouseMove
        If dg.DataSource Is Nothing Then
            Exit Sub
        End If

        If dg.TableStyles.Count = 0 Then
            Exit Sub
        End If

        Try
            Dim hti As DataGrid.HitTestInfo = dg.HitTest(e.X, e.Y)
            ' Shows the header under the mouse as a tooltip, without the "|" marker on numeric
            ' columns.
            If hti.Type = DataGrid.HitTestType.ColumnHeader Then
                Dim cs As GridColumnStylesCollection
                Dim strColName As String
                cs = dg.TableStyles(0).GridColumnStyles
                strColName = cs.Item(hti.Column).HeaderText
                If strColName.EndsWith("|") Then
                    strColName = strColName.Remove(strColName.Length - 1, 1)
                End If
                If Not m_strColHeader = strColName Then
                    tltColHeader.SetToolTip(dg, strColName)
                End If
                m_strColHeader = strColName
            Else
                tltColHeader.RemoveAll()
                m_strColHeader = String.Empty
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub dg_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dg.CurrentCellChanged
        Try
            If m_RelatedControl Is Nothing Then
                ' In button mode with FullRowSelect, selecting the whole current row each time the
                ' current cell moves keeps the row highlighted.
                If ddtb.FullRowSelect Then
                    dg.UnSelect(dg.CurrentRowIndex)
                    dg.Select(dg.CurrentRowIndex)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Enter on the grid picks the current row, the same as Space or a double-click.
    ''' </summary>
    Private Sub dg_EnterPressed() Handles dg.EnterPressed
        p_FillTextBox(dg.CurrentRowIndex)
    End Sub
    ''' <summary>
    ''' Filters by the column chosen in cmbFilterBy. In empty mode it builds a SQL condition and
    ''' reloads the table from the database. Otherwise it sets a RowFilter on the bound table and
    ''' updates the record count either way.
    ''' </summary>
    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        Try
            Dim strFilter As String = String.Empty
            Dim strColumnSelectedValue As String
            Dim bolIsString As Boolean = False
            Dim dt As DataTable

            strColumnSelectedValue = cmbFilterBy.SelectedValue.ToString
            dt = CType(dg.DataSource, DataTable)

            If m_EmptyWhenLoad Then
                Dim intIndex As Integer
                Dim strColumnName As String = String.Empty
                Dim intIndexDot As Integer

                intIndex = m_strOriginalCmdTxt.IndexOf(strColumnSelectedValue)
                If intIndex > -1 Then
                    ' An alias prefix is kept. For a selected "Code" written as "c.Code",
                    ' strColumnName becomes "c." and the filter targets "c.Code".
                    If m_strOriginalCmdTxt.Substring(intIndex - 1).StartsWith(".") Then
                        Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndex + strColumnSelectedValue.Length)
                        Dim strSplit() As String = strTemp.Split(CType(".", Char))
                        Dim strR As String = strSplit(strSplit.Length - 2)
                        If strR.LastIndexOf(" ") > -1 Then
                            Dim strSplitR() As String = strR.Split(CType(" ", Char))
                            strColumnName = strSplitR(strSplitR.Length - 1) + "."
                        End If
                    Else
                        ' A column whose name starts with "J_" and is written as "expr AS J_x" is
                        ' filtered on "expr", the word before AS.
                        If strColumnSelectedValue.StartsWith("J_") And m_strOriginalCmdTxt.Substring(intIndex - 3).StartsWith("AS") Then
                            Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndex - 3).Trim
                            If strTemp.LastIndexOf(" ") > -1 Then
                                Dim strSplitS() As String = strTemp.Split(CType(" ", Char))
                                strColumnName = strSplitS(strSplitS.Length - 1)
                            End If
                        End If
                    End If
                End If

                If strColumnSelectedValue.StartsWith("J_") Then
                    strFilter = p_GenerateFilter(strColumnName, bolIsString)
                Else
                    strFilter = p_GenerateFilter(strColumnName + strColumnSelectedValue, bolIsString)
                End If


                ' For any column written with AS, the filter text then has the alias replaced by
                ' the word before AS.
                If intIndex > -1 Then
                    If m_strOriginalCmdTxt.Substring(intIndex - 3).StartsWith("AS") Then
                        Dim strTemp As String = m_strOriginalCmdTxt.Substring(0, intIndex - 3).Trim
                        If strTemp.LastIndexOf(" ") > -1 Then
                            Dim strSplitS() As String = strTemp.Split(CType(" ", Char))
                            strFilter = strFilter.Replace(strColumnSelectedValue, strSplitS(strSplitS.Length - 1))
                        End If
                    End If
                End If

                m_DataObject.CommandText = m_strOriginalCmdTxt
                ' As in the show-time search, the condition goes before the last ORDER BY, which
                ' is appended after it again.
                Dim intIndexOfOrderBY As Integer = m_DataObject.CommandText.LastIndexOf("ORDER BY")
                Dim strOrderBY As String = String.Empty
                If intIndexOfOrderBY > -1 Then
                    strOrderBY = m_DataObject.CommandText.Substring(intIndexOfOrderBY)
                    m_DataObject.CommandText = m_DataObject.CommandText.Remove(intIndexOfOrderBY, m_DataObject.CommandText.Length - intIndexOfOrderBY)
                End If
                If Not m_DataObject.CommandText.IndexOf("WHERE ") = -1 Then
                    ' The batch reads at READ UNCOMMITTED and then sets the session back to READ
                    ' COMMITTED after the SELECT.
                    m_DataObject.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " & m_DataObject.CommandText & " AND " & strFilter & " " & strOrderBY & "; SET TRANSACTION ISOLATION LEVEL READ COMMITTED;"
                Else
                    m_DataObject.CommandText = "SET TRANSACTION ISOLATION LEVEL READ UNCOMMITTED; " & m_DataObject.CommandText & " WHERE " & strFilter & " " & strOrderBY & "; SET TRANSACTION ISOLATION LEVEL READ COMMITTED;"
                End If

                Dim adapter As New SqlDataAdapter(m_DataObject)
                Dim dtb As New DataTable

                lblSearching.Text = "Searching data... Please Wait..."
                adapter.Fill(dtb)
                UnSelectBeforeBinding()
                dg.DataSource = dtb
                lblSearching.Text = String.Empty
            Else
                ' In memory the column name is bracketed for RowFilter, and the previous filter is
                ' cleared without rebuilding the styles before the new one is applied.
                strFilter = p_GenerateFilter("[" + strColumnSelectedValue + "]", bolIsString)
                p_ClearRowFilter(dt)
                dt.DefaultView.RowFilter = strFilter
                If bolIsString Then
                    txtFilter.Focus()
                End If
            End If

            lblRecord.Text = CType(dg.DataSource, DataTable).DefaultView.Count.ToString + ControlChars.NewLine + "records"
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Builds a condition on strColName based on the data type of the column chosen in the combo.
    ''' Dates compare for equality with the picker's date as text. Decimals compare with Val of the
    ''' text, written with "." as the decimal point. Boolean and other types fall through with an
    ''' empty filter. bolIsString is set for string columns so the caller can return focus to
    ''' txtFilter.
    ''' </summary>
    Private Function p_GenerateFilter(ByVal strColName As String, ByRef bolIsString As Boolean) As String
        Dim strColumnSelectedValue As String
        Dim strFilter As String = String.Empty
        Dim dt As DataTable

        strColumnSelectedValue = cmbFilterBy.SelectedValue.ToString
        dt = CType(dg.DataSource, DataTable)
        If dt.Columns(strColumnSelectedValue).DataType Is GetType(System.DateTime) Then
            strFilter = strColName + " = '" + dtpFilter.Value.Date.ToString + "'"
        ElseIf dt.Columns(strColumnSelectedValue).DataType Is GetType(System.String) Then
            bolIsString = True
            ' Empty text ends up as a pattern that matches every row: "%" with prefix matching, or
            ' "%%" otherwise.
            If txtFilter.Text.Trim = String.Empty Then strFilter = "%"
            Dim strValue As String = txtFilter.Text.Trim.Replace("'", "''")
            ' Prefix matching gives LIKE 'ab%'. Otherwise "ab" becomes LIKE '%ab%', while text the
            ' user typed with a % at either end is used as typed. In empty mode both sides are
            ' wrapped in UPPER for a case-insensitive database match.
            If chkIncrement.Checked Then
                If m_EmptyWhenLoad Then
                    strFilter = "UPPER(" + strColName.Trim + ") LIKE '" & strValue.ToUpper & "%'"
                Else
                    strFilter = strColName.Trim + " LIKE '" & strValue & "%'"
                End If
            Else
                If Not strValue.StartsWith("%") And Not strValue.EndsWith("%") Then
                    strFilter = "%" + strValue + "%"
                ElseIf strValue <> String.Empty Then
                    strFilter = strValue
                End If
                If m_EmptyWhenLoad Then
                    strFilter = "UPPER(" + strColName.Trim + ") LIKE '" & strFilter.ToUpper & "'"
                Else
                    strFilter = strColName.Trim + " LIKE '" & strFilter.Trim & "'"
                End If
            End If
        ElseIf dt.Columns(strColumnSelectedValue).DataType Is GetType(System.Decimal) Then
            ' An empty number box filters nothing in memory. Against the database it becomes 0,
            ' written back into the box, which raises TextChanged.
            If txtFilter.Text.Trim = String.Empty And m_EmptyWhenLoad Then
                txtFilter.Text = "0"
            End If
            If Not txtFilter.Text.Trim = String.Empty Then
                ' Val stops at the first character it cannot read, so "12,5" gives 12 and the
                ' condition becomes = 12.
                strFilter = strColName + " = " + Val(txtFilter.Text.Trim).ToString(System.Globalization.CultureInfo.InvariantCulture)
            End If
        End If

        p_GenerateFilter = strFilter
    End Function
    Private Sub cmbFilterBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFilterBy.SelectedIndexChanged
        Try
            Dim strSelectedValue As String
            Dim typColumn As Type
            strSelectedValue = cmbFilterBy.SelectedValue.ToString

            ' While p_FillCombo assigns the DataSource, before ValueMember is set, SelectedValue
            ' is a DataRowView whose text is this type name, so the change is ignored.
            If strSelectedValue = "System.Data.DataRowView" Then
                Exit Sub
            End If

            ' Shows the input that suits the chosen column: radio buttons for Boolean, the date
            ' picker for DateTime, and the text box for String or Decimal, cleared and flagged for
            ' numeric entry.
            typColumn = CType(dg.DataSource, DataTable).Columns(strSelectedValue).DataType
            If typColumn Is GetType(System.Boolean) Then
                txtFilter.Visible = False
                dtpFilter.Visible = False
                rdbTrue.Visible = True
                rdbFalse.Visible = True
                rdbTrue.Focus()
            Else
                If typColumn Is GetType(System.DateTime) Then
                    txtFilter.Visible = False
                    dtpFilter.Visible = True
                    dtpFilter.Focus()
                ElseIf typColumn Is GetType(System.String) Then
                    m_bolIsNumber = False
                    txtFilter.Visible = True
                    dtpFilter.Visible = False
                    txtFilter.Text = String.Empty
                    txtFilter.Focus()
                ElseIf typColumn Is GetType(System.Decimal) Then
                    m_bolIsNumber = True
                    txtFilter.Visible = True
                    dtpFilter.Visible = False
                    txtFilter.Text = String.Empty
                    txtFilter.Focus()
                End If

                rdbTrue.Visible = False
                rdbFalse.Visible = False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub cmbFilterBy_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles cmbFilterBy.KeyPress
        Try
            ' Enter in the combo moves on to the next control instead of filtering.
            If e.KeyChar = ChrW(13) Then
                SendKeys.Send("{TAB}")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub dtpFilter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpFilter.KeyPress
        Try
            ' Enter in the date picker filters only in memory mode.
            If e.KeyChar = ChrW(13) And Not m_EmptyWhenLoad Then
                btnFilter.PerformClick()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub txtFilter_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFilter.KeyPress
        Try
            If m_bolIsNumber Then
                ' Keys that IsValidKeyForNumber refuses are swallowed while a Decimal column is
                ' chosen.
                e.Handled = Not (IsValidKeyForNumber(e.KeyChar))
            End If
            ' In empty mode Enter starts the database search. In memory mode txtFilter_TextChanged
            ' already filters on each change.
            If e.KeyChar = ChrW(13) And m_EmptyWhenLoad Then
                btnFilter.PerformClick()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub txtFilter_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFilter.GotFocus
        Try
            ' The whole text is selected on focus, so typing replaces the previous filter.
            txtFilter.SelectAll()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Records that True was chosen for a Boolean column.
    ''' </summary>
    Private Sub rdbTrue_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbTrue.CheckedChanged
        Try
            If rdbTrue.Checked Then
                m_bolChecked = True
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Records that False was chosen for a Boolean column.
    ''' </summary>
    Private Sub rdbFalse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbFalse.CheckedChanged
        Try
            If rdbFalse.Checked Then
                m_bolChecked = False
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same action as the Go To Main button.
    ''' </summary>
    Private Sub cmnMnuItmGoToMainTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnMnuItmGoToMainTable.Click
        Try
            btnGoToMain_Click(sender, e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Visible = False
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' In memory mode every edit refilters at once. In empty mode nothing runs until Enter.
    ''' </summary>
    Private Sub txtFilter_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFilter.TextChanged
        Try
            If Not m_EmptyWhenLoad Then
                btnFilter.PerformClick()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub chkIncrement_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncrement.CheckedChanged
        Try
            ' The tooltip explains what unticking or ticking changes: prefix matching versus
            ' matching text anywhere in the value.
            If sender.Checked = True Then
                tltMain.SetToolTip(chkIncrement, "Uncheck this to search any contains character")
            Else
                tltMain.SetToolTip(chkIncrement, "Check this to search only record with typed character")
            End If
            ' In memory mode, switching between prefix and anywhere matching refilters at once.
            If Not m_EmptyWhenLoad Then
                btnFilter.PerformClick()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub btnGoToMain_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGoToMain.Click
        Try
            ' Hides the popup before ShowMainForm opens the form named by m_strMainForm for
            ' m_objParentForm.
            Me.Visible = False
            ShowMainForm(m_strMainForm, m_objParentForm)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Same action as the Go To Main button.
    ''' </summary>
    Private Sub cmnMnuGoTo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmnMnuGoTo.Click
        Try
            btnGoToMain_Click(sender, e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    Private Sub mnuSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSearch.Click
        Try
            ' The menu search runs only in memory mode. Empty mode searches through Enter in
            ' txtFilter.
            If Not m_EmptyWhenLoad Then
                btnFilter.PerformClick()
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region

End Class
