Public Class LookUpAndLabelTests
    Private Shared Function MakeCustomers() As DataTable
        Dim dt As New DataTable()
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Rows.Add("C1", "Ann Smith")
        dt.Rows.Add("C2", "Tom O'Neil")
        dt.Rows.Add("C3", "Bob O'Neil")
        Return dt
    End Function

    <Test> Public Sub LookUpFindsByChosenColumnAndCopiesTheRow()
        Dim txtCode As New TextBox(), txtName As New TextBox()
        Dim btn As New LookUpTableButton()
        Dim frm As Form = Ui.Host(btn, txtCode, txtName)
        Dim dt As DataTable = MakeCustomers()
        AddHandler btn.BeforeClick, Sub()
                                        btn.dTableLookUp = dt
                                        btn.objControl = New Control() {txtCode, txtName}
                                        btn.FormSize = New Size(400, 300)
                                    End Sub
        Try
            Ui.WithModal(Sub() btn.PerformClick(),
                         Sub(frmFind)
                             CType(Member(frmFind, "cmbSearchBy"), ComboBox).SelectedIndex = 1
                             CType(Member(frmFind, "txtSearchBy"), TextBox).Text = "o'neil "
                             CType(Member(frmFind, "btnFind"), Button).PerformClick()
                             Assert.AreEqual(2, dt.DefaultView.Count)
                             Dim grid As DataGrid = CType(Member(frmFind, "dtgSearchBy"), DataGrid)
                             grid.CurrentCell = New DataGridCell(1, 0)
                             CType(Member(frmFind, "btnSelect"), Button).PerformClick()
                         End Sub)
            Assert.IsTrue(btn.isRowSelected)
            Assert.AreEqual("C3", txtCode.Text)
            Assert.AreEqual("Bob O'Neil", txtName.Text)

            Ui.WithModal(Sub() btn.PerformClick(), Sub(frmFind) frmFind.Close())
            Assert.IsFalse(btn.isRowSelected)
        Finally
            frm.Close()
        End Try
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
