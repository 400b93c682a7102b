Imports System.ComponentModel
Imports GARVOVAN.ComponentLib.ComponentLibConstant
Imports DropDownTableButton

#Region "Class: EnhancedDataGrid"
''' <summary>
''' This class wrapped the <see cref="System.Windows.Forms.DataGrid">DataGrid</see> class. 
''' </summary>
''' <remarks>
''' This class has the similar functions as the <see cref="System.Windows.Forms.DataGrid">DataGrid</see> class.
''' It also modified some propeties, events and functions for certain special requirement.
''' <list type="bullet">
''' <listheader> -This class provides these Functionality:- </listheader>
''' <item>Table data source selection</item>
''' <item>Synchronise with data navigation</item>
''' <item>Keep navigated data in synchronisation even when IsEdittingCurrentRowView = true</item>
''' <item>Autocreate of standard column style based upon data source (auto-determine appropriate column style for given datatype)</item>
''' <item>Autoset numbers to 2 decimal place</item>
''' <item>Ability to manually add in more column of different styles (can be added before or after autocreate column from data source)</item>
''' <item>Provide easy way to bring the different types of control into the cell.</item>
''' <item>Autocreate bound ComboBox list for Table's Column DataType and dataSource exist</item>
''' <item>Properties to Enable/Disable grouping |, Boolean ClickOnce, AutoAdjustColumnWidth, Enable/Disable Editing</item>
''' <item>Method to ApplyColumnStyleSetting throughout any object class.</item>
''' <item>Goto spefic row.</item>
''' </list>
''' <note type="note">ReadOnly for each <see cref="System.Windows.Forms.DataGridColumnStyle">DataGridColumnStyle</see>
''' can be enforced when you shifted the current cursor focused point to other column if the ReadOnly properties for DataGridColumnStyle
''' = False even thought you had set the property for DataGridTableStyle ColumnStyle ReadOnly = True.
''' </note>
''' </remarks>
''' <seealso cref="System.Windows.Forms.DataGridTextBoxColumn">DataGridTextBoxColumn</seealso>
''' <seealso cref="System.Windows.Forms.DataGridBoolColumn">DataGridBoolColumn</seealso>
''' <seealso cref="System.Windows.Forms.DataGridLineStyle">DataGridLineStyle</seealso>
<DefaultEvent("CurrentRowViewChanged"), _
 ToolboxBitmap(GetType(DataGrid))> _
Public Class EnhancedDataGrid
    Inherits DataGrid
    Implements IComponentLib

#Region " Private Variables"
#Region " BASE SETTING "
#Region " STATIC VARIABLE "
    Friend WithEvents cmnColHeader As ContextMenu
    Friend WithEvents cmnMnuItmHide As MenuItem
    Friend WithEvents cmnMnuItmUnhide As MenuItem
    Private WithEvents ddtBtn As DropDownTableButton
#End Region
#Region " DYNAMIC VARIABLE "
    ''' <summary>
    ''' These are parallel per-row colour lists. m_TempRowColor is the copy used to restore
    ''' colours after a rebind.
    ''' </summary>
    Private m_RowColor As New ArrayList, m_TempRowColor As New ArrayList
    Private m_dts As DataTableCollection = New DataTableCollection
    Private m_hitTestGrid As HitTestInfo
    Private m_objCM As CurrencyManager
    Private m_dvSource As DataView
    ''' <summary>
    ''' Decimal columns use two places unless NumberOfDecimalPlaces is set.
    ''' </summary>
    Private m_ByteNumberOfDecimalPlaces As enumNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Two
    Private m_BoolClickOnce As Boolean = False
    Private m_AllowDelete As Boolean = False
    Private m_AutoAdjustColumnWidth As Boolean = False
    Private m_strColSelected As String
    Private m_strColHeader As String
    ''' <summary>
    ''' This is the 1-based position of the current row, or 0 for an empty list.
    ''' </summary>
    Public m_intPosition As Integer

    Private m_DisableOnEdit As Boolean = True
    Private m_DisableEdit As Boolean = False
    Private m_EnterForTab As Boolean = True
#End Region
    Private tltColHeader As ToolTip			' declare ToolTip control variable 
    Private autoBooleanColumnTableStyle As DataGridBoolColumn
    Private autoTextBoxColumnTableStyle As DataGridTextBoxColumn
#End Region

#Region " COMBO_DATE COLUMN "
    Public DateTimePicker As New DateTimePicker
    Public ComboBox As New ComboBox
