Imports System.Data.SqlClient

''' <summary>
''' Shows each control of the component library once, on small in-memory data, and one
''' DropDownTableButton that reads from SQL Server through DataAccess.
''' Start: mono ComponentLibExample.exe [Data Source], e.g. 127.0.0.1,14330 for the stand-in.
''' </summary>
Public Class frmMain
    Inherits Form

    Private ReadOnly m_intTop As Integer() = {10}

    Private Function Place(Of T As Control)(ByVal ctl As T, ByVal strCaption As String, Optional ByVal intWidth As Integer = 150) As T
        Controls.Add(New EnhancedLabel With {.Text = strCaption, .Left = 10, .Top = m_intTop(0) + 3, .Width = 110})
        ctl.Left = 125
        ctl.Top = m_intTop(0)
        ctl.Width = intWidth
        Controls.Add(ctl)
        m_intTop(0) += 28
        Return ctl
    End Function

    Private Shared Function Products() As DataTable
        Dim dt As New DataTable("Product")
        dt.Columns.Add("ID", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("Active", GetType(Boolean))
        dt.Columns.Add("Added", GetType(DateTime))
        dt.Rows.Add("BOLT", "Bolt M6", 0.25D, True, New DateTime(2024, 3, 5))
        dt.Rows.Add("NUT", "Nut M6", 0.1D, True, New DateTime(2024, 3, 6))
        dt.Rows.Add("WASHER", "Washer", 0.05D, False, New DateTime(2024, 4, 1))
        Return dt
    End Function

    Public Sub New()
        Text = "GARVOVAN components"
        Size = New Size(1000, 720)
        Dim args() As String = Environment.GetCommandLineArgs()
        If args.Length > 1 Then p_WriteSetupConfig(args(1))

        Controls.Add(New EnhancedLabel With {.Type = EnhancedLabel.enumLabelType.Title, .Text = "Components", .Left = 10, .Top = m_intTop(0), .AutoFormat = True})
        m_intTop(0) += 30
        Dim txtNumber = Place(New EnhancedTextBox With {.Type = EnhancedTextBox.enumTextType.Number, .ToolTipText = "A number"}, "Number")
        txtNumber.Text = "1234.5"
        Place(New EnhancedTextBox With {.Type = EnhancedTextBox.enumTextType.ID}, "ID", 90)
        Place(New EnhancedMaskedTextBox With {.Mask = "000-0000"}, "Masked")
        Dim cboUnit = Place(New EnhancedComboBox(), "Combo")
        cboUnit.Items.AddRange(New Object() {"Box", "Kilogram", "Piece"})
        Place(New EnhancedCheckBox With {.Text = "Active"}, "Check box")
        Place(New EnhancedDateTimePicker(), "Date")
        Controls.Add(New EnhancedLabel With {.Type = EnhancedLabel.enumLabelType.FieldValidator, .Text = "* required", .Left = 220, .Top = 70, .AutoSize = True})

        Dim txtProduct = Place(New EnhancedTextBox With {.Type = EnhancedTextBox.enumTextType.ID}, "Product (grid)")
        Dim ddtbGrid As New DropDownTableButton With {.Left = 280, .Top = txtProduct.Top, .Maximized = False, .ColumnName = "ID,Description,Price", .ColumnSize = "80,150,80"}
        Controls.Add(ddtbGrid)
        ddtbGrid.RelatedControl = txtProduct
        AddHandler ddtbGrid.BeforeClick, Sub(s, e) s.DataSource = Products()

        Dim txtGroup = Place(New EnhancedTextBox With {.Type = EnhancedTextBox.enumTextType.ID}, "Group (tree)")
        Dim ddtbTree As New DropDownTableButton With {.Left = 280, .Top = txtGroup.Top, .Maximized = False, .Type = DropDownTableButton.enumDropDownType.TreeView}
        Controls.Add(ddtbTree)
        ddtbTree.RelatedControl = txtGroup
        AddHandler ddtbTree.BeforeClick, Sub(s, e)
                                             Dim dt As New DataTable()
                                             dt.Columns.Add("strID")
                                             dt.Columns.Add("strDescription")
                                             dt.Columns.Add("strDimensionID")
                                             dt.Rows.Add("ALL", "All goods", "")
                                             dt.Rows.Add("HW", "Hardware", "ALL")
                                             dt.Rows.Add("FIX", "Fixings", "HW")
                                             s.DataSource = dt
                                         End Sub

        Dim txtLookCode = Place(New EnhancedTextBox(), "Look up", 70)
        Dim txtLookName As New EnhancedTextBox With {.Left = 200, .Top = txtLookCode.Top, .Width = 75}
        Controls.Add(txtLookName)
        Dim btnLookUp As New LookUpTableButton With {.Left = 280, .Top = txtLookCode.Top, .Width = 24, .Height = 20}
        Controls.Add(btnLookUp)
        AddHandler btnLookUp.BeforeClick, Sub()
                                              btnLookUp.dTableLookUp = Products()
                                              btnLookUp.objControl = New Control() {txtLookCode, txtLookName}
                                              btnLookUp.FormSize = New Size(720, 530)
                                          End Sub

        Dim txtServer = Place(New EnhancedTextBox With {.Type = EnhancedTextBox.enumTextType.ID}, "Product (server)")
        Dim ddtbServer As New DropDownTableButton With {.Left = 280, .Top = txtServer.Top, .Maximized = False, .EmptyWhenLoad = True}
        Controls.Add(ddtbServer)
        ddtbServer.RelatedControl = txtServer
        AddHandler ddtbServer.ClickOnEmpty, Sub(s) s.DataObject = New DataAccess().GetCommandText("SELECT ID, Description FROM Product")

        For Each item In {New With {.Text = "Notification", .Act = CType(Sub() Notification.DataSaved(), Action)},
                          New With {.Text = "Confirmation", .Act = CType(Sub() Confirmation.Delete(), Action)},
                          New With {.Text = "Exception", .Act = CType(AddressOf p_ShowException, Action)}}
            Dim btn As New Button With {.Text = item.Text, .Left = 10 + 105 * Controls.OfType(Of Button).Count(Function(b) b.GetType() Is GetType(Button)), .Top = m_intTop(0), .Width = 100}
            Dim act As Action = item.Act
            AddHandler btn.Click, Sub() act()
            Controls.Add(btn)
        Next

        Dim grid As New EnhancedDataGrid With {.Left = 330, .Top = 10, .Width = 640, .Height = 300}
        Controls.Add(grid)
        grid.DataSource = Products()
        grid.ApplyColumnStyleSetting(New ArrayList From {
            grid.DataGridColumnStyle("ID", "ID", 80),
            grid.DataGridColumnStyle("Description", "Description", 200),
            grid.DataGridColumnStyle("Price", "Price", 100),
            grid.DataGridColumnStyle("Active", "Active", 60, FieldType:=EnhancedDataGrid.GridFieldType.grdBoolean),
            grid.DataGridColumnStyle("Added", "Added", 120, FieldType:=EnhancedDataGrid.GridFieldType.grdDateTimePicker)})

        Dim dtLines As DataTable = Products()
        Dim grid2 As New EnhancedDataGrid2 With {.Left = 330, .Top = 330, .Width = 640, .Height = 300}
        Controls.Add(grid2)
        grid2.DataSource = New DataView(dtLines)
        Dim style As New EnhancedDataGridTableStyle With {.MappingName = dtLines.TableName}
        style.AddColumnStyle("ID", "Item", 100, colType:=EnhancedDataGridTableStyle.enumType.grdDropDown)
        style.AddColumnStyle("Description", "Description", 160)
        style.AddColumnStyle("Price", "Unit", 100, colType:=EnhancedDataGridTableStyle.enumType.grdComboBox)
        style.AddColumnStyle("Active", "Active", 60, colType:=EnhancedDataGridTableStyle.enumType.grdBoolean)
        style.AddColumnStyle("Added", "Added", 120, colType:=EnhancedDataGridTableStyle.enumType.grdDate)
        grid2.AddTableStyle(style)
        AddHandler CType(style.GridColumnStyles(0), EnhancedDataGridTextColumn).BeforeClick, Sub(col) col.DataSource = Products()
        AddHandler CType(style.GridColumnStyles(2), EnhancedDataGridTextColumn).BeforeClick,
            Sub(col)
                Dim dtPrices As New DataTable()
                dtPrices.Columns.Add("Price", GetType(Decimal))
                dtPrices.Rows.Add(0.1D)
                dtPrices.Rows.Add(0.25D)
                col.DataSource = dtPrices
            End Sub
    End Sub

    Private Sub p_ShowException()
        Try
            Throw New InvalidOperationException("Something went wrong in the example.")
        Catch ex As Exception
            Call New frmExceptionHandlerMsgBox(ex).ShowDialog(Me)
        End Try
    End Sub

    ''' <summary>Points Setup.config at the given server and makes the Product table there if it is missing.</summary>
    Private Shared Sub p_WriteSetupConfig(ByVal strDataSource As String)
        Dim cnf As New Configuration()
        For Each kv In {({"Persist Security Info", "False"}), ({"User ID", "sa"}), ({"Password", ""}), ({"Initial Catalog", "ComponentLibExample"}), ({"Data Source", strDataSource}), ({"Log Path", IO.Path.GetTempPath()})}
            cnf.SetValue("appSettings", kv(0), kv(1))
        Next
        Dim da As New DataAccess()
        Dim cmdExists As SqlCommand = da.GetCommandText("SELECT COUNT(*) FROM syscolumns WHERE OBJECT_NAME(id) = @strTableName")
        cmdExists.Parameters.AddWithValue("@strTableName", "Product")
        If CInt(cmdExists.ExecuteScalar()) = 0 Then
            da.GetCommandText("CREATE TABLE Product (ID nvarchar(10) PRIMARY KEY, Description nvarchar(50))").ExecuteNonQuery()
            For Each row As DataRow In Products().Rows
                Dim cmd As SqlCommand = da.GetCommandText("INSERT INTO Product (ID, Description) VALUES (@ID, @Description)")
                cmd.Parameters.AddWithValue("@ID", row("ID"))
                cmd.Parameters.AddWithValue("@Description", row("Description"))
                cmd.ExecuteNonQuery()
            Next
        End If
        da.CloseConnection()
    End Sub
End Class
