' Implements a modal lookup form. On load it binds the given table to a grid, styles its columns
' and lists the column names in a combo box. Find, or Enter in the text box, filters the table's
' default view on the chosen column. Select copies the current row's cells into the target
' controls by position and closes the form, and isRowSelected tells the caller whether that copy
' succeeded. The table is the caller's own object, so the filter, the read-only view settings and
' the new table name stay on it after the form closes.
Option Explicit On
Public Class frmLookUpFind

#Region "Declaration"
    Private P_objControl() As System.Windows.Forms.Control
    Private P_dTableLookUp As DataTable
    Private p_isRowSelected As Boolean = False
#End Region

    Public WriteOnly Property dTableLookUp() As DataTable
        Set(ByVal Value As DataTable)
            P_dTableLookUp = Value
        End Set
    End Property

    Public WriteOnly Property objControl() As System.Windows.Forms.Control()
        Set(ByVal Value As System.Windows.Forms.Control())
            P_objControl = Value
        End Set
    End Property

    Public Property isRowSelected() As Boolean
        Get
            Return p_isRowSelected
        End Get
        Set(ByVal Value As Boolean)
            p_isRowSelected = Value
        End Set
    End Property

#Region "  Private method  "
    ''' <summary>
    ''' The order matters: the grid gets its source, then its column style, and only then is the
    ''' search combo filled.
    ''' </summary>
    Private Sub initialize()
        dtgSearchBy.DataSource = P_dTableLookUp
        createTableStyle(P_dTableLookUp.DefaultView, dtgSearchBy)
        Call getField()
    End Sub

    Private Sub getField()
        Dim intCount As Byte
        ' The counter is a Byte, so the loop bound must fit 0 to 255; a table with more than 256
        ' columns overflows here.
        For intCount = 0 To P_dTableLookUp.Columns.Count - 1
            cmbSearchBy.Items.Add(P_dTableLookUp.Columns(intCount).ColumnName)
        Next intCount
        ' This raises SelectedIndexChanged, so the first column becomes the default search column.
        ' A table with no columns has no index 0, and this line throws.
        cmbSearchBy.SelectedIndex = 0
        txtSearchBy.Select()
    End Sub

    Private Sub bindDataToGrid()
        ' Builds a filter like Convert([Name], 'System.String') like '%ab%' from the chosen column
        ' and the trimmed text, so number and date columns are searched by their text too. The
        ' brackets allow column names with spaces, doubling quotes turns O'Brien into 'O''Brien',
        ' and *, %, [ and ] are matched as themselves. Empty text gives '%%'. The grid is unbound
        ' while the filter changes, so it rebuilds its rows even when they come back to an empty view.
        dtgSearchBy.DataSource = Nothing
        P_dTableLookUp.DefaultView.RowFilter = "Convert([" & cmbSearchBy.SelectedItem.ToString & "], 'System.String') like '%" & System.Text.RegularExpressions.Regex.Replace(txtSearchBy.Text.Trim.Replace("'", "''"), "[*%\[\]]", "[$0]") & "%'"
        dtgSearchBy.DataSource = P_dTableLookUp.DefaultView
        txtSearchBy.Select()
    End Sub

    Private Sub getSelectedData()
        Dim intCount As Byte
        Try
            ' The flag is set first and cleared in Catch, so it stays True only when every copy
            ' succeeded and the form closed.
            p_isRowSelected = True
            ' An empty view has no row to copy: it fails as reading a missing row does.
            If P_dTableLookUp.DefaultView.Count = 0 Then Throw New IndexOutOfRangeException()
            For intCount = 0 To P_objControl.Length - 1
                If Not IsNothing(P_objControl(intCount)) Then
                    ' Controls map to grid columns by position: control 0 gets column 0 of the
                    ' current row, and a Nothing entry skips its column. Any failure jumps to
                    ' Catch, leaving the earlier controls already filled.
                    P_objControl(intCount).Text = dtgSearchBy.Item(dtgSearchBy.CurrentRowIndex, intCount).ToString
                End If
            Next
            Me.Close()
        Catch ex As Exception
            p_isRowSelected = False
            MessageBox.Show("Please Choose The Record", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
#End Region

#Region "  Shared method "
    ''' <summary>
    ''' Builds one style column per table column. Boolean columns become check boxes and all other
    ''' columns become text boxes. Decimals show grouped with no decimals, so 1234567.89 shows as
    ''' 1,234,568, and dates show as dd/MM/yyyy. Each column's width is its header text width plus
    ''' 10 pixels.
    ''' </summary>
    Public Shared Sub createTableStyle(ByVal dView As DataView, ByRef objFormDataGrid As DataGrid)
        Dim i As Integer
        Dim tsColStyle As DataGridTableStyle
        Dim textColumn As DataGridTextBoxColumn
        Dim boolColumn As DataGridBoolColumn
        Dim dtgColumn As DataColumn

        Dim intLast As Integer = dView.Table.Columns.Count - 1
        Dim objGraphic As Graphics = objFormDataGrid.CreateGraphics
        tsColStyle = New DataGridTableStyle

        For i = 0 To intLast
            dtgColumn = New DataColumn
            dtgColumn = dView.Table.Columns(i)

            If Not dtgColumn.DataType Is GetType(Boolean) Then
                textColumn = New DataGridTextBoxColumn
                If dtgColumn.DataType Is GetType(Decimal) Then
                    textColumn.Format = "#,###"
                ElseIf dtgColumn.DataType Is GetType(Date) Or dtgColumn.DataType Is GetType(DateTime) Then
                    textColumn.Format = "dd/MM/yyyy"
                Else
                    textColumn.Format = ""
                End If
                textColumn.FormatInfo = Nothing
                textColumn.HeaderText = dtgColumn.ColumnName
                textColumn.MappingName = dtgColumn.ColumnName
                textColumn.Width = objGraphic.MeasureString(dtgColumn.ColumnName, objFormDataGrid.HeaderFont).Width + 10
                textColumn.NullText = ""
                tsColStyle.GridColumnStyles.Add(textColumn)
            Else
                boolColumn = New DataGridBoolColumn()
                boolColumn.AllowNull = False
                boolColumn.FalseValue = False
                boolColumn.MappingName = dtgColumn.ColumnName
                boolColumn.NullText = ""
                boolColumn.Width = objGraphic.MeasureString(dtgColumn.ColumnName, objFormDataGrid.HeaderFont).Width + 10
                tsColStyle.GridColumnStyles.Add(boolColumn)
            End If
        Next i
        objGraphic.Dispose()

        With tsColStyle
            .AlternatingBackColor = Color.Gainsboro
            .MappingName = "TableStyleCollection"
        End With

        ' The grid applies a table style only when the table name matches the style's MappingName,
        ' so the table is renamed to match.
        dView.Table.TableName = "TableStyleCollection"
        ' The view becomes read-only and shows no new-row line, so the grid is used only for
        ' picking.
        dView.AllowEdit = False
        dView.AllowNew = False
        ' Clearing first leaves the grid with just this one style, even when the method is called
        ' again on the same grid.
        objFormDataGrid.TableStyles.Clear()
        objFormDataGrid.TableStyles.Add(tsColStyle)
    End Sub

#End Region

#Region "  Event method  "
    '//Inisialisasi DataGrid
    Private Sub frmLookUpFind_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initialize()
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        getSelectedData()
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        bindDataToGrid()
    End Sub

    Private Sub txtSearchBy_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearchBy.KeyUp
        ' Enter runs the same filter as the Find button.
        If e.KeyCode = Keys.Enter Then bindDataToGrid()
    End Sub

    Private Sub cmbSearchBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSearchBy.SelectedIndexChanged
        txtSearchBy.Focus()
        txtSearchBy.Select()
    End Sub

    Private Sub dtgSearchBy_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtgSearchBy.CurrentCellChanged
        Try
            ' Unselecting and then reselecting the current row highlights the whole row as the
            ' user moves between cells.
            dtgSearchBy.UnSelect(dtgSearchBy.CurrentRowIndex)
            dtgSearchBy.Select(dtgSearchBy.CurrentRowIndex)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub dtgSearchBy_Navigate(ByVal sender As System.Object, ByVal ne As System.Windows.Forms.NavigateEventArgs) Handles dtgSearchBy.Navigate
    End Sub
#End Region

End Class
