' Provides a drop-down button tied to a related edit control that opens one of two pop-up forms, a
' data grid or a tree view, chosen by Type. A click, or F4 in the related control, runs
' p_ShowDropDownTable: it checks that the control is editable, raises BeforeClick or ClickOnEmpty
' so the host can supply data, then places the pop-up with p_SetDataGridBounds and toggles it.
' Most properties are stored on the two pop-ups built in the constructor. DataSource and
' DataObject route by the current Type, so set Type first. Two helpers raise the selection events
' and return the handler's Cancel choice.
Imports System.ComponentModel


''' <summary>
''' Makes BeforeClick the event the designer wires up when the control is double-clicked.
''' </summary>
<System.ComponentModel.DefaultEvent("BeforeClick")> _
Public Class DropDownTableButton
    Inherits System.Windows.Forms.UserControl
    Implements IComponentLib

    ''' <summary>
    ''' Declared WithEvents so the F4 handler follows whatever control is assigned, and a replaced
    ''' control stops being handled.
    ''' </summary>
    Friend WithEvents m_RelatedControl As System.Windows.Forms.Control

    Private m_intMaxDropDownItems As Integer
    Private m_bolShowImage As Boolean
    ''' <summary>
    ''' Both pop-ups always exist, and Type decides which one DataSource, DataObject and the show
    ''' logic use.
    ''' </summary>
    Private m_objfrmDataGrid As frmDataGrid
    Private m_objfrmTreeView As frmTreeView
    Private m_strColumnSize As String
    Private m_strColumnName As String
    Private m_szDataGridSize As Size
    Private m_strText As String
    Friend f_State As Byte
    ''' <summary>
    ''' Keeps the button's picture while ShowImage is False, so setting it back to True can restore
    ''' it.
    ''' </summary>
    Private m_imgDefaultImage As Image
    Private m_FullRowSelect As Boolean
    Private m_Maximized As Boolean

    ''' <summary>
    ''' When True, p_ShowDropDownTable skips the editability checks and events and just places and
    ''' toggles the pop-up.
    ''' </summary>
    Public m_bolInDataGrid As Boolean

    Private m_Type As enumDropDownType
    ''' <summary>
    ''' Only the expand and collapse flags are pushed to the tree form by their setters; the text
    ''' box flag is only stored.
    ''' </summary>
    Public m_bolTextBoxShow, m_bolExpandButtonShow, m_bolCollapseButtonShow As Boolean
    Public m_EmptyWhenLoad As Boolean

    Public Event OnSelected(ByVal sender As DropDownTableButton, ByVal e As DropDownTableEventArgs)
    Public Event OnSelectedTree(ByVal sender As DropDownTableButton, ByVal e As DropDownTreeViewEventArgs)
    Public Event BeforeClick(ByVal sender As DropDownTableButton, ByVal e As EventArgs)


    Public Event ClickOnEmpty(ByVal sender As DropDownTableButton)
    Public Shadows Event CurrentRowViewChanged As IComponentLib.CurrentRowViewChangedEventHandler Implements IComponentLib.CurrentRowViewChanged

    Public Enum enumDropDownType
        GridView = 0
        TreeView = 1
    End Enum

    ''' <summary>
    ''' Builds the button and both pop-ups, with the defaults the DefaultValue attributes state.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The pop-ups must exist before the property assignments below, because those setters
        ' write straight into the forms and would fail on Nothing.
        m_objfrmDataGrid = New frmDataGrid(Me)
        m_objfrmTreeView = New frmTreeView(Me)
        m_strText = String.Empty
        m_bolShowImage = True
        ' Captures the designer's image before ShowImage can clear it.
        m_imgDefaultImage = btn.Image
        ' Goes through the setter, so the grid form is sized as well as the field.
        DataGridSize = New Size(400, 222)
        ColumnName = "ID,Description"
        ColumnSize = "100,200"
        FullRowSelect = True
        ' With this default both pop-ups open over the whole working area until Maximized is
        ' turned off.
        Maximized = True
        SearchIndex = 1
        ShowTextBoxSearch = True
        ShowButtonExpandAll = True
        ShowButtonCollapseAll = True
        Type = enumDropDownType.GridView
    End Sub

    ''' <summary>
    ''' Satisfies IComponentLib; the body is empty, so calling it has no effect on this control.
    ''' </summary>
    Sub RaiseValidating(ByRef e As System.ComponentModel.CancelEventArgs) Implements IComponentLib.RaiseValidating

    End Sub

    ''' <summary>
    ''' Raises OnSelected with the given row, or Nothing when called without one, and returns
    ''' e.Cancel; it stays False unless a handler sets it, including when no handler is attached.
    ''' </summary>
    Friend Function RaisingOnSelectedEvent(Optional ByVal dRowView As System.Data.DataRowView = Nothing) As Boolean
        Dim DropEvent As New DropDownTableEventArgs(dRowView)
        RaiseEvent OnSelected(Me, DropEvent)
        Return DropEvent.Cancel
    End Function
    ''' <summary>
    ''' Same pattern as RaisingOnSelectedEvent for the tree pop-up, returning the handler's Cancel
    ''' flag.
    ''' </summary>
    Friend Function RaisingOnTreeSelectedEvent(Optional ByVal objData As DropDownTreeViewData = Nothing) As Boolean
        Dim DropEvent As New DropDownTreeViewEventArgs(objData)
        RaiseEvent OnSelectedTree(Me, DropEvent)
        Return DropEvent.Cancel
    End Function


    ''' <summary>
    ''' Set the Text Box to be related to DropDownTableButton
    ''' </summary>
    ''' <value>The control for data editing</value>
    ''' <remarks>Editing textbox which specifies the related edit control</remarks>
    <Category("DropDownTableButton Settings"), _
    Description("Set the TextBox to be related to DropDownTableButton"), _
    DefaultValue(GetType(System.Object), "Nothing")> _
    Public Property RelatedControl() As Control
        Get
            Return m_RelatedControl
        End Get
        Set(ByVal Value As Control)
            m_RelatedControl = Value
            ' Bounds are computed at once from the current Type and Maximized; the guard matters
            ' because the non-maximized path reads the related control's position and size.
            If Not Value Is Nothing Then Call Me.p_SetDataGridBounds()
        End Set
    End Property


    ''' <summary>
    ''' DropDownTableButton Text
    ''' </summary>
    ''' <remarks>Shows in the ToolTip when mouse hovers on the control</remarks>
    <Category("DropDownTableButton Settings"), _
    Description("DropDownTableButton Text"), _
    DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
    Browsable(True), _
    DefaultValue(GetType(System.Object), "Nothing")> _
    Public Overrides Property Text() As String
        Get
            Return Me.m_strText
        End Get
        Set(ByVal Value As String)
            Me.m_strText = Value
            ' The value is also shown as the inner button's caption.
            btn.Text = m_strText
        End Set
    End Property

    ''' <summary>
    ''' DataSource in datagrid of DropDownTableButton
    ''' </summary>
    ''' <remarks>Shows the datasource of Datagrid or the DropDownTableButton</remarks>
    <Category("DropDownTableButton Settings"), Browsable(False), DefaultValue(GetType(System.Object), "Nothing")> _
    Public Property DataSource() As Object
        Get
            ' Reads from whichever pop-up Type selects, so changing Type afterwards returns the
            ' other form's source.
            If Me.m_Type = enumDropDownType.GridView Then
                Return Me.m_objfrmDataGrid.dg.DataSource
            Else
                Return Me.m_objfrmTreeView.m_dataSource
            End If
        End Get
        Set(ByVal value As Object)
            ' The grid form's UnSelectBeforeBinding runs before the new source is bound.
            If Me.m_Type = enumDropDownType.GridView Then
                Me.m_objfrmDataGrid.UnSelectBeforeBinding()
                Me.m_objfrmDataGrid.dg.DataSource = value
            Else
                ' For the tree only a DataTable, or Nothing, is accepted; any other object fails
                ' the CType cast.
                Me.m_objfrmTreeView.m_dataSource = CType(value, DataTable)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Max items to Display in Grid
    ''' </summary>
    ''' <remarks>Filtering the Datagrid items result to shown</remarks>
    <Description("Max items to Display in Grid." & vbNewLine & "0 for no limit"), Category("DropDownTableButton Settings"), DefaultValue(0)> _
    Public Property MaxDropDownItems() As Integer
        Get
            Return m_intMaxDropDownItems
        End Get
        Set(ByVal Value As Integer)
            m_intMaxDropDownItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Show Image on DropDownTableButton
    ''' </summary>
    ''' <remarks>Show the image inside the DropDownTableButton</remarks>
    <Browsable(True), Description("Show Image on DropDownTableButton"), Category("DropDownTableButton Settings"), DefaultValue(True)> _
    Public Property ShowImage() As Boolean
        Get
            Return m_bolShowImage
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bolShowImage = Value
            ' True restores the saved image; False first saves whatever the button shows, then
            ' clears it.
            If m_bolShowImage Then
                Me.btn.Image = m_imgDefaultImage
            Else
                Me.m_imgDefaultImage = Me.btn.Image
                btn.Image = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Index of Data Column Field To Display
    ''' </summary>
    ''' <remarks>Return the column field related to the Column index you specify</remarks>
    <Description("Index of Data Column Field To Display"), _
    Category("DropDownTableButton Settings"), _
    DefaultValue(0)> _
    Public Property ReturnColumnIndex() As Integer
        Get
            ' The value lives on the grid form, so the getter always reflects what the form uses.
            Return m_objfrmDataGrid.m_intReturnColumnIndex
        End Get
        Set(ByVal Value As Integer)
            m_objfrmDataGrid.m_intReturnColumnIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Set the size of Grid shown on Drop Down
    ''' </summary>
    ''' <remarks>Set the size of grid when dropdown expand</remarks>
    <Description("Set the size of Grid shown on Drop Down"), Category("DropDownTableButton Settings"), DefaultValue(GetType(Size), "400, 222")> _
    Public Property DataGridSize() As Size
        Get
            Return Me.m_szDataGridSize
        End Get
        Set(ByVal Value As Size)
            ' Only an empty size of 0 by 0 falls back to 400 by 222; a size such as 0 by 150 is
            ' kept as given.
            If Value.Height = 0 And Value.Width = 0 Then
                Value = New Size(400, 222)
            End If
            Me.m_szDataGridSize = value
            Me.m_objfrmDataGrid.Size = value
        End Set
    End Property

    ''' <summary>
    ''' Set customized column name
    ''' </summary>
    <Category("DropDownTableButton Settings"), _
    Description("Set customized column name"), _
    DefaultValue("ID,Description")> _
    Public Property ColumnName() As String
        Get
            Return m_strColumnName
        End Get
        Set(ByVal Value As String)
            ' Blank or whitespace-only names fall back to the default before being copied to the
            ' grid form.
            If Value.Trim = String.Empty Then Value = "ID,Description"
            Me.m_strColumnName = Value
            Me.m_objfrmDataGrid.m_strColName = Me.m_strColumnName
        End Set
    End Property

    ''' <summary>
    ''' Define the size of the customized column
    ''' </summary>
    <Description("Define the size of the customized column"), _
    Category("DropDownTableButton Settings"), _
    Browsable(True), _
    DefaultValue("100,200")> _
    Public Property ColumnSize() As String
        Get
            Return Me.m_strColumnSize
        End Get
        Set(ByVal Value As String)
            ' The typed string is kept as given and returned by the getter, but the grid form gets
            ' it only if every comma-separated piece is numeric.
            If Value.Trim = String.Empty Then Value = "100,200"
            Me.m_strColumnSize = Value
            Dim strColumnSize_LIST() As String = Split(Me.m_strColumnSize, ",")
            Dim LENGTH As Integer = UBound(strColumnSize_LIST)
            Dim i As Integer
            ' Each numeric piece rewrites the form's value; the first non-numeric piece replaces
            ' it with the default and stops. For "120,abc" the form gets "120,abc" at index 0,
            ' then "100,200" at index 1. For "80, 150" Trim lets both pass, so the form gets "80,
            ' 150".
            For i = 0 To LENGTH Step 1
                If IsNumeric(strColumnSize_LIST(i).Trim) = False Then
                    Me.m_objfrmDataGrid.m_strColSize = "100,200"
                    Exit For
                Else
                    Me.m_objfrmDataGrid.m_strColSize = Me.m_strColumnSize
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the Properties window and passed through to the inherited property.
    ''' </summary>
    <Category("DropDownTableButton Settings"), _
       Browsable(False), _
       DefaultValue(False)> _
       Public Shadows Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal Value As Boolean)
            MyBase.CausesValidation = value
        End Set
    End Property

    <Browsable(False), _
    DefaultValue(True)> _
    Public Property FullRowSelect() As Boolean
        Get
            Return m_FullRowSelect
        End Get
        Set(ByVal Value As Boolean)
            m_FullRowSelect = value
        End Set
    End Property


    ''' <summary>
    ''' Show DropDownTableButton is Maximizing or not
    ''' </summary>
    <Description("Show DropDownTableButton is Maximizing or not"), Category("DropDownTableButton Settings"), DefaultValue(True)> _
   Public Property Maximized() As Boolean
        Get
            Return m_Maximized
        End Get
        Set(ByVal Value As Boolean)
            ' Copied to both pop-ups, and also read here by p_SetDataGridBounds to choose between
            ' full screen and dropping under the control.
            Me.m_Maximized = Value
            Me.m_objfrmDataGrid.m_Maximized = Value
            Me.m_objfrmTreeView.m_Maximized = Value
        End Set
    End Property


    ''' <summary>
    ''' Searching index for filtering
    ''' </summary>
    ''' <remarks>If you entered the textbox and you want to find what is the keyword started with.</remarks>
    <Category("DropDownTableButton Settings"), Description("Searching index for filtering." & vbNewLine & "0: filter by ID" & vbNewLine & "1: filter by DESCRIPTION"), DefaultValue(1)> _
  Public Property SearchIndex() As Integer
        Get
            ' Stored on the grid form only; by the description, 0 searches by ID and 1 by
            ' description.
            Return m_objfrmDataGrid.m_intSearchIndex
        End Get
        Set(ByVal Value As Integer)
            Me.m_objfrmDataGrid.m_intSearchIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Show DropDownTableType
    ''' </summary>
    <Description("Set DropDown Type to show"), DefaultValue(GetType(DropDownTableButton.enumDropDownType), "GridView"), Category("DropDownTableButton Settings")> _
    Property Type() As enumDropDownType
        Get
            Return m_Type
        End Get
        Set(ByVal Value As enumDropDownType)
            ' Changing Type only switches routing; the source and command already given to the
            ' other pop-up stay there.
            m_Type = Value
        End Set
    End Property
    ''' <summary>
    ''' Assigning main form name for column setting value reading
    ''' </summary>
    ''' <remarks>Assigning value to the local variable for gathering value of Column setting for grid setting</remarks>
    Public WriteOnly Property MainForm() As String
        Set(ByVal Value As String)
            ' Write-only; the name is handed to both pop-ups.
            m_objfrmDataGrid.m_strMainForm = Value
            m_objfrmTreeView.m_strMainForm = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning parent form name for collapse frmDataGrid
    ''' </summary>
    ''' <remarks>Assigning form which hold the DropDownTableButton</remarks>
    Public WriteOnly Property ParentForm() As Form
        Set(ByVal Value As Form)
            ' Write-only; the form is handed to both pop-ups.
            m_objfrmDataGrid.m_objParentForm = Value
            m_objfrmTreeView.m_objParentForm = Value
        End Set
    End Property

    Private m_DisableEdit As Boolean
    ''' <summary>
    ''' Showing either it is editable or not
    ''' </summary>
    Public Property DisableEdit() As Boolean Implements IComponentLib.DisableEdit
        Get
            Return m_DisableEdit
        End Get
        Set(ByVal Value As Boolean)
            ' p_ShowDropDownTable checks DisableEdit on the related control, not on this button.
            m_DisableEdit = Value
        End Set
    End Property

    Private m_EnterForTab As Boolean
    Public Property EnterForTab() As Boolean Implements IComponentLib.EnterForTab
        Get
            Return m_EnterForTab
        End Get
        Set(ByVal Value As Boolean)
            m_EnterForTab = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the number of decimal places allowed in the Numeric control
    ''' </summary>
    Friend m_ByteNumberOfDecimalPlaces As enumNumberOfDecimalPlaces

    Public WriteOnly Property NumberOfDecimalPlaces() As enumNumberOfDecimalPlaces
        Set(ByVal Value As enumNumberOfDecimalPlaces)
            ' Kept in the Friend field declared above.
            m_ByteNumberOfDecimalPlaces = Value
        End Set
    End Property


    ''' <summary>
    ''' Show Button for search in DropDownTreeViewButton
    ''' </summary>
    <Browsable(True), Category("DropDownTreeViewButton Settings"), DefaultValue(True), _
    Description("Show Button for Search")> _
    Public Property ShowTextBoxSearch() As Boolean
        Get
            Return m_bolTextBoxShow
        End Get
        Set(ByVal value As Boolean)
            m_bolTextBoxShow = value
        End Set
    End Property
    ''' <summary>
    ''' Show Button for Expand All
    ''' </summary>
   <Description("Show Button for Expand All"), DefaultValue(True), Category("DropDownTreeViewButton Settings")> _
    Public Property ShowButtonExpandAll() As Boolean
        Get
            Return Me.m_bolExpandButtonShow
        End Get
        Set(ByVal value As Boolean)
            Me.m_bolExpandButtonShow = value
            ' Applied to the tree form's button at once, so it takes effect even before the tree
            ' first opens.
            Me.m_objfrmTreeView.btnExpandAll.Visible = Me.m_bolExpandButtonShow
        End Set
    End Property

    ''' <summary>
    '''Show Button for Collapse All
    ''' </summary>
   <Description("Show Button for Collapse All"), DefaultValue(True), Category("DropDownTreeViewButton Settings")> _
    Public Property ShowButtonCollapseAll() As Boolean
        Get
            Return Me.m_bolCollapseButtonShow
        End Get
        Set(ByVal value As Boolean)
            Me.m_bolCollapseButtonShow = value
            Me.m_objfrmTreeView.btnCollapseAll.Visible = Me.m_bolCollapseButtonShow
        End Set
    End Property

    ''' <summary>
    '''Mapping name for fields
    ''' </summary>
    <Description("Mapping name for fields."), DefaultValue(GetType(String()), ""), Category("DropDownTreeViewButton Settings")> _
    Public Property FieldsMappingName() As String()
        Get
            ' The array is a reference type, so the tree form and callers share the same array
            ' instance.
            Return Me.m_objfrmTreeView.m_strFieldsMappingName
        End Get
        Set(ByVal value As String())
            Me.m_objfrmTreeView.m_strFieldsMappingName = value
        End Set
    End Property

    ''' <summary>
    '''To not load the grid data at first load
    ''' </summary>
    <Description("Show empty grid on first load"), DefaultValue(False), Category("DropDownTableButton Settings")> _
    Public Property EmptyWhenLoad() As Boolean
        Get
            Return Me.m_EmptyWhenLoad
        End Get
        Set(ByVal value As Boolean)
            ' Copied to both pop-ups and read by p_ShowDropDownTable to choose between BeforeClick
            ' and the schema-only load.
            Me.m_EmptyWhenLoad = value
            Me.m_objfrmDataGrid.m_EmptyWhenLoad = value
            Me.m_objfrmTreeView.m_EmptyWhenLoad = value
        End Set
    End Property
    ''' <summary>
    ''' Sets or returns the sqlcommand object 
    ''' </summary>
    <Category("DropDownTableButton Settings")> _
   <Browsable(False), DefaultValue(GetType(System.Object), "Nothing")> _
    Public Property DataObject() As SqlClient.SqlCommand
        Get
            ' Routed by Type, like DataSource.
            If Me.m_Type = enumDropDownType.GridView Then
                Return Me.m_objfrmDataGrid.m_DataObject
            Else
                Return Me.m_objfrmTreeView.m_DataObject
            End If

        End Get
        Set(ByVal Value As SqlClient.SqlCommand)
            If Me.m_Type = enumDropDownType.GridView Then
                Me.m_objfrmDataGrid.m_DataObject = Value
                ' Keeps the command text as first given; passing Nothing fails here when
                ' CommandText is read.
                Me.m_objfrmDataGrid.m_strOriginalCmdTxt = Value.CommandText
            Else
                Me.m_objfrmTreeView.m_DataObject = Value
                Me.m_objfrmTreeView.m_strOriginalCmdTxt = Value.CommandText
            End If
        End Set
    End Property


