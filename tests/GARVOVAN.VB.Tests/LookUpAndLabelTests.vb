Public Class LookUpAndLabelTests
    Private Shared Function MakeCustomers() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("Visits", GetType(Integer))
        dt.Columns.Add("Active", GetType(Boolean))
        dt.Rows.Add("C1", "Ann Smith", 12, True)
        dt.Rows.Add("C2", "Tom O'Neil", 3, False)
        dt.Rows.Add("C3", "Bob O'Neil", 20, True)
        Return dt
    End Function

    ''' <summary>Hosts a look-up button for two boxes over MakeCustomers; its Find dialog, opened by a click, is handed to act.</summary>
    Private Shared Sub WithFindDialog(ByVal txtCode As TextBox, ByVal txtName As TextBox, ByVal act As Action(Of LookUpTableButton, DataTable, Form))
        Dim btn As New LookUpTableButton With {.Top = 60}
        txtName.Top = 30
        Dim frm As Form = Ui.Host(btn, txtCode, txtName)
        Dim dt As DataTable = MakeCustomers()
        AddHandler btn.BeforeClick, Sub()
                                        btn.dTableLookUp = dt
                                        btn.objControl = New Control() {txtCode, txtName}
                                        btn.FormSize = New Size(720, 530)
                                    End Sub
        Try
            Ui.WithModal(Sub() Ui.Click(btn), Sub(frmFind)
                                                  Ui.Activate(frmFind)
                                                  act(btn, dt, frmFind)
                                              End Sub)
        Finally
            frm.Close()
        End Try
    End Sub

    <Test> Public Sub LookUpFindsByChosenColumnAndCopiesTheRow()
        Dim txtCode As New TextBox(), txtName As New TextBox()
        Dim btnLookUp As LookUpTableButton = Nothing
        WithFindDialog(txtCode, txtName, Sub(btn, dt, frmFind)
                                             btnLookUp = btn
                                             ' The number column is searched by its text; the Boolean column is shown.
                                             Ui.Type("+{TAB}", "v")
                                             Ui.Click(frmFind.Controls("txtSearchBy"))
                                             Ui.Type("2")
                                             Ui.Click(frmFind.Controls("btnFind"))
                                             Assert.AreEqual(2, dt.DefaultView.Count)
                                             Assert.Greater(CType(frmFind.Controls("dtgSearchBy"), DataGrid).TableStyles(0).GridColumnStyles("Active").Width, 0)
                                             Ui.Type("+{TAB}", "n")
                                             ' Mono's SendKeys types no apostrophe, so the text is put in the box.
                                             frmFind.Controls("txtSearchBy").Text = "o'neil "
                                             Ui.Click(frmFind.Controls("btnFind"))
                                             Assert.AreEqual(2, dt.DefaultView.Count)
                                             Ui.ClickCell(CType(frmFind.Controls("dtgSearchBy"), DataGrid), 1, 0)
                                             Ui.Click(frmFind.Controls("btnSelect"))
                                         End Sub)
        Assert.IsTrue(btnLookUp.isRowSelected)
        Assert.AreEqual("C3", txtCode.Text)
        Assert.AreEqual("Bob O'Neil", txtName.Text)
    End Sub

    <Test> Public Sub LookUpShowsAndPicksRowsFoundAfterASearchThatFoundNothing()
        Dim txtCode As New TextBox(), txtName As New TextBox()
        WithFindDialog(txtCode, txtName, Sub(btn, dt, frmFind)
                                             Dim dtg As DataGrid = CType(frmFind.Controls("dtgSearchBy"), DataGrid)
                                             Ui.Type("zzz", "{ENTER}", "+{TAB}", "{DOWN}", "{BACKSPACE 3}neil")
                                             Ui.Click(frmFind.Controls("btnFind"))
                                             Assert.AreEqual(2, dtg.VisibleRowCount)
                                             Ui.ClickCell(dtg, 1, 0)
                                             Ui.Click(frmFind.Controls("btnSelect"))
                                         End Sub)
        Assert.AreEqual("C3", txtCode.Text)
        Assert.AreEqual("Bob O'Neil", txtName.Text)
    End Sub

    <Test> Public Sub LookUpSelectAfterASearchThatFoundNothingKeepsTheBoxes()
        Dim txtCode As New TextBox With {.Text = "C1"}, txtName As New TextBox With {.Text = "Ann Smith"}
        Dim btnLookUp As LookUpTableButton = Nothing
        Dim strSaid As String = Nothing
        Dim bolStillOpen As Boolean
        WithFindDialog(txtCode, txtName, Sub(btn, dt, frmFind)
                                             btnLookUp = btn
                                             Ui.Type("zzz", "{ENTER}")
                                             Assert.AreEqual(0, dt.DefaultView.Count)
                                             Ui.WithModal(Sub() Ui.Click(frmFind.Controls("btnSelect")),
                                                          Sub(box)
                                                              strSaid = CStr(Member(box, "msgbox_text"))
                                                              box.DialogResult = DialogResult.OK
                                                          End Sub)
                                             bolStillOpen = frmFind.Visible
                                             frmFind.Close()
                                         End Sub)
        Assert.AreEqual("Please Choose The Record", strSaid)
        Assert.IsTrue(bolStillOpen)
        Assert.IsFalse(btnLookUp.isRowSelected)
        Assert.AreEqual("C1", txtCode.Text)
        Assert.AreEqual("Ann Smith", txtName.Text)
    End Sub

    <Test> Public Sub LabelTypesSetFontAndColourAndAutoFormatOnCreation()
        Dim lblTitle As New EnhancedLabel With {.Type = EnhancedLabel.enumLabelType.Title, .AutoFormat = True, .TabIndex = 5}
        Dim lblCheck As New EnhancedLabel With {.Type = EnhancedLabel.enumLabelType.FieldValidator}
        Dim lblPlain As New EnhancedLabel With {.Type = EnhancedLabel.enumLabelType.Normal, .TabIndex = 3}
        Assert.IsTrue(lblTitle.Font.Bold And lblTitle.Font.Italic)
        Assert.AreEqual(11.25F, lblTitle.Font.Size)
        Assert.AreEqual(SystemColors.HotTrack, lblTitle.ForeColor)
        Assert.AreEqual(Color.Red, lblCheck.ForeColor)
        Assert.AreEqual(8.25F, lblCheck.Font.Size)
        Assert.AreEqual(SystemColors.ControlText, lblPlain.ForeColor)
        Assert.IsFalse(lblPlain.Font.Bold)

        Dim frm As Form = Ui.Host(lblTitle, lblPlain)
        Try
            Assert.IsTrue(lblTitle.AutoSize)
            Assert.AreEqual(0, lblTitle.TabIndex)
            Assert.AreEqual(3, lblPlain.TabIndex)
        Finally
            frm.Close()
        End Try
    End Sub
End Class
