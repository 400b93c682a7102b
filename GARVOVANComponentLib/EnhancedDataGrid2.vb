' A Windows Forms DataGrid bound to a DataView that adds keyboard row commands, numeric formatting
' and rounding, and column header tooltips. When the DataSource changes, the grid sets column
' defaults on the view's table, subscribes to its row and column events, and re-raises them as its
' own events, rounding Decimal values on the way. Deletion stays closed on the view and is opened
' only by a Delete key path; once a row is deleted, the table accepts the change and closes
' deletion again. AddTableStyle must run after the DataSource is set, because it reads the bound
' table's column types to set formats, alignment and the trailing "|" that the header tooltip
' strips.
Imports System.Data
Imports System.ComponentModel
Imports System.Windows.Forms

<DefaultEvent("DataColumnChanging"), System.Drawing.ToolboxBitmap(GetType(DataGrid))> _
Public Class EnhancedDataGrid2
    Inherits DataGrid
    Implements IComponentLib

    ''' <summary>
    ''' Raised before either Delete key path goes on; setting Cancel leaves the row in place.
    ''' </summary>
    Public Event RowColumnDeleting(ByVal e As System.ComponentModel.CancelEventArgs)
    Public Event RowColumnDeleted()
    ''' <summary>
    ''' Forwarded unchanged from the bound table's RowChanging event.
    ''' </summary>
    Public Event RowColumnChanging(ByVal sender As System.Data.DataTable, ByVal e As System.Data.DataRowChangeEventArgs)
    ''' <summary>
    ''' Raised after p_ColumnChanging has rounded a Decimal ProposedValue, so subscribers see the
    ''' rounded value and can still replace it.
    ''' </summary>
    Public Event DataColumnChanging(ByVal sender As System.Data.DataTable, ByVal e As System.Data.DataColumnChangeEventArgs)
    Public Event DataColumnChanged(ByVal sender As System.Data.DataTable, ByVal e As System.Data.DataColumnChangeEventArgs)

    ''' <summary>
    ''' Result of the last hit test made on mouse move.
    ''' </summary>
    Private m_hitTestGrid As DataGrid.HitTestInfo
    Private tltColHeader As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' True when the last mouse-down hit a row header; the plain Delete key path acts only while it
    ''' is set, and clears it.
    ''' </summary>
    Private m_bolRowClicked As Boolean
    ''' <summary>
    ''' Header text the tooltip currently shows, kept so the tooltip is set again only when the
    ''' pointer moves to a different header.
    ''' </summary>
    Private m_strColHeader As String
    ''' <summary>
    ''' Table whose events are currently subscribed, kept so the handlers can be removed when the
    ''' source changes.
    ''' </summary>
    Private m_Table As DataTable

    Public Event CurrentRowViewChanged(ByVal currentRowView As System.Data.DataRowView) Implements IComponentLib.CurrentRowViewChanged

    Private m_DisableEdit As Boolean = False
    Private m_EnterForTab As Boolean = True

    ''' <summary>
    ''' Used as the digit count for Decimal rounding when a column has no style, and to pick the
    ''' default Decimal format in AddTableStyle.
    ''' </summary>
    Friend m_ByteNumberOfDecimalPlaces As Global.GARVOVAN.ComponentLib.enumNumberOfDecimalPlaces = 3

    Public Sub New()
        MyBase.New()
        tltColHeader = New System.Windows.Forms.ToolTip()
        With tltColHeader
            .Active = True
            .AutomaticDelay = 500
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .ReshowDelay = 100
            ' With ShowAlways off, the header tooltip appears only while the containing form is
            ' active.
            .ShowAlways = False
        End With

    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Try
            ' &H100 and &H104 are the Win32 WM_KEYDOWN and WM_SYSKEYDOWN messages. Other messages
            ' skip the block, and the function then returns False.
            If msg.Msg = &H100 Or msg.Msg = &H104 Then

                Select Case keyData

                    Case Keys.Control Or Keys.Delete
                        If Not Me.ReadOnly Then

                            Dim dvDetail As DataView = CType(Me.DataSource, DataView)
                            Dim e As New System.ComponentModel.CancelEventArgs()
                            RaiseEvent RowColumnDeleting(e)
                            ' If not cancelled, a saved row is deleted and True stops the base
                            ' grid from handling the key. A cancelled or new row falls through to
                            ' the base grid.
                            If Not e.Cancel Then
                                Dim drv As DataRowView = dvDetail.Item(Me.CurrentRowIndex)
                                If Not drv.IsNew Then
                                    ' Deletion is opened just for this call; p_RowDeleted closes
                                    ' it again after the table accepts the delete.
                                    dvDetail.AllowDelete = True
                                    drv.Delete()
                                End If

                                Return True
                            End If
                        End If
                    Case Keys.Control Or Keys.N
                        If Not Me.ReadOnly Then

                            Dim dvDetail As DataView = CType(Me.DataSource, DataView)
                            Dim drv As DataRowView = dvDetail.Item(Me.CurrentRowIndex)
                            ' A row that is still new is not saved yet, so no second blank row is
                            ' added. Once typing commits the row (see p_ColumnChanging), Ctrl+N
                            ' works again.
                            If Not drv.IsNew Then
                                dvDetail.AddNew()
                            End If

                            Return True
                        End If
                    Case Keys.Delete
                        If m_bolRowClicked Then

                            Dim dvDetail As DataView = CType(Me.DataSource, DataView)
                            Dim e As New System.ComponentModel.CancelEventArgs()
                            RaiseEvent RowColumnDeleting(e)
                            If Not e.Cancel Then
                                Dim drv As DataRowView = dvDetail.Item(Me.CurrentRowIndex)
                                If drv.IsNew Then
                                    Return False
                                End If
                                ' Nothing is deleted here. Opening AllowDelete lets the base grid,
                                ' reached below, delete the selected row, and p_RowDeleted then
                                ' closes it again.
                                dvDetail.AllowDelete = True

                            End If
                            m_bolRowClicked = False
                        End If

                    Case Keys.F4
                        ' Uses the style of the current cell's column in the first table style. A
                        ' style that is not an EnhancedDataGridTextColumn throws and is caught
                        ' below.
                        Dim _ColumnStyle As EnhancedDataGridTextColumn = TableStyles(0).GridColumnStyles(CurrentCell.ColumnNumber)
                        If Not _ColumnStyle.ReadOnly Then
                            ' The column's MyButton is taken to be the first child control of its
                            ' edit TextBox. F4 clicks it, and the key is consumed even when the
                            ' column is read-only.
                            CType(_ColumnStyle.TextBox.Controls(0), MyButton).PerformClick()
                        End If
                        Return True
                    Case Else

                End Select
                Return MyBase.ProcessCmdKey(msg, keyData)
            End If
        Catch ex As Exception
            ' Any failure in a key command resets the text and returns False.
            Me.ResetText()
        End Try
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim UserClickedInfo As System.Windows.Forms.DataGrid.HitTestInfo = Me.HitTest(e.X, e.Y)
        ' Only row header clicks arm the Delete key path, because selecting a whole row goes
        ' through the header.
        If UserClickedInfo.Type = DataGrid.HitTestType.RowHeader Then
            m_bolRowClicked = True
        Else
            m_bolRowClicked = False
        End If
        MyBase.OnMouseDown(e)
    End Sub

    ''' <summary>
    ''' Deletion starts closed for every new source. DataSource is expected to be a DataView. Any
    ''' exception here is swallowed, and the grid is then left unconfigured. The handlers on the
    ''' table bound before are removed first, whether the source is cleared or replaced.
    ''' </summary>
    Private Sub EnhancedDataGrid2_DataSourceChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.DataSourceChanged
        Try
            ' m_Table is cleared before the new table is configured, so a failure part-way leaves
            ' no stale table recorded.
            Dim p_Table As DataTable = m_Table
            m_Table = Nothing
            If p_Table IsNot Nothing Then

                ' RemoveHandler with a new delegate still detaches the one added before, because
                ' VB delegates compare equal on the same method and instance.
                RemoveHandler p_Table.RowChanging, New DataRowChangeEventHandler(AddressOf p_RowChanging)
                RemoveHandler p_Table.RowDeleted, New DataRowChangeEventHandler(AddressOf p_RowDeleted)
                RemoveHandler p_Table.ColumnChanging, New DataColumnChangeEventHandler(AddressOf p_ColumnChanging)
                RemoveHandler p_Table.ColumnChanged, New DataColumnChangeEventHandler(AddressOf p_ColumnChanged)

            End If
            If DataSource IsNot Nothing Then
                Dim dvDetail As DataView = CType(Me.DataSource, DataView)
                ' Closed at once so that only the Delete key paths can delete rows.
                dvDetail.AllowDelete = False
                p_Table = dvDetail.Table

                ' Defaults are chosen by comparing type names. Date gets the string "1 Jan 1753",
                ' which the column converts. Every type not listed gets 0 where it can take it.
                For Each c As DataColumn In p_Table.Columns

                    Dim dType As String

                    dType = c.DataType.ToString
                    If dType = GetType(Boolean).ToString Then
                        c.DefaultValue = False
                    ElseIf dType = GetType(String).ToString Then
                        c.DefaultValue = String.Empty
                    ElseIf dType = GetType(Date).ToString Then
                        c.DefaultValue = "1 Jan 1753"
                    Else
                        ' An auto-increment column, or a type that cannot take 0, keeps no default.
                        Try
                            c.DefaultValue = 0
                        Catch ex As Exception
                        End Try
                    End If

                Next

                ' The table is recorded and subscribed only after every default is set, so a
                ' failure in the loop leaves no handlers attached.
                m_Table = p_Table
                AddHandler p_Table.RowChanging, New DataRowChangeEventHandler(AddressOf p_RowChanging)
                AddHandler p_Table.RowDeleted, New DataRowChangeEventHandler(AddressOf p_RowDeleted)
                AddHandler p_Table.ColumnChanging, New DataColumnChangeEventHandler(AddressOf p_ColumnChanging)
                AddHandler p_Table.ColumnChanged, New DataColumnChangeEventHandler(AddressOf p_ColumnChanged)

            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub EnhancedDataGrid2_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove

        If DataSource Is Nothing Then Exit Sub
        If Me.TableStyles.Count = 0 Then Exit Sub
        ' The hit-test column is looked up in table style 0, so both a style and bound columns
        ' must exist.
        If CType(Me.DataSource, DataView).Table.Columns.Count = 0 Then Exit Sub
        Try
            Dim objColStyle As GridColumnStylesCollection
            objColStyle = Me.TableStyles(0).GridColumnStyles
            m_hitTestGrid = HitTest(e.X, e.Y)
            If m_hitTestGrid.Type = DataGrid.HitTestType.ColumnHeader Then
                Dim p_strColHeader As String = objColStyle(m_hitTestGrid.Column).HeaderText
                ' AddTableStyle adds "|" to numeric headers; it is removed for the tooltip, so
                ' "Amount|" shows as "Amount".
                If p_strColHeader.EndsWith("|") Then
                    p_strColHeader = p_strColHeader.Remove(p_strColHeader.Length - 1, 1)
                End If
                ' Setting the same text again on every mouse move would restart the tooltip's
                ' delay, so it is set only when the header changes.
                If m_strColHeader <> p_strColHeader Then
                    tltColHeader.SetToolTip(Me, p_strColHeader)
                End If
                m_strColHeader = p_strColHeader
            Else
                tltColHeader.RemoveAll()
                m_strColHeader = String.Empty
            End If
        Catch ex As Exception
            tltColHeader.RemoveAll()
            m_strColHeader = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Hooked to each text column's edit box in AddTableStyle. When a numeric column's row is being
    ''' edited, the formatted text is parsed and rewritten in general format, so "12.500" becomes
    ''' "12.5". Any failure is rethrown.
    ''' </summary>
    Private Sub p_TextBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim dg As EnhancedDataGrid2 = CType(sender.Parent, EnhancedDataGrid2)
            Dim objColStyle As EnhancedDataGridTextColumn = dg.TableStyles(0).GridColumnStyles(dg.CurrentCell.ColumnNumber)
            Dim dv As DataView = dg.DataSource
            Dim drv As DataRowView = dv.Item(dg.CurrentRowIndex)
            If drv.IsEdit And objColStyle.isNumCol Then
                sender.Text = CType(sender.Text, Double).ToString("G")
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the view row at the grid's current row index; any failure, such as having no current
    ''' row, is rethrown.
    ''' </summary>
    Public Function GetCurrentRowView() As DataRowView
        Try
            Dim p_DataRowView As DataRowView
            Dim p_DataView As DataView = CType(Me.DataSource, DataView)
            p_DataRowView = p_DataView(CurrentRowIndex)
            Return p_DataRowView
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetRecordCount() As Integer
        Try
            Dim p_DataView As DataView = CType(Me.DataSource, DataView)
            Return p_DataView.Count
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Sub p_ColumnChanging(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        Dim p_DataRowView As DataRowView
        Dim p_DataView As DataView = CType(Me.DataSource, DataView)
        p_DataRowView = p_DataView(CurrentRowIndex)
        ' A pending new row is committed to the table and editing is reopened, so the row being
        ' typed into counts as saved from its first change.
        If p_DataRowView.IsNew Then
            p_DataRowView.EndEdit()
            p_DataRowView.BeginEdit()
        End If
        If e.Column.DataType Is GetType(Decimal) AndAlso Not IsDBNull(e.ProposedValue) Then
            Dim _TableStyle As EnhancedDataGridTableStyle = CType(Me.TableStyles(0), EnhancedDataGridTableStyle)
            Dim objColStyle As EnhancedDataGridTextColumn = _TableStyle.GetDataGridColumnStyle(e.Column.ColumnName)
            If Not objColStyle Is Nothing Then
                ' The digit count comes from the column's format. For "#,####0.000" the split
                ' gives "#,####0" and "000", so the value is rounded to 3 places. A format with no
                ' "." leaves the value unrounded.
                Dim arrDec As String() = (objColStyle.Format.Split("."c))
                If UBound(arrDec) > 0 Then
                    Dim intNumOfDec As Integer = arrDec(1).Length
                    e.ProposedValue = Functions.Round(CDec(e.ProposedValue), intNumOfDec)
                End If
            Else
                ' Without a column style, the enum's numeric value is used as the digit count; the
                ' initial 3 gives three places.
                e.ProposedValue = Functions.Round(CDec(e.ProposedValue), CInt(m_ByteNumberOfDecimalPlaces))
            End If
        End If
        RaiseEvent DataColumnChanging(CType(sender, DataTable), e)
    End Sub
    Private Sub p_ColumnChanged(ByVal sender As Object, ByVal e As System.Data.DataColumnChangeEventArgs)
        RaiseEvent DataColumnChanged(CType(sender, DataTable), e)
    End Sub
    Private Sub p_RowChanging(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        RaiseEvent RowColumnChanging(CType(sender, DataTable), e)
    End Sub
    Private Sub p_RowDeleted(ByVal sender As Object, ByVal e As System.Data.DataRowChangeEventArgs)
        If e.Action = DataRowAction.Delete Then
            ' AcceptChanges removes the deleted row from the table for good, and the view is
            ' closed to deletion again before subscribers are told.
            CType(sender, DataTable).AcceptChanges()
            CType(Me.DataSource, DataView).AllowDelete = False
            RaiseEvent RowColumnDeleted()
        End If
    End Sub

    ''' <summary>
    ''' Fits the style's columns to the bound table before adding it. The DataSource must already be
    ''' a DataView, and each MappingName must name one of its columns, or the lookup fails and the
    ''' exception is rethrown. Date and Decimal columns are cast to EnhancedDataGridTextColumn.
    ''' </summary>
    Public Sub AddTableStyle(ByVal objTableStyle As EnhancedDataGridTableStyle)
        Try
            ' Set format of GridColumnStyles of Table

            Dim objColumnStyle As DataGridColumnStyle

            For Each objColumnStyle In objTableStyle.GridColumnStyles

                Dim p_DataTable As DataTable = CType(DataSource, DataView).Table
                ' Each call adds another GotFocus handler to the column's edit box.
                If TypeOf objColumnStyle Is EnhancedDataGridTextColumn Then AddHandler CType(objColumnStyle, EnhancedDataGridTextColumn).TextBox.GotFocus, AddressOf p_TextBoxGotFocus
                Dim p_DataType As Type = p_DataTable.Columns(objColumnStyle.MappingName).DataType
                objColumnStyle.HeaderText = objColumnStyle.HeaderText.Trim

                If p_DataType Is GetType(Date) Then
                    If CType(objColumnStyle, EnhancedDataGridTextColumn).Format = String.Empty Then
                        CType(objColumnStyle, EnhancedDataGridTextColumn).Format = "dd-MMM-yyyy"
                    End If
                ElseIf p_DataType Is GetType(Decimal) Then
                    CType(objColumnStyle, EnhancedDataGridTextColumn).isNumCol = True
                    If CType(objColumnStyle, EnhancedDataGridTextColumn).Format = String.Empty Then
                        ' Only TwoDecimal, ThreeDecimal and FourDecimal give a format; any other
                        ' value leaves Format empty.
                        If m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.TwoDecimal Then
                            CType(objColumnStyle, EnhancedDataGridTextColumn).Format = "#,####0.00"
                        ElseIf m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.ThreeDecimal Then
                            CType(objColumnStyle, EnhancedDataGridTextColumn).Format = "#,####0.000"
                        ElseIf m_ByteNumberOfDecimalPlaces = enumNumberOfDecimalPlaces.FourDecimal Then
                            CType(objColumnStyle, EnhancedDataGridTextColumn).Format = "#,####0.0000"
                        End If
                    End If
                    ' The "|" marks a numeric header; the mouse-move tooltip removes it before
                    ' showing the text.
                    If Not objColumnStyle.HeaderText.EndsWith("|") Then objColumnStyle.HeaderText &= "|"
                    objColumnStyle.Alignment = HorizontalAlignment.Right
                ElseIf p_DataType Is GetType(Integer) Then
                    If Not objColumnStyle.HeaderText.EndsWith("|") Then objColumnStyle.HeaderText &= "|"
                    objColumnStyle.Alignment = HorizontalAlignment.Right
                End If
            Next
            ' Row headers are shown so that a row header click can arm the plain Delete key path.
            objTableStyle.RowHeadersVisible = True
            objTableStyle.RowHeaderWidth = 15


            'Now Add the table style
            '==========================================================
            HideCellBoxes(Me)
            TableStyles.Add(objTableStyle)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>Hides a grid's cell boxes before its table styles are replaced; one left showing
    ''' would take the clicks and keys meant for the cell under it.</summary>
    Friend Shared Sub HideCellBoxes(ByVal grid As DataGrid)
        ' Only DataGridTextBox children are hidden; the grid's other child controls stay as they
        ' are.
        For Each ctl As Control In grid.Controls
            If TypeOf ctl Is DataGridTextBox Then ctl.Hide()
        Next
    End Sub

    Public Property DisableEdit() As Boolean Implements IComponentLib.DisableEdit
        Get
            ' This class only stores the value and does not read it anywhere else.
            Return m_DisableEdit
        End Get
        Set(ByVal Value As Boolean)
            m_DisableEdit = Value
        End Set
    End Property

    Public Property EnterForTab() As Boolean Implements IComponentLib.EnterForTab
        Get
            ' Stored only; no other code in this class reads it.
            Return m_EnterForTab
        End Get
        Set(ByVal Value As Boolean)
            m_EnterForTab = Value
        End Set
    End Property


    ''' <summary>
    ''' Set it before AddTableStyle for it to affect the default Decimal formats. Rounding reads it
    ''' on each column change.
    ''' </summary>
    Public WriteOnly Property NumberOfDecimalPlaces() As enumNumberOfDecimalPlaces
        Set(ByVal Value As enumNumberOfDecimalPlaces)
            m_ByteNumberOfDecimalPlaces = Value
        End Set
    End Property

    Public Sub RaiseValidating(ByRef e As System.ComponentModel.CancelEventArgs) Implements IComponentLib.RaiseValidating

    End Sub
End Class

''' <summary>
''' Button that F4 clicks through PerformClick on a text column's edit box. It holds any object as
''' its DataSource.
''' </summary>
Public Class MyButton
    Inherits Button

    Private m_DataSource As Object
    Public Property DataSource() As Object
        Get
            Return m_DataSource
        End Get
        Set(ByVal Value As Object)
            m_DataSource = Value
        End Set
    End Property
End Class