#End Region

    Public DataGridColumnStyles As New ArrayList
    Private m_ColumnWidth() As Integer
    Private m_ColumnWidthInPercent() As Byte
    ''' <summary>
    ''' -1 means the current cell does not hold a Boolean value.
    ''' </summary>
    Private m_CurrentRowColumn As Integer = -1
    Private m_bolOnFirstClick As Boolean = True
    Public Event CurrentRowViewChanged(ByVal currentRowView As DataRowView) Implements IComponentLib.CurrentRowViewChanged
    Enum GridFieldType
        grdText = 0
        grdBoolean = 1
        grdComboBox = 2
        grdButton = 3
        grdDateTimePicker = 4
        grdHyperlink = 5
        grdDropDownTable = 6
    End Enum
#End Region

#Region " CONSTRUCTOR "
    Public Sub New()
        MyBase.New()
        'Initialise ToolTip Object
        tltColHeader = New ToolTip
        With tltColHeader
            .Active = True
            ' AutomaticDelay 500 already implies these values: AutoPop 5000 (ten times),
            ' Initial 500 (equal) and Reshow 100 (a fifth). All delays are in milliseconds.
            .AutomaticDelay = 500
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .ReshowDelay = 100
            .ShowAlways = False
        End With

        cmnColHeader = New ContextMenu
        cmnMnuItmHide = New MenuItem
        cmnMnuItmUnhide = New MenuItem
        cmnColHeader.MenuItems.AddRange(New MenuItem() {cmnMnuItmHide, cmnMnuItmUnhide})
        cmnMnuItmHide.Text = "Hide"
        cmnMnuItmUnhide.Text = "Unhide"
        ' Unhide stays disabled until a column has been hidden.
        cmnMnuItmUnhide.Enabled = False
    End Sub
#End Region

#Region " PROPERTIES "

#Region " BASE PROPERTIES "
    Public Sub RaiseValidating(ByRef e As System.ComponentModel.CancelEventArgs) Implements IComponentLib.RaiseValidating
    End Sub
#End Region

#Region " PROPERTIES "
    ''' <summary>Set AutoSize DataGrid Columns Enable/Disable</summary>
    <Category("EnhancedDataGrid Settings")> _
    <Description("Set AutoSize DataGrid Columns Enable/Disable")> _
    <DefaultValue(False)> _
    Public Property AutoAdjustColumnStyle() As Boolean
        Get
            Return m_aClm
        End Get
        Set(ByVal Value As Boolean)
            m_aClm = Value
        End Set
    End Property
    Private m_aClm As Boolean = False

    ''' <summary>Set Row AutoColor Enable/Disable</summary>
    <Category("EnhancedDataGrid Settings")> _
    <Description("Set Row AutoColor Enable/Disable")> _
    <DefaultValue(True)> _
    Public Property AutoRowColor() As Boolean
        Get
            Return m_aRowColor
        End Get

        Set(ByVal Value As Boolean)
            m_aRowColor = Value
        End Set
    End Property
    Private m_aRowColor As Boolean = True

    ''' <summary>Set DataGridRow to always FullSelect</summary>
    <Category("EnhancedDataGrid Settings")> _
    <Description("Set DataGridRow to always FullSelect")> _
    <DefaultValue(True)> _
    Public Property FullRowSelect() As Boolean
        Get
            Return m_FullRowSelect
        End Get

        Set(ByVal Value As Boolean)
            ' When True, every cell change selects the whole current row.
            m_FullRowSelect = Value
        End Set
    End Property
    Private m_FullRowSelect As Boolean = True

    ''' <summary>Get/Set the color stored for the given row</summary>
    Default Public Property RowColor(ByVal rowNumber As Integer) As Color
        Get
            Return CType(m_RowColor.Item(rowNumber), Color)
        End Get

        Set(ByVal Value As Color)
            ' Only the upper bound is checked here. The index must also be inside the colour
            ' lists, or ArrayList throws ArgumentOutOfRangeException.
            If rowNumber > GetRecordCount() - 1 Then Throw New Exception("Index out of bound")
            m_RowColor.Item(rowNumber) = Value
            ' Both lists are written because DataSourceChanged copies m_TempRowColor back into
            ' m_RowColor on the next bind.
            m_TempRowColor.Item(rowNumber) = Value
        End Set
    End Property

    <Category("EnhancedDataGrid Settings")> _
    <Description("Set DataTable for DataGrid")> _
    Public Property DataTables() As DataTableCollection
        Get
            Return m_dts
        End Get

        Set(ByVal Value As DataTableCollection)
            m_dts = Value
        End Set
    End Property

    <Category("EnhancedDataGrid Settings")> _
    <DefaultValue(False), _
    Description("Enable/Disable ClickOnce for CheckBox Column Type")> _
    Public Property SingleClickForBooleanColumn() As Boolean
        Get
            Return m_BoolClickOnce
        End Get

        Set(ByVal Value As Boolean)
            m_BoolClickOnce = Value
        End Set
    End Property

    ''' <summary>Allowing DEL key to be pressed in grid</summary>
    <Category("EnhancedDataGrid Settings")> _
    <DefaultValue(False), _
    Description("Allowing DEL key to be pressed in grid")> _
    Public Property AllowDelete() As Boolean
        Get
            Return m_AllowDelete
        End Get

        Set(ByVal Value As Boolean)
            m_AllowDelete = Value
        End Set
    End Property

    ''' <summary>Automatically resize table columns when resizing the main window</summary>
    <Category("EnhancedDataGrid Settings")> _
    <DefaultValue(False), _
    Description("Automatically resize table columns when resizing the main window")> _
    Public Property AutoAdjustColumnWidth() As Boolean
        Get
            Return m_AutoAdjustColumnWidth
        End Get

        Set(ByVal Value As Boolean)
            ' Resizing uses the percents captured when styles were last applied.
            m_AutoAdjustColumnWidth = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the value indicating whether the control is disabled on editing/inserting
    ''' in the current row.
    ''' </summary>
    <Category("EnhancedDataGrid Settings")> _
    <DefaultValue(True), _
    Description("Set DataGrid is Disabled on Editing or Inserting")> _
    Public Property DisableOnEdit() As Boolean
        Get
            Return m_DisableOnEdit
        End Get

        Set(ByVal Value As Boolean)
            m_DisableOnEdit = Value
        End Set

    End Property

    Public Property DisableEdit() As Boolean Implements IComponentLib.DisableEdit
        Get
            Return m_DisableEdit
        End Get
        Set(ByVal Value As Boolean)
            m_DisableEdit = Value
        End Set
    End Property

    Public Property EnterForTab() As Boolean Implements IComponentLib.EnterForTab
        Get
            Return m_EnterForTab
        End Get
        Set(ByVal Value As Boolean)
            m_EnterForTab = Value
        End Set
    End Property

    ''' <summary>
    ''' This is read only by p_SetDefaultFormatToColumn, so it must be set before
    ''' ApplyColumnStyleSetting.
    ''' </summary>
    Public WriteOnly Property NumberOfDecimalPlaces() As enumNumberOfDecimalPlaces
        Set(ByVal Value As enumNumberOfDecimalPlaces)
            m_ByteNumberOfDecimalPlaces = Value
        End Set
    End Property
#End Region


#End Region

#Region " GO TO... FUNCTIONS "
    ''' <summary>
    ''' Get gotoN row of datagrid and perform Select
    ''' </summary>
    ''' <param name="intRowIndex">Type System.Integer target recordset</param>
    Public Sub GoToN(ByVal intRowIndex As Integer)
        'Get numbers of records
        Dim intCount As Integer = GetRecordCount()
        ' With no records, nothing is selected or moved.
        If intCount = 0 Then
        Else
            'Check if need to go to first row
            If intRowIndex < 0 Then
                intRowIndex = 0
            End If
            'Check if need to go to last row
            If intRowIndex > intCount - 1 Then
                intRowIndex = intCount - 1
            End If
            'Try to move to specified row
            UnSelect(CurrentCell.RowNumber)
            ' Setting CurrentCell fires CurrentCellChanged, which selects the row and
            ' refreshes m_intPosition.
            CurrentCell = New DataGridCell(intRowIndex, 0)
            Me.Select(CurrentCell.RowNumber)
        End If
    End Sub

    ''' <summary>
    ''' Get first row of datagrid and perform Select
    ''' </summary>
    Public Sub GoToFirst()
        UnSelect(CurrentCell.RowNumber)
        GoToN(0)
    End Sub

    ''' <summary>
    ''' Get nextrow of datagrid and perform Select
    ''' </summary>
    Public Sub GoToNext()
        UnSelect(CurrentCell.RowNumber)
        GoToN(CurrentCell.RowNumber + 1)
    End Sub

    ''' <summary>
    ''' Get previousrow of datagrid  and perform Select
    ''' </summary>
    Public Sub GoToPrevious()
        UnSelect(CurrentCell.RowNumber)
        ' From row 0 this passes -1, which GoToN clamps to 0.
        GoToN(CurrentCell.RowNumber - 1)
    End Sub

    ''' <summary>
    ''' Get last row of datagrid  and perform Select
    ''' </summary>
    Public Sub GoToLast()
        UnSelect(CurrentCell.RowNumber)
        ' With no records this passes -1, and GoToN returns at once because the count is 0.
        GoToN(GetRecordCount() - 1)
    End Sub
#End Region
    Public Function GetRecordCount() As Integer
        ' No Datasource 
        If Me.DataSource Is Nothing OrElse (TypeOf (Me.DataSource) Is DataTable AndAlso CType(Me.DataSource, DataTable).Rows.Count = 0) Then
            ' A DataTable with no rows returns 0 before DefaultView is read.
            Return 0
        End If

        If TypeOf (DataSource) Is DataTable Then
            ' The count comes from DefaultView, so a RowFilter applies. For example, 10 rows
            ' with a filter matching 3 give 3.
            Return CType(Me.DataSource, DataTable).DefaultView.Count
        ElseIf TypeOf (DataSource) Is DataView Then
            ' Any other source type falls through and returns 0.
            Return CType(Me.DataSource, DataView).Count
        End If
    End Function

    Public Function IndexOf(ByVal DataTableIndex As Integer, ByVal DisplayMember As Object) As Integer

        ' The lookup filters on column 1 (display) and returns column 0 (value) of the first
        ' matching row. No match throws.
        Dim dvFilterRows As New DataView(DataTables.Item(DataTableIndex))
        If TypeOf DisplayMember Is String Then
            Dim strKey = DataTables.Item(DataTableIndex).Columns.Item(1).ColumnName
            dvFilterRows.RowFilter = DataTables.Item(DataTableIndex).Columns.Item(1).ColumnName & " = '" & DisplayMember.Replace("'", "''") & "'"
        Else
            dvFilterRows.RowFilter = DataTables.Item(DataTableIndex).Columns.Item(1).ColumnName & " = " & DisplayMember
        End If
        If dvFilterRows.Count > 0 Then
            Return CType(dvFilterRows.Item(0).Item(0), Integer)
        End If
        Throw New Exception("Undefined Data Table")
    End Function

    Private Sub p_GridPositionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Select is called only when there is at least one record.
        If GetRecordCount() > 0 Then
            Me.Select(CurrentCell.RowNumber)
        End If
        ' The position is stored 1-based. Row 0 gives 1, and an empty list, where
        ' CurrencyManager.Position is -1, gives 0.
        m_intPosition = m_objCM.Position + 1
    End Sub


    Private Sub EnhancedDataGrid_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DataSourceChanged
        ' The view and position bound before are unhooked first, whether the source is cleared or
        ' replaced.
        If m_dvSource IsNot Nothing Then RemoveHandler m_dvSource.ListChanged, AddressOf OnListChanged
        If m_objCM IsNot Nothing Then RemoveHandler m_objCM.PositionChanged, AddressOf p_GridPositionChanged
        m_dvSource = Nothing
        RemoveHandler Me.RowHeaderClick, AddressOf EnhancedDataGrid_Click
        If DataSource IsNot Nothing Then
            Dim dvSource As DataView = Nothing
            If TypeOf (Me.DataSource) Is DataTable Then
                dvSource = CType(Me.DataSource, DataTable).DefaultView
            ElseIf TypeOf (Me.DataSource) Is DataView Then
                dvSource = CType(Me.DataSource, DataView)
            End If

            AddHandler Me.RowHeaderClick, AddressOf EnhancedDataGrid_Click
            AddHandler dvSource.ListChanged, AddressOf OnListChanged
            m_dvSource = dvSource
            ' The grid must already sit in a parent control when DataSource is set, since the
            ' parent's BindingContext supplies the CurrencyManager.
            AddHandler Me.Parent.BindingContext.Item(Me.DataSource).PositionChanged, AddressOf p_GridPositionChanged

            ' m_objCM must be set before p_GridPositionChanged runs, because that method reads
            ' m_objCM.Position.
            m_objCM = CType(Me.Parent.BindingContext.Item(Me.DataSource), CurrencyManager)
            p_GridPositionChanged(sender, e)

            ' AutoAdjustColumnStyle is read only here, so it must be set before DataSource is
            ' assigned.
            If m_aClm Then CreateAutoColumn()
            If TypeOf (Me.DataSource) Is DataTable Then
                ' With AllowNew off the grid shows no blank new-row line.
                ' AddNewToCurrentRowView turns it on and EndCurrentRowViewEdit turns it off
                ' again. OnListChanged treats AllowNew off as "not adding".
                CType(Me.DataSource, DataTable).DefaultView.AllowNew = False
            ElseIf TypeOf (Me.DataSource) Is DataView Then
                CType(Me.DataSource, DataView).AllowNew = False
            End If
            ' Editing in the grid is enabled only when AllowDelete is True.
            Me.ReadOnly = Not m_AllowDelete

            ' Binding Datagrid
            If m_TempRowColor.Count = 0 Then
                For i As Integer = 0 To GetRecordCount() - 1
                    m_RowColor.Add(Me.BackColor)
                    m_TempRowColor.Add(Me.BackColor)
                Next
            Else
                ' On later binds, m_RowColor is rebuilt from m_TempRowColor so colours set
                ' through RowColor survive the rebind.
                Dim count As Integer = m_RowColor.Count
                m_RowColor.Clear()
                For i As Integer = 0 To count - 1
                    m_RowColor.Add(m_TempRowColor.Item(i))
                Next
                For i As Integer = count To GetRecordCount() - 1
                    If count > m_TempRowColor.Count Then
                        m_TempRowColor.RemoveAt(i)
                    Else
                        m_RowColor.Add(Me.BackColor)
                        m_TempRowColor.Add(Me.BackColor)
                    End If
                Next
            End If
        End If
    End Sub

    Public Sub CreateAutoColumn(ByVal ParamArray DataTableForComboBoxItem() As DataTable)
        ' Lookup tables from any earlier call are dropped before the new ones are added.
        DataTables.Clear()
        If DataTableForComboBoxItem IsNot Nothing Then
            For index As Integer = 0 To DataTableForComboBoxItem.Length - 1
                DataTables.Add(DataTableForComboBoxItem(index))
            Next
        End If

        ' Only a DataTable source is accepted here. A DataView source makes this cast throw
        ' InvalidCastException.
        Dim dtbSource As DataTable = CType(Me.DataSource, DataTable)

        ' Construct and add table style.
        Dim tableStyle As New DataGridTableStyle
        ' The style applies to the grid only while MappingName equals the bound table's name.
        tableStyle.MappingName = dtbSource.TableName

        ' Construct and add the column styles.
        For Each col As DataColumn In dtbSource.Columns
            Dim DataGridColumnStyle As Object
            If col.DataType Is Type.GetType("System.Boolean") Then
                autoBooleanColumnTableStyle = New DataGridBoolColumn
                With autoBooleanColumnTableStyle
                    .MappingName = col.ColumnName
                    .HeaderText = col.ColumnName
                    .Width = 100
                    ' With AllowNull off, the checkbox has only two states and no
                    ' indeterminate one.
                    .AllowNull = False
                End With
                DataGridColumnStyle = autoBooleanColumnTableStyle
            Else
                autoTextBoxColumnTableStyle = New DataGridTextBoxColumn
                With autoTextBoxColumnTableStyle
                    .MappingName = col.ColumnName
                    .HeaderText = col.ColumnName
                    .Width = 100
                End With
                If col.DataType Is Type.GetType("System.DateTime") Then
                    With DateTimePicker
                        .Dock = DockStyle.Fill
                        .Cursor = Cursors.Arrow
                        .Width = autoTextBoxColumnTableStyle.Width
                        AddHandler .ValueChanged, AddressOf DataGridDateTimePicker_ValueChanged
                        AddHandler .MouseMove, AddressOf DataGridDateTimePicker_MouseMove
                    End With
                    autoTextBoxColumnTableStyle.TextBox.Controls.Add(DateTimePicker) 'COMBO_DATE COLUMN
                End If
                If DataTableForComboBoxItem IsNot Nothing Then
                    For index As Integer = 0 To DataTables.Count - 1
                        ' A column gets the combo box when its name equals a lookup table's
                        ' TableName.
                        If col.ColumnName = DataTables.Item(index).TableName Then
                            ' DataColumn rejects a DataType change once the column holds data, so a
                            ' filled column keeps its type.
                            If dtbSource.Rows.Count = 0 Then col.DataType = Type.GetType("System.String")
                            With ComboBox
                                .DropDownStyle = ComboBoxStyle.DropDownList
                                .DataSource = DataTables.Item(index)
                                ' Lookup tables hold the value in column 0 and the display
                                ' text in column 1, the same layout IndexOf expects.
                                .ValueMember = DataTables.Item(index).Columns(0).ColumnName
                                .DisplayMember = DataTables.Item(index).Columns(1).ColumnName
                                .Width = autoTextBoxColumnTableStyle.Width
                                AddHandler .SelectedIndexChanged, AddressOf DataGridComboBox_SelectedIndexChanged
                                AddHandler .MouseMove, AddressOf DataGridComboBox_MouseMove
                            End With
                            autoTextBoxColumnTableStyle.TextBox.Controls.Add(ComboBox)
                        End If
                    Next
                End If
                DataGridColumnStyle = autoTextBoxColumnTableStyle
            End If
            ' After the loop, the two auto style fields hold only the last Boolean and last
            ' text column created.
            tableStyle.GridColumnStyles.Add(DataGridColumnStyle)
        Next

        ' Add the table style to DataGrid.TableStyles collection.
        TableStyles.Add(tableStyle)
    End Sub

    ''' <summary>Automatically create DataGrid Column</summary>
    Public Sub CreateAutoColumn()
        ' Passing Nothing to the ParamArray passes Nothing as the array, which is why the
        ' overload checks for Nothing.
        CreateAutoColumn(Nothing)
    End Sub

    ''' <summary> Purpose to control DateTimePicker was ready in COMBO_DATE COLUMN </summary>
    Private Sub DataGridDateTimePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The editor controls write to the cell last found by HitTest, which is not
        ' necessarily the current cell.
        Me.Item(m_hitTestGrid.Row, m_hitTestGrid.Column) = CType(sender, DateTimePicker).Text
    End Sub

    Private Sub DataGridDateTimePicker_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        CType(sender, DateTimePicker).Value = CDate(Me.Item(m_hitTestGrid.Row, m_hitTestGrid.Column))
    End Sub

    ''' <summary> Purpose to control ComboBox was ready in COMBO_DATE COLUMN </summary>
    Private Sub DataGridComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)	'COMBO_DATE COLUMN
        Try
            Me.Item(m_hitTestGrid.Row, m_hitTestGrid.Column) = CType(sender, ComboBox).Text
        Catch ex As Exception
            ' With no cell under the last hit test, no cell is written.
        End Try
    End Sub

    Private Sub DataGridComboBox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            CType(sender, ComboBox).Text = CStr(Me.Item(m_hitTestGrid.Row, m_hitTestGrid.Column))
        Catch ex As Exception
            'Assume the mouse is moving accross the column header or in the row header 
        End Try

    End Sub

    Public Function DataGridColumnStyle(ByVal Source As String, _
                                        ByVal Text As String, _
                                        Optional ByVal Width As Integer = 0, _
                                        Optional ByVal Format As String = "", _
                                        Optional ByVal IsReadOnly As Boolean = True, _
                                        Optional ByVal Align As HorizontalAlignment = HorizontalAlignment.Left, _
                                        Optional ByVal FieldType As GridFieldType = GridFieldType.grdText, _
                                        Optional ByVal objCombo() As Object = Nothing, _
                                        Optional ByVal dtDropDownTable As DataTable = Nothing, _
                                        Optional ByVal OriginColumnName As String = "", _
                                        Optional ByVal enumType As Type = Nothing) As DataGridColumnStyle

        Select Case FieldType
            Case GridFieldType.grdText
                Dim tb As New FormattableTextBoxColumn
                With tb
                    .Format = Format
                    .TextBox.BackColor = Me.BackColor
                    .MappingName = Source
                    .HeaderText = Text
                    If Width = 0 Then
                        Dim l As New Label
                        l.Text = Text
                        .Width = l.Width
                    Else
                        .Width = Width
                    End If
                    .Alignment = Align
                    .ReadOnly = IsReadOnly
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                    .enumType = enumType
                End With
                ' The WidthChanged handler keeps the header blank while the width is 0.
                AddHandler tb.WidthChanged, AddressOf p_ColWidthChanged
                Return tb
            Case GridFieldType.grdBoolean
                Dim cb As New ClickableBooleanColumn
                With cb
                    .MappingName = Source
                    .HeaderText = Text
                    If Width = 0 Then
                        Dim l As New Label
                        l.Text = Text
                        .Width = l.Width
                    Else
                        .Width = Width
                    End If
                    .Alignment = Align
                    .ReadOnly = IsReadOnly
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                    .AllowNull = False
                End With
                AddHandler cb.WidthChanged, AddressOf p_ColWidthChanged
                Return cb
            Case GridFieldType.grdComboBox
                Dim cbCombo As New DataGridComboBoxColumn
                With cbCombo
                    .Format = Format
                    .TextBox.BackColor = Me.BackColor
                    .MappingName = Source
                    .HeaderText = Text
                    If Width = 0 Then
                        Dim l As New Label
                        l.Text = Text
                        .Width = l.Width
                    Else
                        .Width = Width
                    End If
                    .Alignment = Align
                    .ReadOnly = IsReadOnly
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                    .ColumnComboBox.Items.AddRange(objCombo)
                End With
                AddHandler cbCombo.WidthChanged, AddressOf p_ColWidthChanged
                Return cbCombo
            Case GridFieldType.grdButton
                Dim cbButton As New DataGridButtonColumn.ButtonColumn
                With cbButton
                    .Format = Format
                    .MappingName = Source
                    .HeaderText = Text
                    ' Unlike text, Boolean and combo columns, the width is taken as given
                    ' here. The default 0 makes the column count as hidden in the Unhide list.
                    .Width = Width
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                    .Font = New Font(Me.Font.FontFamily, 8)
                End With

                AddHandler cbButton.Click, AddressOf ColumnClick
                AddHandler cbButton.WidthChanged, AddressOf p_ColWidthChanged
                Return cbButton
            Case GridFieldType.grdDateTimePicker
                Dim cbDate As New DataGridDTPColumn
                With cbDate
                    .MappingName = Source
                    .HeaderText = Text
                    .Width = Width
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                    .FormatCalenderDG = DateTimePickerFormat.Custom
                    If Format.Trim() = String.Empty Then
                        ' The default shows day, abbreviated month name and four-digit year.
                        .Format = "dd-MMM-yyyy"
                    Else
                        .Format = Format
                    End If
                End With

                AddHandler cbDate.WidthChanged, AddressOf p_ColWidthChanged
                Return cbDate
            Case GridFieldType.grdHyperlink
                Dim tbHyperlink As New DataGridHyperlinkColumn
                With tbHyperlink
                    .Format = Format
                    .MappingName = Source
                    .HeaderText = Text
                    .Width = Width
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                End With
                AddHandler tbHyperlink.WidthChanged, AddressOf p_ColWidthChanged
                Return tbHyperlink
            Case GridFieldType.grdDropDownTable
                Dim tbDropDownTable As New FormattableTextBoxColumn
                With tbDropDownTable
                    .Format = Format
                    .MappingName = Source
                    .HeaderText = Text
                    .Width = Width
                    .NullText = String.Empty
                    .strColName = Text
                    .strOriginName = OriginColumnName
                End With

                ' ddtBtn holds only the button of the last drop-down table column created.
                ddtBtn = New DropDownTableButton()
                ' The button sits 20 px in from the right edge of the text box, and the right
                ' anchor keeps it there when the box resizes.
                ddtBtn.Location = New Drawing.Point(tbDropDownTable.TextBox.Location.X + tbDropDownTable.TextBox.Width - 20, tbDropDownTable.TextBox.Location.Y)
                ddtBtn.Anchor = AnchorStyles.Top Or AnchorStyles.Right
                ddtBtn.RelatedControl = tbDropDownTable.TextBox
                ddtBtn.m_bolInDataGrid = True
                ddtBtn.DataSource = dtDropDownTable
                tbDropDownTable.TextBox.Controls.Add(ddtBtn)

                AddHandler tbDropDownTable.WidthChanged, AddressOf p_ColWidthChanged
                Return tbDropDownTable
        End Select
        ' A FieldType value not handled above returns Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' The sender is late-bound and must be one of the column types built above, which expose
    ''' strColName.
    ''' </summary>
    Private Sub p_ColWidthChanged(ByVal sender As Object, ByVal e As EventArgs)
        'If the column width value set to zero. Then make the column header to 
        '  Empty
        If sender.Width = 0 Then
            sender.HeaderText = String.Empty
        Else
            sender.HeaderText = sender.strColName()
        End If
    End Sub

    Private Sub ColumnClick(ByVal sender As Object, ByVal e As DataGridButtonColumn.DataGridColumnClickArgs)
        MessageBox.Show("Row = " & e.Row.ToString())
        MessageBox.Show("Column = " & e.Column.ToString())
        MessageBox.Show(Me.Item(CType(e.Row.ToString, Integer), 2).ToString())
    End Sub

    Public Sub ApplyColumnStyleSetting(ByVal DataGridColumnStyle As ArrayList)
        Try
            Dim TempTableStyle As New DataGridTableStyle ' Create a new datagrid TableStyle

            ' Add new column to the datagrid table style
            For iIndex As Integer = 0 To DataGridColumnStyle.Count - 1
                ' Columns must be in the table style before p_SetDefaultFormatToColumn runs,
                ' since it sizes m_ColumnWidth and m_ColumnWidthInPercent from this
                ' collection. Any item that is not a DataGridColumnStyle makes the cast throw.
                TempTableStyle.GridColumnStyles.Add(CType(DataGridColumnStyle(iIndex), DataGridColumnStyle))
            Next

            ' Set the default format string for the list of column
            p_SetDefaultFormatToColumn(TempTableStyle)

            ' Hide the row header column
            TempTableStyle.RowHeadersVisible = False

            ' Setup alternating backcolor color to data grid row
            If m_aRowColor Then
                ' AutoRowColor takes effect only when styles are applied, through the
                ' alternating row colour.
                TempTableStyle.AlternatingBackColor = Color.Gainsboro
                Me.BackgroundColor = Color.White
            End If

            ' Add the new data grid column style to the table style
            Me.TableStyles.Add(TempTableStyle)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub p_SetDefaultFormatToColumn(ByVal dtgTableStyle As DataGridTableStyle)

        Dim GridColumns As GridColumnStylesCollection = dtgTableStyle.GridColumnStyles
        ' The arrays are resized on every apply. Hide, Unhide and resizing all take
        ' m_ColumnWidth.Length as the column count.
        ReDim m_ColumnWidth(GridColumns.Count - 1)
        ReDim m_ColumnWidthInPercent(GridColumns.Count - 1)

        Dim datSource As DataTable = Nothing

        If TypeOf (Me.DataSource) Is DataTable Then
            datSource = CType(Me.DataSource, DataTable)
        ElseIf TypeOf (Me.DataSource) Is DataView Then
            ' For a DataView source, column types are read from the underlying table.
            datSource = CType(Me.DataSource, DataView).Table
        End If
        ' The style applies to the grid only while MappingName equals the bound table's name.
        dtgTableStyle.MappingName = datSource.TableName

        ' Loop thrue TableStyle (Column Style) and set the column type
        For index As Integer = 0 To GridColumns.Count - 1
            Dim strOriginalColumnName As String = GridColumns(index).MappingName
            GridColumns(index).HeaderText = GridColumns(index).HeaderText.Trim()
            ' Every MappingName must name a column of the source table. A missing name yields
            ' Nothing here, and the DataType access then throws.
            If datSource.Columns.Item(strOriginalColumnName).DataType Is GetType(DateTime) Then
                If TypeOf (GridColumns(index)) Is DataGridDTPColumn Then
                    If CType(GridColumns(index), DataGridDTPColumn).Format.Trim() = String.Empty Then
                        CType(GridColumns(index), DataGridDTPColumn).Format = "dd-MMM-yyyy"
                    End If
                    ' Date-picker columns always get width 100. Text date columns get a format
                    ' and width 75 only when no format was given.
                    GridColumns(index).Width = 100
                Else
                    ' A date column that is not a DataGridDTPColumn must be a
                    ' FormattableTextBoxColumn, or this cast throws.
                    If CType(GridColumns(index), FormattableTextBoxColumn).Format.Trim = String.Empty Then
                        CType(GridColumns(index), FormattableTextBoxColumn).Format = "dd-MMM-yyyy"
                        GridColumns(index).Width = 75
                    End If
                End If
            ElseIf datSource.Columns.Item(strOriginalColumnName).DataType Is GetType(Decimal) Then
                If m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Two Then
                    ' Under a culture that groups by three, 1234.5 shows as "1,234.50". The
                    ' Three and Four settings add more decimal digits. Any other setting
                    ' leaves the format unchanged.
                    CType(GridColumns(index), FormattableTextBoxColumn).Format = "#,####0.00"
                ElseIf m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Three Then
                    CType(GridColumns(index), FormattableTextBoxColumn).Format = "#,####0.000"
                ElseIf m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.Four Then
                    CType(GridColumns(index), FormattableTextBoxColumn).Format = "#,####0.0000"
                End If

                ' The trailing "|" marks decimal columns in the header text. The check stops a
                ' second mark when styles are applied again. EnhancedDataGrid_MouseMove strips
                ' it before showing the tooltip.
                If GridColumns(index).HeaderText.EndsWith("|") = False Then
                    GridColumns(index).HeaderText &= "|"
                End If

                GridColumns(index).Alignment = HorizontalAlignment.Right
            End If
            ' The width is recorded after the date adjustments, and this is the width Unhide
            ' restores.
            m_ColumnWidth(index) = GridColumns(index).Width

            ' Each width is stored as a whole percent of the grid's width. For example, 150 px
            ' in a 600 px grid gives 25. CByte rounds to the nearest value and throws
            ' OverflowException for a column wider than 2.55 times the grid.
            m_ColumnWidthInPercent(index) = CByte(CDbl(GridColumns(index).Width) / CDbl(MyBase.Width) * 100)

        Next
    End Sub


    Private Sub EnhancedDataGrid_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If DataSource Is Nothing Then Exit Sub
        If TableStyles.Count = 0 Then Exit Sub
        Try
            Dim GridColumns As GridColumnStylesCollection = TableStyles.Item(0).GridColumnStyles
            ' m_hitTestGrid is refreshed on every move, and the editor control handlers rely
            ' on it.
            m_hitTestGrid = HitTest(e.X, e.Y)
            If m_hitTestGrid.Type = HitTestType.ColumnHeader Then
                Dim sColHeader As String = GridColumns(m_hitTestGrid.Column).HeaderText
                ' This removes the decimal-column marker so the tooltip shows only the column
                ' name.
                If sColHeader.EndsWith("|") Then sColHeader = sColHeader.Remove(sColHeader.Length - 1, 1)
                ' SetToolTip runs only when the pointer reaches a different header, not on
                ' every move within the same one.
                If m_strColHeader <> sColHeader Then
                    tltColHeader.SetToolTip(Me, sColHeader)
                End If
                m_strColHeader = sColHeader
            Else
                ' Clearing the cached header lets the same header show its tooltip again when
                ' the pointer returns.
                tltColHeader.RemoveAll()
                m_strColHeader = String.Empty
            End If

        Catch err As Exception
            Throw err
        End Try
    End Sub

    Private Sub EnhancedDataGrid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.CurrentCellChanged
        ' Resetting to -1 on every cell change keeps a column index from the previous cell
        ' from triggering a toggle.
        Me.m_CurrentRowColumn = -1
        Try
            If Me.SingleClickForBooleanColumn Then
                ' The check uses the runtime type of the cell value, so a DBNull in a Boolean
                ' column is not treated as Boolean.
                Dim strColType As String = Me.Item(Me.CurrentRowIndex, Me.CurrentCell.ColumnNumber).GetType().ToString()
                If strColType = "System.Boolean" Then
                    Me.m_CurrentRowColumn = Me.CurrentCell.ColumnNumber
                End If
                If m_CurrentRowColumn > -1 Then
                    Dim blnValue As Boolean = CBool(Me.Item(Me.CurrentRowIndex, Me.m_CurrentRowColumn))
                    If blnValue Then
                        Me.CurrentCell = New DataGridCell(Me.CurrentRowIndex, Me.m_CurrentRowColumn)
                    End If
                End If
            End If

            If m_FullRowSelect Then
                Me.Select(CurrentRowIndex)
            End If
            p_RaiseOnCurrentRowViewChanged()
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Public Function GetCurrentRowView() As DataRowView
        Try
            Dim bm As BindingManagerBase = Me.Parent.BindingContext.Item(Me.DataSource)
            Return CType(bm.Current, DataRowView)
        Catch err As Exception
            Throw err
        End Try
    End Function

    Public Function GetDataRowView(ByVal intRowIndex As Integer) As DataRowView
        Try
            Dim dv As DataView = Nothing
            If TypeOf (Me.DataSource) Is DataTable Then
                dv = CType(Me.DataSource, DataTable).DefaultView
                ' The index counts rows in the DataView's sorted and filtered order. An index
                ' out of range throws IndexOutOfRangeException.
                Return dv.Item(intRowIndex)
            ElseIf TypeOf (Me.DataSource) Is DataView Then
                dv = CType(Me.DataSource, DataView)
                Return dv.Item(intRowIndex)
            End If
        Catch err As Exception
            Throw err
        End Try
        ' Any other source type returns Nothing.
        Return Nothing
    End Function

    Public Sub DeleteCurrentRowView()
        Try
            ' Deleting triggers OnListChanged, which commits the deletion immediately.
            GetCurrentRowView().Delete()
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Public Sub AddNewToCurrentRowView()
        If TypeOf (Me.DataSource) Is DataTable Then
            ' AllowNew must be on before AddNew, because DataView.AddNew throws when it is
            ' off.
            CType(Me.DataSource, DataTable).DefaultView.AllowNew = True
        ElseIf TypeOf (Me.DataSource) Is DataView Then
            CType(Me.DataSource, DataView).AllowNew = True
        End If

        If TypeOf (Me.DataSource) Is DataTable AndAlso CType(Me.DataSource, DataTable).Rows.Count = 0 Then
            CType(Me.DataSource, DataTable).DefaultView.AllowNew = True
        End If
        Dim bm As BindingManagerBase = Me.Parent.BindingContext.Item(Me.DataSource)
        bm.AddNew()
    End Sub

    Public Sub EndCurrentRowViewEdit()
        Dim bm As BindingManagerBase = Me.Parent.BindingContext.Item(Me.DataSource)
        ' The pending row is committed first, and only then is AllowNew closed so the new-row
        ' line disappears.
        bm.EndCurrentEdit()
        If TypeOf (Me.DataSource) Is DataTable Then
            CType(Me.DataSource, DataTable).DefaultView.AllowNew = False
        ElseIf TypeOf (Me.DataSource) Is DataView Then
            CType(Me.DataSource, DataView).AllowNew = False
        End If
    End Sub

    ''' <summary>Performance the event when the current rowview changed.</summary>
    Private Sub p_RaiseOnCurrentRowViewChanged()
        ' The position is updated before the event is raised, so handlers read the current
        ' 1-based position.
        p_GridPositionChanged(Me, New EventArgs)
        RaiseEvent CurrentRowViewChanged(GetCurrentRowView())
    End Sub

    ''' <summary>This function, when listened to the ListChanged event of the given table's Default Dataview, ...</summary>
    Private Sub OnListChanged(ByVal sender As Object, ByVal args As System.ComponentModel.ListChangedEventArgs)
        If args.ListChangedType = System.ComponentModel.ListChangedType.ItemDeleted Then
            'Force deletions to be committed immediately (so that what's shown by datagrid is in-sync)
            ' Only deleted rows are committed; other pending inserts and edits stay pending. The
            ' view that raised this is the bound one, whose Table is the source table either way.
            For Each drDeleted As DataRow In m_dvSource.Table.Select("", "", DataViewRowState.Deleted)
                drDeleted.AcceptChanges()
            Next
        End If
        If args.ListChangedType = System.ComponentModel.ListChangedType.ItemChanged Then 'might not be needed (unless someone calls BindingContext.Item().EndEdit()) - most of the time, when you stop editting, this should be called, so the ListChanged gets fired.
            'Must take care that if the change is caused by us calling BeginEdit() on the datarowview
            ' then it is by the act of us deactivating it during control.Hide that it gets called with a rowversion=current
            ' Don't caught that, just the event while editing is in progress (ie versionoriginal)
            Dim drv As DataRowView = GetCurrentRowView()
            If drv.RowVersion = DataRowVersion.Original Then
                If Not drv.Row.HasVersion(DataRowVersion.Current) Then
                    'This is happening during the hide form in the middle of editing 
                    ' (due to the call to DrvInternal.BeginEdit/EndEdit)
                    ' otherwise, we won't treat this as a real notification of edit occuring
                End If
            End If
        Else
            'Only end edit if it's the current row that's being messed with
            Dim dv As DataView = Nothing
            If TypeOf (Me.DataSource) Is DataTable Then
                dv = CType(Me.DataSource, DataTable).DefaultView
            ElseIf TypeOf (Me.DataSource) Is DataView Then
                dv = CType(Me.DataSource, DataView)
            End If

            ' While a new row is being added (AllowNew on), list changes raise no
            ' CurrentRowViewChanged.
            If Not dv.AllowNew Then  'means we're in edit mode 
                p_RaiseOnCurrentRowViewChanged()
            End If
        End If
    End Sub

    Private Sub EnhancedDataGrid_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If DataSource Is Nothing Then Exit Sub
        If TableStyles.Count = 0 Then Exit Sub
        ' The two assignments move the current cell away and back, so CurrentCellChanged fires
        ' and sets m_CurrentRowColumn even though the cell ends where it started.
        If m_bolOnFirstClick AndAlso CurrentCell.ColumnNumber = 0 AndAlso CurrentCell.RowNumber = 0 Then
            'this code is for just an ansure for first click occur in inner grid for MDI forms.
            Me.CurrentCell = New DataGridCell(Me.CurrentRowIndex, Me.CurrentCell.ColumnNumber + 1)
            Me.CurrentCell = New DataGridCell(Me.CurrentRowIndex, Me.CurrentCell.ColumnNumber - 1)
        End If
        Try
            If Me.SingleClickForBooleanColumn And Me.m_CurrentRowColumn > -1 Then
                If TableStyles.Item(0).GridColumnStyles.Item(Me.m_CurrentRowColumn).ReadOnly Then
                    Exit Sub
                End If
                ' Click carries no position, so the screen-based MousePosition is converted to
                ' client coordinates for HitTest.
                Dim p As Point = Me.PointToClient(MousePosition)
                Me.m_hitTestGrid = Me.HitTest(p)


                ' The toggle happens only for a click on a data cell within the record count
                ' and in the same Boolean column. Clicks on headers or the row header do
                ' nothing.
                If Me.m_hitTestGrid.Row < Me.GetRecordCount AndAlso Me.m_hitTestGrid.Type = DataGrid.HitTestType.Cell AndAlso Me.m_hitTestGrid.Column = Me.m_CurrentRowColumn Then
                    Dim drvCondition As DataRowView = Me.GetCurrentRowView
                    Dim strColumnName As String = TableStyles.Item(0).GridColumnStyles.Item(Me.m_CurrentRowColumn).MappingName
                    ' The negated value is written through the current DataRowView, so the
                    ' change reaches the data source. A DBNull in that column makes the
                    ' Boolean cast throw.
                    drvCondition.Item(strColumnName) = Not CType(drvCondition.Item(strColumnName), Boolean)  'Update data source
                End If
            End If
            Me.Refresh()
        Catch err As Exception
            Throw err
        Finally
            ' Clearing the flag in Finally means the first-click step runs only once, even if
            ' the toggle below throws.
            m_bolOnFirstClick = False
        End Try
    End Sub

    Private Sub EnhancedDataGrid_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SizeChanged
        Try
            If m_AutoAdjustColumnWidth Then
                If TableStyles.Count = 0 Then Exit Sub
                Dim GridColumns As GridColumnStylesCollection = TableStyles.Item(0).GridColumnStyles
                Dim Index As Integer = 0

                For Each iPercent As Integer In m_ColumnWidthInPercent
                    ' Resizing with keeping the column width in percentage.
                    GridColumns(Index).Width = CInt((iPercent / 100) * MyBase.Width)
                    Index += 1
                Next
                Refresh()
            End If
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Private Sub EnhancedDataGrid_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If DataSource Is Nothing Then Exit Sub
        If TableStyles.Count = 0 Then Exit Sub
        Dim hitTest As HitTestInfo
        Try
            ' Do a hittest to figure out what has been clicked
            hitTest = Me.HitTest(e.X, e.Y)

            ' check if column = -1 and return
            If hitTest.Column = -1 Then Exit Sub

            Dim GridColumns As GridColumnStylesCollection = TableStyles.Item(0).GridColumnStyles
            Dim strColumnMappingName As String = GridColumns(hitTest.Column).MappingName
            ' check for a rightclick on the column header
            If hitTest.Type = HitTestType.ColumnHeader And e.Button = MouseButtons.Right Then
                ' The mapping name is kept so the Hide handler can look the column up by name.
                m_strColSelected = strColumnMappingName
                ' Show the context menu at the point that
                ' was right-clicked in the grid.
                cmnColHeader.Show(Me, New Point(e.X, e.Y))
            End If
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Private Sub cmnMnuItmHide_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmnMnuItmHide.Click
        If DataSource Is Nothing Then Exit Sub
        If TableStyles.Count = 0 Then Exit Sub
        Try
            'Get datagrid column definition
            Dim GridColumns As GridColumnStylesCollection = TableStyles.Item(0).GridColumnStyles
            Dim blnCanHide As Boolean = False
            ' Hiding is allowed only if some other column still has a width above 0, so the
            ' last visible column can never be hidden.
            For iDx As Integer = 0 To m_ColumnWidth.Length - 1
                If GridColumns(iDx).MappingName <> m_strColSelected Then
                    If GridColumns(iDx).Width > 0 Then blnCanHide = True
                End If
            Next
            If blnCanHide Then
                ' Width 0 is the only hidden state. p_ColWidthChanged blanks the header and
                ' p_SetUnhideItems lists the column because of it.
                GridColumns(m_strColSelected).Width = 0   ' assign column width = 0 will hide the displayed column

                ' Execute a method that added items and enable the Unhide menuitem in the 2nd level context menu.
                p_SetUnhideItems(GridColumns)
            End If
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Private Sub mnuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        If DataSource Is Nothing Then Exit Sub
        If TableStyles.Count = 0 Then Exit Sub
        Try
            'Get datagrid column definition
            Dim GridColumns As Object = TableStyles.Item(0).GridColumnStyles
            ' A column whose caption is "ALL" is treated here as the restore-all item.
            If sender.Text = "ALL" Then
                ' "ALL" restores the widths recorded when the styles were applied, not widths
                ' the user changed later.
                For iIndex As Integer = 0 To m_ColumnWidth.Length - 1 ' loop thru the column definiion and re-assign the column width                        
                    GridColumns(iIndex).Width = m_ColumnWidth(iIndex)
                Next
                ' Clear all the menu item in second level of context menu
                cmnMnuItmUnhide.MenuItems.Clear()
                cmnMnuItmUnhide.Enabled = False
            Else
                For iIndex As Integer = 0 To m_ColumnWidth.Length - 1
                    ' Columns are matched by their trimmed caption, because the menu items
                    ' carry strColName. When two columns share a caption, only the first is
                    ' restored.
                    If (GridColumns(iIndex).strColName.Trim = sender.Text.Trim) Then
                        GridColumns(iIndex).Width = m_ColumnWidth(iIndex)    ' restore the orginal column width of the selected column
                        Exit For                                    ' Bail out once the selected column is identified.
                    End If
                Next

                ' Execute a method that added items and enable the Unhide menuitem in the 2nd level context menu.					
                p_SetUnhideItems(GridColumns)

                ' p_SetUnhideItems always adds "ALL" and a separator first. A count of 2
                ' therefore means no column has width 0 any more.
                If cmnMnuItmUnhide.MenuItems.Count = 2 Then ' we already enumerate thru the hidden column list (in 2nd level context menu)
                    cmnMnuItmUnhide.MenuItems.Clear()		  ' found only 1 item in the 2nd level context menu, empty the 2nd
                    cmnMnuItmUnhide.Enabled = False		      ' level context menu and disable it.
                End If
            End If
        Catch err As Exception
            Throw err
        End Try
    End Sub

    Private Sub p_SetUnhideItems(ByVal colStyle As Object)
        ' The submenu is rebuilt from scratch each time so it matches the current widths.
        cmnMnuItmUnhide.MenuItems.Clear()
        cmnMnuItmUnhide.Enabled = False

        ' Add the ALL and SEPARATOR menuitem to the 2nd level context menu
        ' and assign an event to the ALL menuitem
        Dim mnuItemAll As MenuItem = cmnMnuItmUnhide.MenuItems.Add("ALL")
        AddHandler mnuItemAll.Click, AddressOf mnuItem_Click
        ' A MenuItem with the text "-" is drawn as a separator.
        Dim mnuItemSeparator As MenuItem = cmnMnuItmUnhide.MenuItems.Add("-")

        ' Enumerate thru the column styles collection and add the hidden 
        ' item into the 2nd level context menu. Then assign an event
        ' to that particular added item.            
        For iIndex As Integer = 0 To m_ColumnWidth.Length - 1
            ' A column counts as hidden exactly when its width is 0.
            If colStyle(iIndex).Width = 0 Then
                Dim mnuItemTemp As MenuItem = cmnMnuItmUnhide.MenuItems.Add(colStyle(iIndex).strColName)
                AddHandler mnuItemTemp.Click, AddressOf mnuItem_Click
            End If
        Next
        ' The submenu is enabled even when nothing is hidden. mnuItem_Click disables it once
        ' only "ALL" and the separator remain.
        cmnMnuItmUnhide.Enabled = True
    End Sub

End Class 'DataGrid 
#End Region 'DataGrid 