#Region " Subroutine "

    ''' <summary>
    ''' Sets DropDown grid location and size.
    ''' </summary>
    Private Sub p_SetDataGridBounds()
        ' Maximized puts the pop-up at screen point 0,0 with the primary working area's width and
        ' its height less 20; for a 1920 by 1040 working area that is 1920 by 1020.
        If Me.m_Type = enumDropDownType.GridView Then
            If Me.m_Maximized = True Then
                m_objfrmDataGrid.Location = New Point(0, 0)
                m_objfrmDataGrid.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height - 20)
            Else
                ' A maximized call may have left the grid full-screen, so the configured size is
                ' restored first.
                If (m_objfrmDataGrid.Size.Height <> m_szDataGridSize.Height) _
                    Or (m_objfrmDataGrid.Size.Width <> m_szDataGridSize.Width) Then
                    m_objfrmDataGrid.Size = m_szDataGridSize
                End If


                ' PointToScreen of 0,0 gives the related control's top-left in screen terms; the
                ' pop-up then moves down by the control's height and 2 pixels up and left. A
                ' control at 300,500 with height 20 puts the grid at 298,518.
                m_objfrmDataGrid.Location = m_RelatedControl.PointToScreen(New Point())
                m_objfrmDataGrid.Top += m_RelatedControl.Height
                m_objfrmDataGrid.Top -= 2
                m_objfrmDataGrid.Left -= 2
                ' If the bottom would pass the working area, the pop-up flips above the control.
                ' Control at y 880, height 20, grid 222 tall: top 898 gives 1120 > 1040, so top
                ' becomes 898 - 242 = 656 and the grid ends 2 pixels above the control.
                If (m_objfrmDataGrid.Top + m_objfrmDataGrid.Height > Screen.PrimaryScreen.WorkingArea.Height) Then
                    m_objfrmDataGrid.Top -= (m_objfrmDataGrid.Height + m_RelatedControl.Height)
                End If
                ' If the right edge would pass the working area, the pop-up shifts left so its
                ' right edge lines up with the control's. Left 1698, width 400, control width 150:
                ' 2098 > 1920, so left becomes 1698 - 250 = 1448.
                If (m_objfrmDataGrid.Left + m_objfrmDataGrid.Width) > Screen.PrimaryScreen.WorkingArea.Width Then
                    m_objfrmDataGrid.Left -= (m_objfrmDataGrid.Width - m_RelatedControl.Width)
                End If
            End If
        Else
            ' The tree follows the same placement, but its size is never reset, so it keeps a
            ' full-screen size from an earlier maximized call.
            If Me.m_Maximized = True Then
                m_objfrmTreeView.Location = New Point(0, 0)
                m_objfrmTreeView.Size = New Size(Screen.PrimaryScreen.WorkingArea.Width, Screen.PrimaryScreen.WorkingArea.Height - 20)
            Else
                m_objfrmTreeView.Location = m_RelatedControl.PointToScreen(New Point())
                m_objfrmTreeView.Top += m_RelatedControl.Height
                m_objfrmTreeView.Top -= 2
                m_objfrmTreeView.Left -= 2
                If (m_objfrmTreeView.Top + m_objfrmTreeView.Height > Screen.PrimaryScreen.WorkingArea.Height) Then
                    m_objfrmTreeView.Top -= (m_objfrmTreeView.Height + m_RelatedControl.Height)
                End If
                If (m_objfrmTreeView.Left + m_objfrmTreeView.Width) > Screen.PrimaryScreen.WorkingArea.Width Then
                    m_objfrmTreeView.Left -= (m_objfrmTreeView.Width - m_RelatedControl.Width)
                End If
            End If
        End If
    End Sub

#End Region

#Region " ShowDropDownTable "
    ''' <summary>
    ''' Both Click and F4 lead here, so every opening goes through the same checks. The related
    ''' control must implement IComponentLib, and unless it is a DateTimePicker it must also be a
    ''' TextBox, or the casts below fail.
    ''' </summary>
    Private Sub p_ShowDropDownTable(ByVal sender As DropDownTableButton, ByVal e As EventArgs)
        If m_RelatedControl Is Nothing Then
            Throw New Exception("There is no related control set to this DropDownTableButton.")
        End If
        If Me.m_Type = enumDropDownType.GridView Then
            ' Inside a data grid the table opens or closes directly, as the tree does below: the
            ' related control is the cell's text box, and the DataSource was given with the column.
            If m_bolInDataGrid Then
                p_SetDataGridBounds()
                m_objfrmDataGrid.Visible = Not m_objfrmDataGrid.Visible
                Exit Sub
            End If
            ' OrElse reads ReadOnly only when editing is disabled, so a related date picker that
            ' allows editing gets through. The block runs unless editing is disabled and the box is
            ' read-only at the same time.
            If ((Not DirectCast(m_RelatedControl, IComponentLib).DisableEdit) OrElse (Not CType(m_RelatedControl, TextBox).ReadOnly)) Then
                ' When not empty on load, BeforeClick runs first so a handler can fill DataSource
                ' just before the checks below decide whether to open.
                If m_EmptyWhenLoad = False Then
                    RaiseEvent BeforeClick(sender, e)
                Else
                    ' ClickOnEmpty is raised before the DataObject check, so handlers run even if
                    ' the exception follows.
                    RaiseEvent ClickOnEmpty(sender)
                    If m_objfrmDataGrid.m_DataObject Is Nothing Then
                        Throw New Exception("If ""Empty When Load"" set to TRUE, you must set DataObject to the related SqlCommand.")
                    Else
                        Dim cmd As SqlClient.SqlCommand = m_objfrmDataGrid.m_DataObject
                        ' The pop-up's searches start again from this text.
                        m_objfrmDataGrid.m_strOriginalCmdTxt = cmd.CommandText
                        ' Assigned through the DataSource property, which routes by Type, so the
                        ' grid is rebound to the table FillSchemaOnly returns.
                        sender.DataSource = FillSchemaOnly(cmd)
                    End If
                End If
            End If
            ' Without a data source nothing opens, so a BeforeClick handler that leaves DataSource
            ' as Nothing keeps the pop-up closed.
            If m_objfrmDataGrid.dg.DataSource Is Nothing Then

            ElseIf TypeOf m_RelatedControl Is DateTimePicker Then
                ' A DateTimePicker is tested on Enabled rather than ReadOnly, which is a TextBox
                ' property.
                If DirectCast(m_RelatedControl, IComponentLib).DisableEdit = False And m_RelatedControl.Enabled = True Then
                    p_SetDataGridBounds()
                    m_objfrmDataGrid.Visible = Not m_objfrmDataGrid.Visible
                End If
            ElseIf DirectCast(m_RelatedControl, IComponentLib).DisableEdit = False And CType(m_RelatedControl, TextBox).ReadOnly = False Then
                p_SetDataGridBounds()
                m_objfrmDataGrid.Visible = Not m_objfrmDataGrid.Visible
            End If
        Else
            ' The tree path matches the grid path, except that it has no DateTimePicker case and
            ' the inside-grid toggle comes last.
            If m_bolInDataGrid = False Then
                If ((Not DirectCast(m_RelatedControl, IComponentLib).DisableEdit) OrElse (Not CType(m_RelatedControl, TextBox).ReadOnly)) Then
                    If m_EmptyWhenLoad = False Then
                        RaiseEvent BeforeClick(sender, e)
                    Else
                        RaiseEvent ClickOnEmpty(sender)
                        If m_objfrmTreeView.m_DataObject Is Nothing Then
                            Throw New Exception("If ""Empty When Load"" set to TRUE, you must set DataObject to the related SqlCommand.")
                        Else
                            Dim cmd As SqlClient.SqlCommand = m_objfrmTreeView.m_DataObject
                            m_objfrmTreeView.m_strOriginalCmdTxt = cmd.CommandText
                            ' With Type set to TreeView, the DataSource setter casts this result
                            ' to DataTable.
                            sender.DataSource = FillSchemaOnly(cmd)
                        End If
                    End If
                End If
                ' An empty tree source leaves the pop-up closed.
                If m_objfrmTreeView.m_dataSource Is Nothing Then
                Else
                    If DirectCast(m_RelatedControl, IComponentLib).DisableEdit = False And _
                        CType(m_RelatedControl, TextBox).ReadOnly = False Then
                        p_SetDataGridBounds()
                        m_objfrmTreeView.Visible = Not m_objfrmTreeView.Visible
                    End If
                End If
            Else
                p_SetDataGridBounds()
                m_objfrmTreeView.Visible = Not m_objfrmTreeView.Visible
            End If
        End If
    End Sub

#End Region

#Region " m_RelatedControl KeyDown "

    Private Sub m_RelatedControl_keyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_RelatedControl.KeyDown
        Try
            If e.KeyCode = Keys.F4 Then
                ' F4 passes Nothing as the event arguments, so BeforeClick handlers get e as
                ' Nothing on this path, unlike a mouse click.
                Call p_ShowDropDownTable(Me, Nothing)
            End If
        Catch ex As Exception
            ' Exceptions from the show logic, such as a missing related control, propagate out of
            ' the key event.
            Throw ex
        End Try
    End Sub

#End Region

#Region " DropDown Button Click "
    Private Sub btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn.Click
        Try
            ' Me is passed as sender, so handlers of BeforeClick and ClickOnEmpty receive this
            ' control.
            Call p_ShowDropDownTable(Me, e)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

#Region " OnCreateControl "

    Protected Overrides Sub OnCreateControl()
        Try
            ' Runs when the control is first created, so it overrides any TabStop value set
            ' earlier, and Tab moves past the button.
            Me.TabStop = False
            MyBase.OnCreateControl()


        Catch ex As Exception
            Throw ex

        End Try
    End Sub

#End Region


End Class
