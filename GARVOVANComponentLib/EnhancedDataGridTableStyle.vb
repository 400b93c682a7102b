' Builds DataGrid column styles whose text cells can carry a small button that opens a list, grid,
' tree or date popup, and passes the popup's selection back to the column as events.
' AddColumnStyle creates each column. For popup types, it docks a button from CreateDialogButton
' inside the column's TextBox and wires its Click to one of the handlers. Each handler climbs from
' the button to the grid through Parent.Parent and reads the current column from TableStyles(0).
' It leaves when the grid or column is read-only, lets the column raise its own events through
' PerformClick, and then places the popup under the cell. The column's DataSource setter hands its
' data to that button, so DataSource may be set only after AddColumnStyle has created a popup-type
' column.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class EnhancedDataGridTableStyle
    Inherits System.Windows.Forms.DataGridTableStyle

    ''' <summary>
    ''' Chooses what AddColumnStyle builds: grdText gives a plain text column, grdBoolean a
    ''' check-box column, and the other four a text column with a docked popup button.
    ''' </summary>
    Enum enumType
        grdText
        grdBoolean
        grdComboBox
        grdDropDown
        grdDropDownTree
        grdDate
    End Enum

    Public Sub New( _
        ByVal objBackColor As Color, _
        ByVal objAlternatingBackColor As Color, _
        Optional ByVal bolRowHeadersVisible As Boolean = False)

        Me.BackColor = objBackColor
        Me.AlternatingBackColor = objAlternatingBackColor
        RowHeadersVisible = bolRowHeadersVisible
    End Sub

    Public Sub New()
        Me.New(Color.White, Color.Gainsboro, False)
    End Sub

    ''' <summary>
    ''' Appends one column style to GridColumnStyles, so columns appear in call order. intWidth is
    ''' applied as given, so a call that omits it adds a column of zero width. strFormat is ignored
    ''' for grdBoolean.
    ''' </summary>
    Public Sub AddColumnStyle( _
        ByVal strMappingName As String, _
        ByVal strHeaderText As String, _
        Optional ByVal intWidth As Integer = 0, _
        Optional ByVal strFormat As String = "", _
        Optional ByVal IsReadOnly As Boolean = False, _
        Optional ByVal colType As enumType = enumType.grdText)


        Select Case colType
            Case enumType.grdText
                Dim txtCol As New EnhancedDataGridTextColumn()

                txtCol.MappingName = strMappingName
                txtCol.HeaderText = strHeaderText
                txtCol.Width = intWidth
                txtCol.Format = strFormat
                txtCol.ReadOnly = IsReadOnly

                GridColumnStyles.Add(txtCol)

            Case enumType.grdBoolean
                Dim boolCol As New DataGridBoolColumn()

                boolCol.MappingName = strMappingName
                boolCol.HeaderText = strHeaderText
                boolCol.Width = intWidth
                ' With nulls disallowed, the check box toggles only between True and False and has
                ' no indeterminate state.
                boolCol.AllowNull = False
                boolCol.TrueValue = True
                boolCol.FalseValue = False
                boolCol.Alignment = HorizontalAlignment.Center
                boolCol.ReadOnly = IsReadOnly

                GridColumnStyles.Add(boolCol)

            Case enumType.grdComboBox, enumType.grdDropDown, enumType.grdDropDownTree
                Dim EditCol As New EnhancedDataGridTextColumn()

                EditCol.MappingName = strMappingName
                EditCol.HeaderText = strHeaderText
                EditCol.Width = intWidth
                EditCol.Format = strFormat
                EditCol.ReadOnly = IsReadOnly


                ' Upper-casing applies to grdDropDown and grdDropDownTree only; grdComboBox keeps
                ' the case as typed.
                If colType = enumType.grdDropDown Or _
                    colType = enumType.grdDropDownTree Then

                    EditCol.TextBox.CharacterCasing = CharacterCasing.Upper
                End If

                ' The button becomes the TextBox's first child control, and the column's
                ' DataSource setter later finds it again as TextBox.Controls(0).
                Dim BtnDialog As MyButton = CreateDialogButton()
                EditCol.TextBox.Controls.Add(BtnDialog)

                If colType = enumType.grdComboBox Then
                    AddHandler BtnDialog.Click, AddressOf p_BtnDialog_Click
                ElseIf colType = enumType.grdDropDown Then
                    AddHandler BtnDialog.Click, AddressOf p_ddtBtnDialog_Click
                Else
                    AddHandler BtnDialog.Click, AddressOf p_ddtBtnTreeDialog_Click
                End If

                GridColumnStyles.Add(EditCol)

            Case enumType.grdDate
                Dim DateCol As New EnhancedDataGridTextColumn()

                DateCol.MappingName = strMappingName
                DateCol.HeaderText = strHeaderText
                DateCol.Width = intWidth
                DateCol.Format = strFormat
                DateCol.ReadOnly = IsReadOnly


                Dim BtnDate As MyButton = CreateDialogButton()
                DateCol.TextBox.Controls.Add(BtnDate)

                AddHandler BtnDate.Click, AddressOf p_BtnDate_Click

                GridColumnStyles.Add(DateCol)
        End Select

    End Sub

    ''' <summary>
    ''' Makes an 18-pixel-wide button, docked to the right edge of a cell TextBox and as tall as
    ''' PreferredRowHeight. Each call reads the icon again from ButtonIcon.ico in the images folder
    ''' under the startup path. Image.FromFile throws if that file is missing, so popup-type columns
    ''' cannot be added without it.
    ''' </summary>
    Public Function CreateDialogButton() As MyButton
        Dim btn As New MyButton()

        btn.Dock = DockStyle.Right
        btn.Cursor = Cursors.Hand
        btn.Width = 18
        btn.Height = PreferredRowHeight
        btn.BackColor = SystemColors.Control
        btn.Image = Image.FromFile(System.IO.Path.Combine(Application.StartupPath, "images", "ButtonIcon.ico"))
        btn.ImageAlign = ContentAlignment.MiddleCenter

        Return btn
    End Function


    Private Sub p_BtnDialog_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            p_ShowCellDialog(CType(sender, MyButton))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub p_ddtBtnDialog_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            p_ShowDropDownDialog(CType(sender, MyButton))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub p_BtnDate_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The button sits in the cell TextBox, which sits in the grid, so Parent.Parent is the
            ' grid; it must be an EnhancedDataGrid2.
            Dim DataGrid As EnhancedDataGrid2 = sender.Parent.Parent

            If DataGrid.ReadOnly Then Exit Sub

            Dim cols As GridColumnStylesCollection = DataGrid.TableStyles(0).GridColumnStyles
            Dim cel As DataGridCell = DataGrid.CurrentCell
            ' The current column is looked up in the first table style only, so these handlers
            ' work against a grid that shows this single style.
            Dim col As EnhancedDataGridTextColumn = cols(cel.ColumnNumber)
            If col.GetType Is GetType(DataGridBoolColumn) Then Exit Sub

            If col.ReadOnly Then Exit Sub

            ' Attach the Calendar control

            Dim DatePicker As New frmDataGridDatePicker()
            DatePicker.RelatedControl = sender.Parent
            ' PointToScreen(Nothing) converts the point (0, 0), giving the TextBox's top-left
            ' corner in screen coordinates. The block that follows drops the popup to overlap the
            ' cell's bottom edge by 2 pixels and moves it 2 pixels left.
            DatePicker.Location = sender.Parent.PointToScreen(Nothing)

            With DatePicker
                .Top += sender.Parent.Height - 2
                .Left -= 2

                ' A popup that would pass the bottom of the primary screen's working area moves
                ' above the cell. Example: a 20-pixel TextBox at screen y 700 with a 120-pixel
                ' popup gives Top 718. Since 838 exceeds a 768 area, Top becomes 718 - 140 = 578,
                ' and the popup ends at 698, just above the cell.
                If .Top + .Height > Screen.PrimaryScreen.WorkingArea.Height Then
                    .Top -= (.Height + sender.Parent.Height)
                End If

                ' Past the right edge, the popup shifts left by its width minus the cell width, so
                ' its right edge lines up with the cell's. Example: Left 898, width 200 and cell
                ' width 80 on a 1024 area give 898 - 120 = 778.
                If .Left + .Width > Screen.PrimaryScreen.WorkingArea.Width Then
                    .Left -= (.Width - sender.Parent.Width)
                End If
            End With

            DatePicker.Visible = True
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub p_ddtBtnTreeDialog_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            p_ShowDropDownTreeDialog(CType(sender, MyButton))
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Opens a list-box popup over the button's DataSource, which is cast to a DataTable. Its first
    ''' column serves as both displayed text and value.
    ''' </summary>
    Private Sub p_ShowCellDialog(ByVal btn As MyButton)
        Dim DataGrid As EnhancedDataGrid2 = btn.Parent.Parent

        If DataGrid.ReadOnly Then Exit Sub

        Dim cols As GridColumnStylesCollection = DataGrid.TableStyles(0).GridColumnStyles
        Dim cel As DataGridCell = DataGrid.CurrentCell
        Dim col As EnhancedDataGridTextColumn = cols(cel.ColumnNumber)
        If col.GetType Is GetType(DataGridBoolColumn) Then Exit Sub

        If col.ReadOnly Then Exit Sub

        ' PerformClick runs before the data is read, so BeforeClick or ClickOnEmpty handlers, or
        ' the schema fill, can set the column's DataSource. That DataSource is also passed on to
        ' this button.
        col.PerformClick(col)


        Dim dv As DataView = DataGrid.DataSource
        Dim row As DataRowView = dv.Item(DataGrid.CurrentRowIndex)

        ' A row still being added is committed with EndEdit, then BeginEdit reopens editing on the
        ' same cell. The row is therefore no longer pending when the popup opens.
        If row.IsNew Then
            row.EndEdit()
            BeginEdit(col, DataGrid.CurrentRowIndex)
        End If

        Dim combo As New frmDataGridComboBox
        combo.RelatedControl = btn.Parent
        combo.lstBox.DataSource = btn.DataSource
        combo.lstBox.DisplayMember = CType(btn.DataSource, DataTable).Columns(0).ColumnName
        combo.lstBox.ValueMember = CType(btn.DataSource, DataTable).Columns(0).ColumnName
        ' Width is fixed at 200, and height grows 7 pixels per row over a 50-pixel base; a 10-row
        ' table gives 200 by 120.
        combo.Size = New Size(200, 50 + (CType(btn.DataSource, DataTable).Rows.Count * 7))
        combo.Location = btn.Parent.PointToScreen(Nothing)

        With combo
            .Top += btn.Parent.Height - 2
            .Left -= 2

            ' Same placement rule as the date picker: flipped above the cell when it would leave
            ' the bottom of the working area.
            If .Top + .Height > Screen.PrimaryScreen.WorkingArea.Height Then
                .Top -= combo.Height + btn.Parent.Height
            End If

            If .Left + .Width > Screen.PrimaryScreen.WorkingArea.Width Then
                .Left -= (.Width - btn.Parent.Width)
            End If
        End With

        If Not col.ReadOnly Then combo.Visible = True
    End Sub

    ''' <summary>
    ''' Opens the grid popup, copying the column's form, size, search and return-column settings
    ''' into it and subscribing p_OnSelected to its OnSelected event. Nothing opens when the column
    ''' still has no DataSource after PerformClick.
    ''' </summary>
    Private Sub p_ShowDropDownDialog(ByVal btn As MyButton)
        Dim DataGrid As EnhancedDataGrid2 = CType(btn.Parent.Parent(), EnhancedDataGrid2)

        If DataGrid.ReadOnly Then Exit Sub

        Dim cols As GridColumnStylesCollection = DataGrid.TableStyles(0).GridColumnStyles
        Dim cel As DataGridCell = DataGrid.CurrentCell
        Dim col As EnhancedDataGridTextColumn = CType(cols(cel.ColumnNumber), EnhancedDataGridTextColumn)

        If col.GetType Is GetType(DataGridBoolColumn) Then Exit Sub

        If col.ReadOnly Then Exit Sub

        col.PerformClick(col)

        If col.DataSource Is Nothing Then Exit Sub

        Dim dv As DataView = CType(DataGrid.DataSource, DataView)
        Dim row As DataRowView = dv.Item(DataGrid.CurrentRowIndex)

        If row.IsNew Then
            row.EndEdit()
            BeginEdit(col, DataGrid.CurrentRowIndex)
        End If

        Dim combo As New frmDataGrid()

        AddHandler combo.OnSelected, AddressOf p_OnSelected

        combo.m_objParentForm = col.ParentForm
        combo.m_strMainForm = col.MainForm
        combo.m_strColSize = col.ColumnSize
        combo.m_strColName = col.ColumnName
        combo.m_intSearchIndex = col.SearchIndex
        combo.m_intReturnColumnIndex = col.ReturnColumnIndex

        ' The popup takes the column's DataGridSize, which is 400 by 222 unless changed; a
        ' maximized popup overrides it.
        combo.Size = col.DataGridSize
        combo.DGSource = btn.DataSource
        combo.m_Maximized = col.Maximized
        combo.m_EmptyWhenLoad = col.EmptyWhenLoad
        combo.m_DataObject = col.DataObject
        combo.m_strOriginalCmdTxt = col.m_strOriginalCmdTxt
        combo.RelatedControl = btn.Parent

        ' A maximized popup starts at the screen's top-left corner and spans the working area's
        ' width, with a height 20 pixels less than the area's.
        If combo.m_Maximized Then
            combo.Location = New Point(0, 0)
            combo.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height - 20)
        Else
            combo.Location = btn.Parent.PointToScreen(Nothing)

            With combo
                .Top += btn.Parent.Height - 2
                .Left -= 2

                If .Top + .Height > Screen.PrimaryScreen.WorkingArea.Height Then
                    .Top -= (.Height + btn.Parent.Height)
                End If

                If .Left + .Width > Screen.PrimaryScreen.WorkingArea.Width Then
                    .Left -= (.Width - btn.Parent.Width)
                End If
            End With
        End If

        combo.Visible = True
    End Sub

    ''' <summary>
    ''' Tree counterpart of p_ShowDropDownDialog, with the same checks and row commit. It fills a
    ''' frmTreeView from the button's DataSource as a DataTable, skips the column-size, search and
    ''' return-column settings, and wires the popup to p_OnSelectedTree.
    ''' </summary>
    Private Sub p_ShowDropDownTreeDialog(ByVal btn As MyButton)
        Dim DataGrid As EnhancedDataGrid2 = CType(btn.Parent.Parent(), EnhancedDataGrid2)

        If DataGrid.ReadOnly Then Exit Sub

        Dim cols As GridColumnStylesCollection = DataGrid.TableStyles(0).GridColumnStyles
        Dim cel As DataGridCell = DataGrid.CurrentCell
        Dim col As EnhancedDataGridTextColumn = CType(cols(cel.ColumnNumber), EnhancedDataGridTextColumn)

        If col.GetType Is GetType(DataGridBoolColumn) Then Exit Sub

        If col.ReadOnly Then Exit Sub

        col.PerformClick(col)

        If col.DataSource Is Nothing Then Exit Sub

        Dim dv As DataView = CType(DataGrid.DataSource, DataView)
        Dim row As DataRowView = dv.Item(DataGrid.CurrentRowIndex)

        If row.IsNew Then
            row.EndEdit()
            BeginEdit(col, DataGrid.CurrentRowIndex)
        End If

        Dim combo As New frmTreeView()

        AddHandler combo.OnSelected, AddressOf p_OnSelectedTree

        combo.m_objParentForm = col.ParentForm
        combo.m_strMainForm = col.MainForm

        combo.DGSource = CType(btn.DataSource, DataTable)
        combo.m_Maximized = col.Maximized
        combo.m_EmptyWhenLoad = col.EmptyWhenLoad
        combo.m_DataObject = col.DataObject
        combo.m_strOriginalCmdTxt = col.m_strOriginalCmdTxt
        combo.RelatedControl = btn.Parent

        If combo.m_Maximized Then
            combo.Location = New Point(0, 0)
            combo.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height - 20)
        Else
            combo.Location = btn.Parent.PointToScreen(Nothing)

            With combo
                .Top += btn.Parent.Height - 2
                .Left -= 2

                If .Top + .Height > Screen.PrimaryScreen.WorkingArea.Height Then
                    .Top -= (.Height + btn.Parent.Height)
                End If

                If .Left + .Width > Screen.PrimaryScreen.WorkingArea.Width Then
                    .Left -= (.Width - btn.Parent.Width)
                End If
            End With
        End If

        combo.Visible = True
    End Sub

    ''' <summary>
    ''' The event's sender is cast to EnhancedDataGrid2. The target column is read from the grid's
    ''' current cell when the selection arrives, and that column then raises its OnSelect event.
    ''' </summary>
    Private Sub p_OnSelected(ByVal sender As Object, ByVal e As DropDownTableEventArgs)
        Dim col As EnhancedDataGridTextColumn = CType(CType(sender, EnhancedDataGrid2).TableStyles(0).GridColumnStyles( _
            CType(sender, EnhancedDataGrid2).CurrentCell.ColumnNumber), EnhancedDataGridTextColumn)

        col.PerformOnSelect(col, e)
    End Sub

    Private Sub p_OnSelectedTree(ByVal sender As Object, ByVal e As DropDownTreeViewEventArgs)
        Dim col As EnhancedDataGridTextColumn = CType(CType(sender, EnhancedDataGrid2).TableStyles(0).GridColumnStyles( _
            CType(sender, EnhancedDataGrid2).CurrentCell.ColumnNumber), EnhancedDataGridTextColumn)

        col.PerformOnSelectTree(col, e)
    End Sub

    ''' <summary>
    ''' Finds a column by MappingName, ignoring case and surrounding spaces. Only columns whose
    ''' exact type is EnhancedDataGridTextColumn are compared, so check-box columns and subclasses
    ''' are skipped. Returns Nothing when none matches; with repeated names, the first one wins.
    ''' </summary>
    Public Function GetDataGridColumnStyle(ByVal strColumnName As String) As EnhancedDataGridTextColumn
        Dim intIndex As Integer

        For intIndex = 0 To GridColumnStyles.Count - 1
            If GridColumnStyles(intIndex).GetType Is GetType(EnhancedDataGridTextColumn) Then

                Dim dtGridcol As EnhancedDataGridTextColumn = _
                    CType(GridColumnStyles(intIndex), EnhancedDataGridTextColumn)

                If dtGridcol.MappingName.Trim.ToUpper = strColumnName.Trim.ToUpper Then
                    Return dtGridcol
                End If
            End If
        Next

        Return Nothing
    End Function
