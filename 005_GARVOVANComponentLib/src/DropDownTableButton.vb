Imports System.Data.SqlClient
Imports System.ComponentModel

''' <summary>
''' Double-clicking the control in the designer wires BeforeClick, where the data is normally
''' loaded.
''' </summary>
<DefaultEventAttribute("BeforeClick")> Public Class DropDownTableButton
    Inherits UserControl
    Implements IComponentLib

#Region "Property"
    Public Delegate Sub OnSelectedEventHandler(ByVal sender As DropDownTableButton, ByVal e As DropDownTableEventArgs)
    Public Event OnSelected As OnSelectedEventHandler

    Public Delegate Sub OnSelectedTreeEventHandler(ByVal sender As DropDownTableButton, ByVal e As DropDownTreeViewEventArgs)
    Public Event OnSelectedTree As OnSelectedTreeEventHandler

    Public Delegate Sub BeforeClickEventHandler(ByVal sender As DropDownTableButton, ByVal e As System.EventArgs)
    Public Event BeforeClick As BeforeClickEventHandler

    Public Delegate Sub ClickOnEmptyEventHandler(ByVal sender As DropDownTableButton)
    Public Event ClickOnEmpty As ClickOnEmptyEventHandler

    Public Event CurrentRowViewChanged(ByVal obj As DataRowView) Implements IComponentLib.CurrentRowViewChanged

    Public Sub RaiseValidating(ByRef e As System.ComponentModel.CancelEventArgs)

    End Sub

    Friend Function RaisingOnSelectedEvent(Optional ByVal dRowView As DataRowView = Nothing) As Boolean
        Dim Datas As New DropDownTableEventArgs(dRowView)
        RaiseEvent OnSelected(Me, Datas)
        ' Returns Cancel, so the caller can tell whether a handler vetoed the selection.
        Return Datas.Cancel
    End Function

    Friend Function RaisingOnTreeSelectedEvent(Optional ByVal objData As DropDownTreeViewData = Nothing) As Boolean
        Dim Datas As New DropDownTreeViewEventArgs(objData)
        RaiseEvent OnSelectedTree(Me, Datas)
        Return Datas.Cancel
    End Function


    Friend WithEvents m_RelatedControl As Control
    <Category("DropDownTableButton Settings"), Description("Set the TextBox to be related to DropDownTableButton"), DefaultValueAttribute(GetType(Object), "Nothing")> _
    Public Property RelatedControl() As Control
        Get
            Return m_RelatedControl
        End Get
        Set(ByVal value As Control)
            m_RelatedControl = value

            If value IsNot Nothing Then
                ' Positions the popup for whichever Type is current at this moment; it is
                ' positioned again on every show.
                p_SetDataGridBounds()
            End If
        End Set
    End Property
    <Category("DropDownTableButton Settings"), BrowsableAttribute(True), DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Visible), Description("DropDownTableButton Text"), DefaultValueAttribute(GetType(Object), "Nothing")> _
    Public Overrides Property Text() As String
        Get
            Return m_strText
        End Get
        Set(ByVal value As String)
            m_strText = value
            btn.Text = m_strText
        End Set
    End Property

    <Category("DropDownTableButton Settings"), BrowsableAttribute(False), DefaultValueAttribute(GetType(Object), "Nothing")> _
    Public Property DataSource() As Object
        Get
            ' Routes by Type, so Type must be set before DataSource or the value lands in the
            ' other popup.
            If m_Type = enumDropDownType.GridView Then
                Return m_objfrmDataGrid.dg.DataSource
            Else
                Return m_objfrmTreeView.m_dataSource
            End If
        End Get
        Set(ByVal value As Object)
            If m_Type = enumDropDownType.GridView Then
                m_objfrmDataGrid.dg.DataSource = value
            Else
                ' The tree popup only accepts a DataTable; any other object throws
                ' InvalidCastException.
                m_objfrmTreeView.m_dataSource = CType(value, DataTable)
            End If
        End Set
    End Property

    Private m_intMaxDropDownItems As Integer
    <Category("DropDownTableButton Settings"), Description("Max items to Display in Grid." & vbCrLf & _
    "0 for no limit"), DefaultValueAttribute(0)> _
    Public Property MaxDropDownItems() As Integer
        Get
            Return m_intMaxDropDownItems
        End Get
        Set(ByVal value As Integer)
            m_intMaxDropDownItems = value
        End Set
    End Property

    Private m_bolShowImage As Boolean
    <Category("DropDownTableButton Settings"), Description("Show Image on DropDownTableButton"), BrowsableAttribute(True), DefaultValueAttribute(True)> _
    Public Property ShowImage() As Boolean
        Get
            Return m_bolShowImage
        End Get
        Set(ByVal value As Boolean)
            m_bolShowImage = value
            ' Hiding stores the current image, so a later True puts the same image back.
            If m_bolShowImage Then
                btn.Image = m_imgDefaultImage
            Else
                m_imgDefaultImage = btn.Image
                btn.Image = Nothing
            End If

        End Set
    End Property

    ''' <summary>
    ''' Both popup forms must exist before any setter below that forwards to them is used.
    ''' </summary>
    Private m_objfrmDataGrid As frmDataGrid
    Private m_objfrmTreeView As frmTreeView
    <Category("DropDownTableButton Settings"), Description("Index of Data Column Field To Display"), DefaultValueAttribute(0)> _
    Public Property ReturnColumnIndex() As Integer
        Get
            Return m_objfrmDataGrid.m_intReturnColumnIndex
        End Get
        Set(ByVal value As Integer)
            m_objfrmDataGrid.m_intReturnColumnIndex = value
        End Set
    End Property

    Private m_strColumnSize As String
    Private m_strColumnName As String
    Private m_szDataGridSize As Size
    <Category("DropDownTableButton Settings"), Description("Set the size of Grid shown on Drop Down"), DefaultValueAttribute(GetType(System.Drawing.Size), "400, 222")> _
    Public Property DataGridSize() As Size
        Get
            Return m_szDataGridSize
        End Get
        Set(ByVal value As Size)
            ' 0x0 is treated as unset and replaced by the default 400x222.
            If value.Height = 0 AndAlso value.Width = 0 Then
                value = New Size(400, 222)
            End If
            m_szDataGridSize = value
            m_objfrmDataGrid.Size = m_szDataGridSize
        End Set
    End Property

    Private m_strText As String
    Friend f_State As Byte
    Private m_imgDefaultImage As Image
    <Category("DropDownTableButton Settings"), Description("Set customized column name"), DefaultValueAttribute("ID,Description")> _
    Public Property ColumnName() As String
        Get
            Return m_strColumnName
        End Get
        Set(ByVal value As String)
            ' A blank value falls back to the default column names.
            If value.Trim = "" Then
                value = "ID,Description"
            End If
            m_strColumnName = value
            m_objfrmDataGrid.m_strColName = m_strColumnName
        End Set
    End Property

    <Category("DropDownTableButton Settings"), Description("Define the size of the customized column"), BrowsableAttribute(True), DefaultValueAttribute("100,200")> _
    Public Property ColumnSize() As String
        Get
            Return m_strColumnSize
        End Get
        Set(ByVal value As String)
            If value.Trim = "" Then
                value = "100,200"
            End If
            m_strColumnSize = value
            ' If any entry is not numeric, the grid uses "100,200" while this property keeps the
            ' typed text. Example: "80,abc" makes the grid use "100,200" and ColumnSize still
            ' returns "80,abc".
            Dim str_Size() As String = Split(m_strColumnSize, ",")
            Dim int_Idx As Integer
            For int_Idx = 0 To UBound(str_Size)
                If Not IsNumeric(str_Size(int_Idx).Trim) Then
                    m_objfrmDataGrid.m_strColSize = "100,200"
                    Exit For
                Else
                    m_objfrmDataGrid.m_strColSize = m_strColumnSize
                End If

            Next

        End Set
    End Property

    <Category("DropDownTableButton Settings"), BrowsableAttribute(False), DefaultValueAttribute(False)> _
    Public Overloads Property CausesValidation() As Boolean
        Get
            Return MyBase.CausesValidation
        End Get
        Set(ByVal value As Boolean)
            MyBase.CausesValidation = value
        End Set
    End Property


    Private m_FullRowSelect As Boolean
    <BrowsableAttribute(False), DefaultValueAttribute(True)> _
    Public Property FullRowSelect() As Boolean
        Get
            Return m_FullRowSelect
        End Get
        Set(ByVal value As Boolean)
            m_FullRowSelect = value
        End Set
    End Property

    Private m_Maximized As Boolean
    <Category("DropDownTableButton Settings"), DescriptionAttribute("Show DropDownTableButton is Maximizing or not"), DefaultValueAttribute(True)> _
    Public Property Maximized() As Boolean
        Get
            Return m_Maximized
        End Get
        Set(ByVal Value As Boolean)
            m_Maximized = Value
            m_objfrmDataGrid.m_Maximized = Value
            m_objfrmTreeView.m_Maximized = Value
        End Set
    End Property

    <Category("DropDownTableButton Settings"), DefaultValue(1), Description("Searching index for filtering." & vbCrLf & _
    "0: filter by ID" & vbCrLf & _
    "1: filter by DESCRIPTION")> _
    Public Property SearchIndex() As Integer
        Get
            Return m_objfrmDataGrid.m_intSearchIndex
        End Get
        Set(ByVal value As Integer)
            m_objfrmDataGrid.m_intSearchIndex = value
        End Set
    End Property

    Public Enum enumDropDownType
        GridView
        TreeView
    End Enum
    <Category("DropDownTableButton Settings")> _
    <Description("Set DropDown Type to show")> _
    <DefaultValue(GetType(enumDropDownType), "GridView")> _
    Public Property Type() As enumDropDownType
        Get
            Return m_Type
        End Get
        Set(ByVal Value As enumDropDownType)
            m_Type = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to GridView, the first enum member.
    ''' </summary>
    Dim m_Type As enumDropDownType
    Public m_bolInDataGrid As Boolean

    ''' <summary>
    ''' Forwarded to both popups, so either Type gets the value.
    ''' </summary>
    Public WriteOnly Property MainForm() As String
        Set(ByVal Value As String)
            m_objfrmDataGrid.m_strMainForm = Value
            m_objfrmTreeView.m_strMainForm = Value
        End Set
    End Property

    Public WriteOnly Property ParentForm() As System.Windows.Forms.Form
        Set(ByVal Value As System.Windows.Forms.Form)
            m_objfrmDataGrid.m_objParentForm = Value
            m_objfrmTreeView.m_objParentForm = Value
        End Set
    End Property

    Dim m_DisableEdit As Boolean
    Public Property DisableEdit() As Boolean Implements IComponentLib.DisableEdit
        Get
            Return m_DisableEdit
        End Get
        Set(ByVal Value As Boolean)
            m_DisableEdit = Value
        End Set
    End Property

    Dim m_EnterForTab As Boolean
    Public Property EnterForTab() As Boolean Implements IComponentLib.EnterForTab
        Get
            Return m_EnterForTab
        End Get
        Set(ByVal Value As Boolean)
            m_EnterForTab = Value
        End Set
    End Property

    Friend m_ByteNumberOfDecimalPlaces As enumNumberOfDecimalPlaces
    Public WriteOnly Property NumberOfDecimalPlaces() As enumNumberOfDecimalPlaces Implements IComponentLib.NumberOfDecimalPlaces
        Set(ByVal Value As enumNumberOfDecimalPlaces)
            m_ByteNumberOfDecimalPlaces = Value
        End Set
    End Property

    Public m_bolTextBoxShow As Boolean
    <Category("DropDownTreeViewButton Settings"), Description("Show Button for Search"), BrowsableAttribute(True), DefaultValueAttribute(True)> _
    Public Property ShowTextBoxSearch() As Boolean
        Get
            Return m_bolTextBoxShow
        End Get
        Set(ByVal value As Boolean)
            m_bolTextBoxShow = value
        End Set
    End Property

    Public m_bolExpandButtonShow As Boolean
    <Category("DropDownTreeViewButton Settings"), Description("Show Button for Expand All"), DefaultValueAttribute(True)> _
    Public Property ShowButtonExpandAll() As Boolean
        Get
            Return m_bolExpandButtonShow
        End Get
        Set(ByVal value As Boolean)
            m_bolExpandButtonShow = value
            m_objfrmTreeView.btnExpandAll.Visible = m_bolExpandButtonShow
        End Set
    End Property

    Public m_bolCollapseButtonShow As Boolean
    <Category("DropDownTreeViewButton Settings"), Description("Show Button for Collapse All"), DefaultValueAttribute(True)> _
    Public Property ShowButtonCollapseAll() As Boolean
        Get
            Return m_bolCollapseButtonShow
        End Get
        Set(ByVal value As Boolean)
            m_bolCollapseButtonShow = value
            m_objfrmTreeView.btnCollapseAll.Visible = m_bolCollapseButtonShow

        End Set
    End Property

    <Category("DropDownTreeViewButton Settings"), Description("Mapping name for fields."), DefaultValueAttribute(GetType(String()), "")> _
    Public Property FieldsMappingName() As String()
        Get
            Return m_objfrmTreeView.m_strFieldsMappingName
        End Get
        Set(ByVal value As String())
            m_objfrmTreeView.m_strFieldsMappingName = value
        End Set
    End Property

    Public m_EmptyWhenLoad As Boolean
    <Category("DropDownTableButton Settings"), Description("Show empty grid on first load"), DefaultValue(False)> _
    Public Property EmptyWhenLoad() As Boolean
        Get
            Return m_EmptyWhenLoad
        End Get
        Set(ByVal Value As Boolean)
            m_EmptyWhenLoad = Value
            m_objfrmDataGrid.m_EmptyWhenLoad = Value
            m_objfrmTreeView.m_EmptyWhenLoad = Value
        End Set
    End Property

    <Category("DropDownTableButton Settings"), BrowsableAttribute(False), DefaultValueAttribute(GetType(Object), "Nothing")> _
    Public Property DataObject() As SqlCommand
        Get
            If m_Type = enumDropDownType.GridView Then
                Return m_objfrmDataGrid.m_DataObject
            Else
                Return m_objfrmTreeView.m_DataObject
            End If
        End Get
        Set(ByVal value As SqlCommand)
            ' Routed by Type like DataSource, so set Type first. The unmodified command text is
            ' kept beside the command for later use.
            If m_Type = enumDropDownType.GridView Then
                m_objfrmDataGrid.m_DataObject = value
                m_objfrmDataGrid.m_strOriginalCmdTxt = value.CommandText
            Else
                m_objfrmTreeView.m_DataObject = value
                m_objfrmTreeView.m_strOriginalCmdTxt = value.CommandText
            End If
        End Set
    End Property

#End Region

    Private Sub p_SetDataGridBounds()
        If m_Type = enumDropDownType.GridView Then
            If Maximized Then
                m_objfrmDataGrid.Location = New Point(0, 0)
                ' Maximized fills the primary screen's working area, 20 px shorter than its
                ' height.
                m_objfrmDataGrid.Size = New Size(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 20)
            Else
                If m_objfrmDataGrid.Size.Height = m_szDataGridSize.Height And m_objfrmDataGrid.Size.Width = m_szDataGridSize.Width Then
                    m_objfrmDataGrid.Size = m_szDataGridSize
                End If

                Dim pntMainControl As New Point

                ' PointToScreen of (0,0) gives the field's top-left corner in screen coordinates.
                ' The popup starts there, then moves below the field and 2 px up and left.
                m_objfrmDataGrid.Location = m_RelatedControl.PointToScreen(pntMainControl)
                With m_objfrmDataGrid
                    .Top += m_RelatedControl.Height
                    .Top -= 2
                    .Left -= 2
                    ' If the popup would overflow the bottom, it flips above the field. Example:
                    ' field at y=700, height 20, grid height 222, work area 900: top = 700+20-2 =
                    ' 718, 718+222 = 940 > 900, so top = 718-242 = 476 and the grid ends at 698,
                    ' just above the field.
                    If .Top + .Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height Then
                        .Top -= .Height + m_RelatedControl.Height
                    End If

                    ' If it overflows the right edge, the popup's right side is aligned with the
                    ' field's right side. Example: field x=900, width 100, grid width 400, screen
                    ' 1200: left = 898, 898+400 > 1200, so left = 898-300 = 598.
                    If .Left + .Width > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width Then
                        .Left -= .Width - m_RelatedControl.Width
                    End If


                End With

            End If
        Else
            If Maximized Then
                m_objfrmTreeView.Location = New Point(0, 0)
                m_objfrmTreeView.Size = New Size(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width, System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 20)
            Else
                Dim pntMainControl As Point
                m_objfrmTreeView.Location = m_RelatedControl.PointToScreen(pntMainControl)
                With m_objfrmTreeView
                    .Top += m_RelatedControl.Height
                    .Top -= 2
                    .Left -= 2
                    If .Top + .Height > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height Then
                        .Top -= .Height + m_RelatedControl.Height
                    End If

                    If .Left + .Width > System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width Then
                        .Left -= .Width - m_RelatedControl.Width
                    End If


                End With

            End If
        End If


    End Sub

    Private Sub p_ShowDropDownTable(ByVal sender As DropDownTableButton, ByVal e As System.EventArgs)
        If m_RelatedControl Is Nothing Then
            Throw New Exception("There is no related control set to this DropDownTableButton.")

        End If

        If m_Type = enumDropDownType.GridView Then
            ' Or does not short-circuit, so both casts always run. The related control must
            ' implement IComponentLib and be a TextBox, or InvalidCastException is thrown. The
            ' block runs unless editing is both disabled and read-only.
            If Not CType(m_RelatedControl, IComponentLib).DisableEdit Or Not CType(m_RelatedControl, TextBox).ReadOnly Then
                If Not m_EmptyWhenLoad Then
                    ' Without EmptyWhenLoad, the form is expected to fill DataSource in its
                    ' BeforeClick handler; if none is set, the check below shows nothing.
                    RaiseEvent BeforeClick(sender, e)
                Else
                    RaiseEvent ClickOnEmpty(sender)
                    If m_objfrmDataGrid.m_DataObject Is Nothing Then Throw New Exception("If ""Empty When Load"" set to TRUE, you must set DataObject to the related SqlCommand.")

                    Dim CMD As SqlCommand = m_objfrmDataGrid.m_DataObject

                    ' The untouched text is saved before the rewrite below, because the rewrite
                    ' changes the shared SqlCommand in place.
                    m_objfrmDataGrid.m_strOriginalCmdTxt = CMD.CommandText
                    ' String.Replace is case-sensitive and rewrites every occurrence, so only an
                    ' upper-case SELECT gets TOP 0, subqueries included. The query then returns
                    ' just the column schema, giving an empty grid with the right columns.
                    CMD.CommandText = m_objfrmDataGrid.m_strOriginalCmdTxt.Replace("SELECT", "SELECT TOP 0")

                    Dim da As New SqlDataAdapter(CMD)
                    Dim dt As New DataTable
                    da.Fill(dt)
                    sender.DataSource = dt
                End If
            End If

            ' The popup only appears once a data source exists.
            If Not (m_objfrmDataGrid.dg.DataSource Is Nothing) Then
                If TypeOf m_RelatedControl Is DateTimePicker Then
                    ' DateTimePicker has no ReadOnly, so Enabled is checked instead.
                    If Not CType(m_RelatedControl, IComponentLib).DisableEdit And m_RelatedControl.Enabled Then
                        p_SetDataGridBounds()
                        ' Toggling means a second click or F1 hides an open popup.
                        m_objfrmDataGrid.Visible = Not m_objfrmDataGrid.Visible
                    End If
                Else
                    If Not CType(m_RelatedControl, IComponentLib).DisableEdit And Not CType(m_RelatedControl, TextBox).ReadOnly Then
                        p_SetDataGridBounds()
                        m_objfrmDataGrid.Visible = Not m_objfrmDataGrid.Visible
                    End If
                End If
               
            End If

        Else
            ' When hosted in a grid, the tree popup skips the edit checks and BeforeClick and
            ' toggles directly.
            If Not m_bolInDataGrid Then
                If Not CType(m_RelatedControl, IComponentLib).DisableEdit Or Not CType(m_RelatedControl, TextBox).ReadOnly Then
                    If Not m_EmptyWhenLoad Then
                        RaiseEvent BeforeClick(sender, e)
                    Else
                        RaiseEvent ClickOnEmpty(sender)
                        If m_objfrmTreeView.m_DataObject Is Nothing Then Throw New Exception("If ""Empty When Load"" set to TRUE, you must set DataObject to the related SqlCommand.")

                        Dim CMD As SqlCommand = m_objfrmTreeView.m_DataObject

                        m_objfrmTreeView.m_strOriginalCmdTxt = CMD.CommandText
                        CMD.CommandText = m_objfrmTreeView.m_strOriginalCmdTxt.Replace("SELECT", "SELECT TOP 0")

                        Dim da As SqlDataAdapter = New SqlDataAdapter(CMD)
                        Dim dt As DataTable = New DataTable
                        da.Fill(dt)
                        ' Goes through the DataSource property, which routes by Type to the tree
                        ' popup and needs a DataTable.
                        sender.DataSource = dt
                    End If
                End If

                If Not (m_objfrmTreeView.m_dataSource Is Nothing) Then
                    If Not CType(m_RelatedControl, IComponentLib).DisableEdit And Not CType(m_RelatedControl, TextBox).ReadOnly Then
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


    Private Sub m_RelatedControl_keyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles m_RelatedControl.KeyDown
        Try
            If e.KeyCode = Keys.F1 Then
                ' F1 opens the same popup as a click, but BeforeClick handlers then receive
                ' Nothing as e.
                p_ShowDropDownTable(Me, Nothing)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Private Sub btn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn.Click
        Try
            p_ShowDropDownTable(Me, e)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Protected Overrides Sub OnCreateControl()

        Try
            ' The button is left out of the tab order, so Tab moves from field to field; F1 in the
            ' field reaches the popup instead.
            TabStop = False

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

End Class

''' <summary>
''' Cancel starts False; a handler sets it to True to reject the chosen row.
''' </summary>
Public Class DropDownTableEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Sub New(ByVal newDataRow As DataRowView)
        Me.m_datarow = newDataRow
    End Sub

    Private m_datarow As DataRowView
    Public ReadOnly Property DataRow() As DataRowView
        Get
            Return m_datarow
        End Get
    End Property

End Class

Public Class DropDownTreeViewEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Sub New(ByVal Data As DropDownTreeViewData)
        Me.objData = Data
    End Sub

    Private objData As DropDownTreeViewData
    Public ReadOnly Property Data() As DropDownTreeViewData
        Get
            Return objData
        End Get
    End Property

End Class
