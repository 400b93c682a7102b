Partial Class frmDataGrid
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dg As GARVOVAN.ComponentLib.MyDataGrid
    Friend WithEvents cmbFilterBy As System.Windows.Forms.ComboBox
    Friend WithEvents txtFilter As System.Windows.Forms.TextBox
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents tltMain As System.Windows.Forms.ToolTip
    Friend WithEvents imgIcon As System.Windows.Forms.ImageList
    Friend WithEvents dtpFilter As System.Windows.Forms.DateTimePicker
    Friend WithEvents rdbTrue As System.Windows.Forms.RadioButton
    Friend WithEvents rdbFalse As System.Windows.Forms.RadioButton
    Friend WithEvents lblFilterBy As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblRecord As System.Windows.Forms.Label
    Friend WithEvents tltColHeader As System.Windows.Forms.ToolTip
    Friend WithEvents cmnDataGrid As System.Windows.Forms.ContextMenu
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents cmnMnuItmGoToMainTable As System.Windows.Forms.MenuItem
    Friend WithEvents chkIncrement As System.Windows.Forms.CheckBox
    Friend WithEvents btnGoToMain As System.Windows.Forms.Button
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents cmnMnuGoTo As System.Windows.Forms.MenuItem
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents lblSearching As System.Windows.Forms.Label
    Friend WithEvents mnuSearch As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataGrid))
        Me.cmbFilterBy = New System.Windows.Forms.ComboBox
        Me.lblFilterBy = New System.Windows.Forms.Label
        Me.txtFilter = New System.Windows.Forms.TextBox
        Me.btnFilter = New System.Windows.Forms.Button
        Me.imgIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.lblValue = New System.Windows.Forms.Label
        Me.tltMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.dtpFilter = New System.Windows.Forms.DateTimePicker
        Me.btnGoToMain = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.rdbTrue = New System.Windows.Forms.RadioButton
        Me.rdbFalse = New System.Windows.Forms.RadioButton
        Me.lblRecord = New System.Windows.Forms.Label
        Me.tltColHeader = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmnDataGrid = New System.Windows.Forms.ContextMenu
        Me.cmnMnuItmGoToMainTable = New System.Windows.Forms.MenuItem
        Me.chkIncrement = New System.Windows.Forms.CheckBox
        Me.mnuMain = New System.Windows.Forms.MainMenu(Me.components)
        Me.cmnMnuGoTo = New System.Windows.Forms.MenuItem
        Me.mnuSearch = New System.Windows.Forms.MenuItem
        Me.lblInfo = New System.Windows.Forms.Label
        Me.lblSearching = New System.Windows.Forms.Label
        Me.dg = New GARVOVAN.ComponentLib.MyDataGrid
        CType(Me.dg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmbFilterBy
        '
        Me.cmbFilterBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilterBy.DropDownWidth = 120
        Me.cmbFilterBy.Location = New System.Drawing.Point(0, 26)
        Me.cmbFilterBy.MaxDropDownItems = 10
        Me.cmbFilterBy.Name = "cmbFilterBy"
        Me.cmbFilterBy.Size = New System.Drawing.Size(112, 21)
        Me.cmbFilterBy.TabIndex = 4
        Me.tltMain.SetToolTip(Me.cmbFilterBy, "Filter by Column Name")
        '
        'lblFilterBy
        '
        Me.lblFilterBy.AutoSize = True
        Me.lblFilterBy.Location = New System.Drawing.Point(0, 8)
        Me.lblFilterBy.Name = "lblFilterBy"
        Me.lblFilterBy.Size = New System.Drawing.Size(83, 13)
        Me.lblFilterBy.TabIndex = 3
        Me.lblFilterBy.Text = "Filter by &column:"
        '
        'txtFilter
        '
        Me.txtFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilter.Location = New System.Drawing.Point(116, 26)
        Me.txtFilter.Name = "txtFilter"
        Me.txtFilter.Size = New System.Drawing.Size(248, 20)
        Me.txtFilter.TabIndex = 1
        Me.tltMain.SetToolTip(Me.txtFilter, "Text value to filter")
        '
        'btnFilter
        '
        Me.btnFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFilter.ImageAlign = System.Drawing.ContentAlignment.BottomRight
        Me.btnFilter.ImageIndex = 6
        Me.btnFilter.ImageList = Me.imgIcon
        Me.btnFilter.Location = New System.Drawing.Point(368, 24)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(22, 22)
        Me.btnFilter.TabIndex = 5
        Me.btnFilter.TabStop = False
        Me.tltMain.SetToolTip(Me.btnFilter, "Search button (F5)")
        '
        'imgIcon
        '
        Me.imgIcon.ImageStream = CType(resources.GetObject("imgIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgIcon.TransparentColor = System.Drawing.Color.Transparent
        Me.imgIcon.Images.SetKeyName(0, "")
        Me.imgIcon.Images.SetKeyName(1, "")
        Me.imgIcon.Images.SetKeyName(2, "")
        Me.imgIcon.Images.SetKeyName(3, "")
        Me.imgIcon.Images.SetKeyName(4, "")
        Me.imgIcon.Images.SetKeyName(5, "")
        Me.imgIcon.Images.SetKeyName(6, "")
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(114, 8)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(84, 13)
        Me.lblValue.TabIndex = 0
        Me.lblValue.Text = "&Value to search:"
        '
        'dtpFilter
        '
        Me.dtpFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpFilter.CustomFormat = "dd-MMM-yyyy"
        Me.dtpFilter.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtpFilter.Location = New System.Drawing.Point(116, 26)
        Me.dtpFilter.Name = "dtpFilter"
        Me.dtpFilter.Size = New System.Drawing.Size(248, 20)
        Me.dtpFilter.TabIndex = 1
        Me.tltMain.SetToolTip(Me.dtpFilter, "Date value to filter")
        '
        'btnGoToMain
        '
        Me.btnGoToMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnGoToMain.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGoToMain.Location = New System.Drawing.Point(3, 192)
        Me.btnGoToMain.Name = "btnGoToMain"
        Me.btnGoToMain.Size = New System.Drawing.Size(92, 20)
        Me.btnGoToMain.TabIndex = 6
        Me.btnGoToMain.Text = "Go To Main"
        Me.tltMain.SetToolTip(Me.btnGoToMain, "Go to related main table (F10)")
        Me.btnGoToMain.Visible = False
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.Location = New System.Drawing.Point(368, 192)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(22, 22)
        Me.btnClose.TabIndex = 6
        Me.tltMain.SetToolTip(Me.btnClose, "Close this window")
        '
        'rdbTrue
        '
        Me.rdbTrue.Location = New System.Drawing.Point(120, 24)
        Me.rdbTrue.Name = "rdbTrue"
        Me.rdbTrue.Size = New System.Drawing.Size(50, 24)
        Me.rdbTrue.TabIndex = 1
        Me.rdbTrue.Text = "&True"
        '
        'rdbFalse
        '
        Me.rdbFalse.Location = New System.Drawing.Point(170, 24)
        Me.rdbFalse.Name = "rdbFalse"
        Me.rdbFalse.Size = New System.Drawing.Size(54, 24)
        Me.rdbFalse.TabIndex = 1
        Me.rdbFalse.Text = "&False"
        '
        'lblRecord
        '
        Me.lblRecord.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblRecord.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRecord.Location = New System.Drawing.Point(350, 0)
        Me.lblRecord.Name = "lblRecord"
        Me.lblRecord.Size = New System.Drawing.Size(42, 22)
        Me.lblRecord.TabIndex = 0
        Me.lblRecord.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmnDataGrid
        '
        Me.cmnDataGrid.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmnMnuItmGoToMainTable})
        '
        'cmnMnuItmGoToMainTable
        '
        Me.cmnMnuItmGoToMainTable.DefaultItem = True
        Me.cmnMnuItmGoToMainTable.Index = 0
        Me.cmnMnuItmGoToMainTable.Text = "Go To Main"
        '
        'chkIncrement
        '
        Me.chkIncrement.Location = New System.Drawing.Point(214, 8)
        Me.chkIncrement.Name = "chkIncrement"
        Me.chkIncrement.Size = New System.Drawing.Size(122, 16)
        Me.chkIncrement.TabIndex = 7
        Me.chkIncrement.Text = "&Incremental search"
        Me.chkIncrement.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmnMnuGoTo, Me.mnuSearch})
        '
        'cmnMnuGoTo
        '
        Me.cmnMnuGoTo.Index = 0
        Me.cmnMnuGoTo.Shortcut = System.Windows.Forms.Shortcut.F10
        Me.cmnMnuGoTo.Text = "Go To Main"
        Me.cmnMnuGoTo.Visible = False
        '
        'mnuSearch
        '
        Me.mnuSearch.Index = 1
        Me.mnuSearch.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.mnuSearch.Text = "Search"
        Me.mnuSearch.Visible = False
        '
        'lblInfo
        '
        Me.lblInfo.AutoSize = True
        Me.lblInfo.Location = New System.Drawing.Point(343, 9)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(30, 13)
        Me.lblInfo.TabIndex = 8
        Me.lblInfo.Text = "(info)"
        Me.lblInfo.Visible = False
        '
        'lblSearching
        '
        Me.lblSearching.AutoSize = True
        Me.lblSearching.Location = New System.Drawing.Point(101, 196)
        Me.lblSearching.Name = "lblSearching"
        Me.lblSearching.Size = New System.Drawing.Size(30, 13)
        Me.lblSearching.TabIndex = 9
        Me.lblSearching.Text = "(info)"
        '
        'dg
        '
        Me.dg.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dg.CaptionVisible = False
        Me.dg.CausesValidation = False
        Me.dg.DataMember = ""
        Me.dg.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dg.Location = New System.Drawing.Point(0, 46)
        Me.dg.Name = "dg"
        Me.dg.RowHeadersVisible = False
        Me.dg.Size = New System.Drawing.Size(392, 146)
        Me.dg.TabIndex = 2
        '
        'frmDataGrid
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(392, 214)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSearching)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.btnGoToMain)
        Me.Controls.Add(Me.chkIncrement)
        Me.Controls.Add(Me.dg)
        Me.Controls.Add(Me.btnFilter)
        Me.Controls.Add(Me.txtFilter)
        Me.Controls.Add(Me.lblFilterBy)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.cmbFilterBy)
        Me.Controls.Add(Me.dtpFilter)
        Me.Controls.Add(Me.rdbFalse)
        Me.Controls.Add(Me.rdbTrue)
        Me.Controls.Add(Me.lblRecord)
        Me.Controls.Add(Me.btnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(400, 222)
        Me.Name = "frmDataGrid"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        CType(Me.dg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