End Class

''' <summary>
''' Text column that holds the settings the popups read and the popup button's data. Its events let
''' the owning form supply data and receive selections. The Perform methods exist because a VB event
''' can only be raised inside its own class, so EnhancedDataGridTableStyle raises these events
''' through them.
''' </summary>
Public Class EnhancedDataGridTextColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn

    Public Event BeforeClick(ByVal sender As EnhancedDataGridTextColumn)
    Public Event OnSelect(ByVal sender As EnhancedDataGridTextColumn, ByVal e As DropDownTableEventArgs)
    Public Event OnSelectTree(ByVal sender As EnhancedDataGridTextColumn, ByVal e As DropDownTreeViewEventArgs)
    Public Event Validating(ByVal sender As EnhancedDataGridTextColumn, ByVal e As CancelEventArgs)
    Public Event ClickOnEmpty(ByVal sender As EnhancedDataGridTextColumn)
    Public MainForm As String
    Public ParentForm As System.Windows.Forms.Form


    Public ColumnSize As String
    Public ColumnName As String
    Public DataGridSize As Size = New Size(400, 222)
    Public SearchIndex As Integer
    Public ReturnColumnIndex As Integer
    Friend isNumCol As Boolean
    Friend Maximized As Boolean

    Public EmptyWhenLoad As Boolean
    ''' <summary>
    ''' Command used when EmptyWhenLoad is set. PerformClick copies its CommandText into
    ''' m_strOriginalCmdTxt, and the popup forms receive that text.
    ''' </summary>
    Public DataObject As SqlCommand
    Public m_strOriginalCmdTxt As String

    Private m_DataSource As Object
    ''' <summary>
    ''' Setting the data also hands it to the popup button, found as TextBox.Controls(0). For a
    ''' column created without a button, that lookup or cast throws.
    ''' </summary>
    Public Property DataSource() As Object
        Get
            Return m_DataSource
        End Get
        Set(ByVal Value As Object)
            m_DataSource = Value

            Dim BtnDialog As MyButton
            BtnDialog = CType(TextBox.Controls.Item(0), MyButton)

            BtnDialog.DataSource = m_DataSource

        End Set
    End Property

    ''' <summary>
    ''' Adds column widths from the first column up to and including the one whose MappingName
    ''' matches this column. X is therefore this column's right edge, measured from the first
    ''' column, and Y is always 0. Example: with widths 50, 80 and 100 and this column second, the
    ''' result is (130, 0). With no match, X is the sum of all widths.
    ''' </summary>
    Public Function GetLocation() As Point
        Dim locX As Integer

        With DataGridTableStyle
            Dim intIndex As Integer

            locX = 0

            For intIndex = 0 To .GridColumnStyles.Count - 1
                Dim col As DataGridColumnStyle = .GridColumnStyles(intIndex)
                locX += col.Width

                If col.MappingName.Trim.ToUpper = MappingName.Trim.ToUpper Then Exit For
            Next
        End With

        Return New Point(locX, 0)
    End Function

    ''' <summary>
    ''' Without EmptyWhenLoad, BeforeClick lets the form set DataSource before a popup reads it.
    ''' With EmptyWhenLoad, ClickOnEmpty is raised before DataObject is checked, so a handler can
    ''' still assign the command. The column then saves the command's text and sets DataSource to
    ''' the FillSchemaOnly result, which the setter passes to the button.
    ''' </summary>
    Friend Sub PerformClick(ByVal sender As EnhancedDataGridTextColumn)
        If Not EmptyWhenLoad Then
            RaiseEvent BeforeClick(sender)
        Else
            RaiseEvent ClickOnEmpty(sender)

            If DataObject Is Nothing Then
                Throw New Exception("If ""Empty When Load"" set to TRUE, you must set DataObject to the related SqlCommand.")
            End If

            m_strOriginalCmdTxt = DataObject.CommandText
            sender.DataSource = FillSchemaOnly(DataObject)
        End If
    End Sub

    Friend Sub PerformOnSelect(ByVal sender As EnhancedDataGridTextColumn, ByVal e As DropDownTableEventArgs)
        RaiseEvent OnSelect(sender, e)
    End Sub

    Friend Sub PerformOnSelectTree(ByVal sender As EnhancedDataGridTextColumn, ByVal e As DropDownTreeViewEventArgs)
        RaiseEvent OnSelectTree(sender, e)
    End Sub

    Friend Sub PerformValidating(ByVal sender As EnhancedDataGridTextColumn, ByVal e As CancelEventArgs)
        RaiseEvent Validating(sender, e)
    End Sub
End Class
