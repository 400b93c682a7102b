<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTreeView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents btnExpandAll As System.Windows.Forms.Button
    Friend WithEvents btnCollapseAll As System.Windows.Forms.Button
    Friend WithEvents txtKeyWord As GARVOVAN.ComponentLib.EnhancedTextBox
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents trvMain As System.Windows.Forms.TreeView
    Friend WithEvents imgListIcon As System.Windows.Forms.ImageList
    Friend WithEvents lblFind As System.Windows.Forms.Label
    Friend WithEvents pnlTreeview As System.Windows.Forms.Panel
    Friend WithEvents pnlTop As System.Windows.Forms.Panel
    Friend WithEvents cmnTreeview As System.Windows.Forms.ContextMenu
    Friend WithEvents cmnMnuItmGoToMainTable As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNext As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuExpand As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCollapse As System.Windows.Forms.MenuItem
    Friend WithEvents tltMain As System.Windows.Forms.ToolTip
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmTreeView))
        Me.trvMain = New System.Windows.Forms.TreeView()
        Me.imgListIcon = New System.Windows.Forms.ImageList(Me.components)
        Me.btnExpandAll = New System.Windows.Forms.Button()
        Me.btnCollapseAll = New System.Windows.Forms.Button()
        Me.txtKeyWord = New GARVOVAN.ComponentLib.EnhancedTextBox()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.lblFind = New System.Windows.Forms.Label()
        Me.pnlTreeview = New System.Windows.Forms.Panel()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.pnlTop = New System.Windows.Forms.Panel()
        Me.cmnTreeview = New System.Windows.Forms.ContextMenu()
        Me.cmnMnuItmGoToMainTable = New System.Windows.Forms.MenuItem()
        Me.mnuMain = New System.Windows.Forms.MainMenu()
        Me.mnuNext = New System.Windows.Forms.MenuItem()
        Me.mnuExpand = New System.Windows.Forms.MenuItem()
        Me.mnuCollapse = New System.Windows.Forms.MenuItem()
        Me.tltMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlTreeview.SuspendLayout()
        Me.pnlTop.SuspendLayout()
        Me.SuspendLayout()
        '
        'trvMain
        '
        Me.trvMain.AccessibleDescription = resources.GetString("trvMain.AccessibleDescription")
        Me.trvMain.AccessibleName = resources.GetString("trvMain.AccessibleName")
        Me.trvMain.Anchor = CType(resources.GetObject("trvMain.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.trvMain.BackgroundImage = CType(resources.GetObject("trvMain.BackgroundImage"), System.Drawing.Image)
        Me.trvMain.Dock = CType(resources.GetObject("trvMain.Dock"), System.Windows.Forms.DockStyle)
        Me.trvMain.Enabled = CType(resources.GetObject("trvMain.Enabled"), Boolean)
        Me.trvMain.Font = CType(resources.GetObject("trvMain.Font"), System.Drawing.Font)
        Me.trvMain.ImageIndex = CType(resources.GetObject("trvMain.ImageIndex"), Integer)
        Me.trvMain.ImageList = Me.imgListIcon
        Me.trvMain.ImeMode = CType(resources.GetObject("trvMain.ImeMode"), System.Windows.Forms.ImeMode)
        Me.trvMain.Indent = CType(resources.GetObject("trvMain.Indent"), Integer)
        Me.trvMain.ItemHeight = CType(resources.GetObject("trvMain.ItemHeight"), Integer)
        Me.trvMain.Location = CType(resources.GetObject("trvMain.Location"), System.Drawing.Point)
        Me.trvMain.Name = "trvMain"
        Me.trvMain.RightToLeft = CType(resources.GetObject("trvMain.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.trvMain.SelectedImageIndex = CType(resources.GetObject("trvMain.SelectedImageIndex"), Integer)
        Me.trvMain.Size = CType(resources.GetObject("trvMain.Size"), System.Drawing.Size)
        Me.trvMain.TabIndex = CType(resources.GetObject("trvMain.TabIndex"), Integer)
        Me.trvMain.Text = resources.GetString("trvMain.Text")
        Me.tltMain.SetToolTip(Me.trvMain, resources.GetString("trvMain.ToolTip"))
        Me.trvMain.Visible = CType(resources.GetObject("trvMain.Visible"), Boolean)
        '
        'imgListIcon
        '
        Me.imgListIcon.ImageSize = CType(resources.GetObject("imgListIcon.ImageSize"), System.Drawing.Size)
        Me.imgListIcon.ImageStream = CType(resources.GetObject("imgListIcon.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgListIcon.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnExpandAll
        '
        Me.btnExpandAll.AccessibleDescription = resources.GetString("btnExpandAll.AccessibleDescription")
        Me.btnExpandAll.AccessibleName = resources.GetString("btnExpandAll.AccessibleName")
        Me.btnExpandAll.Anchor = CType(resources.GetObject("btnExpandAll.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnExpandAll.BackgroundImage = CType(resources.GetObject("btnExpandAll.BackgroundImage"), System.Drawing.Image)
        Me.btnExpandAll.Dock = CType(resources.GetObject("btnExpandAll.Dock"), System.Windows.Forms.DockStyle)
        Me.btnExpandAll.Enabled = CType(resources.GetObject("btnExpandAll.Enabled"), Boolean)
        Me.btnExpandAll.FlatStyle = CType(resources.GetObject("btnExpandAll.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnExpandAll.Font = CType(resources.GetObject("btnExpandAll.Font"), System.Drawing.Font)
        Me.btnExpandAll.Image = CType(resources.GetObject("btnExpandAll.Image"), System.Drawing.Image)
        Me.btnExpandAll.ImageAlign = CType(resources.GetObject("btnExpandAll.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnExpandAll.ImageIndex = CType(resources.GetObject("btnExpandAll.ImageIndex"), Integer)
        Me.btnExpandAll.ImeMode = CType(resources.GetObject("btnExpandAll.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnExpandAll.Location = CType(resources.GetObject("btnExpandAll.Location"), System.Drawing.Point)
        Me.btnExpandAll.Name = "btnExpandAll"
        Me.btnExpandAll.RightToLeft = CType(resources.GetObject("btnExpandAll.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnExpandAll.Size = CType(resources.GetObject("btnExpandAll.Size"), System.Drawing.Size)
        Me.btnExpandAll.TabIndex = CType(resources.GetObject("btnExpandAll.TabIndex"), Integer)
        Me.btnExpandAll.Text = resources.GetString("btnExpandAll.Text")
        Me.btnExpandAll.TextAlign = CType(resources.GetObject("btnExpandAll.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltMain.SetToolTip(Me.btnExpandAll, resources.GetString("btnExpandAll.ToolTip"))
        Me.btnExpandAll.Visible = CType(resources.GetObject("btnExpandAll.Visible"), Boolean)
        '
        'btnCollapseAll
        '
        Me.btnCollapseAll.AccessibleDescription = resources.GetString("btnCollapseAll.AccessibleDescription")
        Me.btnCollapseAll.AccessibleName = resources.GetString("btnCollapseAll.AccessibleName")
        Me.btnCollapseAll.Anchor = CType(resources.GetObject("btnCollapseAll.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnCollapseAll.BackgroundImage = CType(resources.GetObject("btnCollapseAll.BackgroundImage"), System.Drawing.Image)
        Me.btnCollapseAll.Dock = CType(resources.GetObject("btnCollapseAll.Dock"), System.Windows.Forms.DockStyle)
        Me.btnCollapseAll.Enabled = CType(resources.GetObject("btnCollapseAll.Enabled"), Boolean)
        Me.btnCollapseAll.FlatStyle = CType(resources.GetObject("btnCollapseAll.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnCollapseAll.Font = CType(resources.GetObject("btnCollapseAll.Font"), System.Drawing.Font)
        Me.btnCollapseAll.Image = CType(resources.GetObject("btnCollapseAll.Image"), System.Drawing.Image)
        Me.btnCollapseAll.ImageAlign = CType(resources.GetObject("btnCollapseAll.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnCollapseAll.ImageIndex = CType(resources.GetObject("btnCollapseAll.ImageIndex"), Integer)
        Me.btnCollapseAll.ImeMode = CType(resources.GetObject("btnCollapseAll.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnCollapseAll.Location = CType(resources.GetObject("btnCollapseAll.Location"), System.Drawing.Point)
        Me.btnCollapseAll.Name = "btnCollapseAll"
        Me.btnCollapseAll.RightToLeft = CType(resources.GetObject("btnCollapseAll.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnCollapseAll.Size = CType(resources.GetObject("btnCollapseAll.Size"), System.Drawing.Size)
        Me.btnCollapseAll.TabIndex = CType(resources.GetObject("btnCollapseAll.TabIndex"), Integer)
        Me.btnCollapseAll.Text = resources.GetString("btnCollapseAll.Text")
        Me.btnCollapseAll.TextAlign = CType(resources.GetObject("btnCollapseAll.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltMain.SetToolTip(Me.btnCollapseAll, resources.GetString("btnCollapseAll.ToolTip"))
        Me.btnCollapseAll.Visible = CType(resources.GetObject("btnCollapseAll.Visible"), Boolean)
        '
        'txtKeyWord
        '
        Me.txtKeyWord.AccessibleDescription = resources.GetString("txtKeyWord.AccessibleDescription")
        Me.txtKeyWord.AccessibleName = resources.GetString("txtKeyWord.AccessibleName")
        Me.txtKeyWord.Anchor = CType(resources.GetObject("txtKeyWord.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.txtKeyWord.AutoSize = CType(resources.GetObject("txtKeyWord.AutoSize"), Boolean)
        Me.txtKeyWord.BackgroundImage = CType(resources.GetObject("txtKeyWord.BackgroundImage"), System.Drawing.Image)
        Me.txtKeyWord.Dock = CType(resources.GetObject("txtKeyWord.Dock"), System.Windows.Forms.DockStyle)
        Me.txtKeyWord.Enabled = CType(resources.GetObject("txtKeyWord.Enabled"), Boolean)
        Me.txtKeyWord.Font = CType(resources.GetObject("txtKeyWord.Font"), System.Drawing.Font)
        Me.txtKeyWord.ImeMode = CType(resources.GetObject("txtKeyWord.ImeMode"), System.Windows.Forms.ImeMode)
        Me.txtKeyWord.Location = CType(resources.GetObject("txtKeyWord.Location"), System.Drawing.Point)
        Me.txtKeyWord.MaxLength = CType(resources.GetObject("txtKeyWord.MaxLength"), Integer)
        Me.txtKeyWord.Multiline = CType(resources.GetObject("txtKeyWord.Multiline"), Boolean)
        Me.txtKeyWord.Name = "txtKeyWord"
        Me.txtKeyWord.NegativeColor = System.Drawing.Color.Empty
        Me.txtKeyWord.PasswordChar = CType(resources.GetObject("txtKeyWord.PasswordChar"), Char)
        Me.txtKeyWord.RightToLeft = CType(resources.GetObject("txtKeyWord.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.txtKeyWord.ScrollBars = CType(resources.GetObject("txtKeyWord.ScrollBars"), System.Windows.Forms.ScrollBars)
        Me.txtKeyWord.Size = CType(resources.GetObject("txtKeyWord.Size"), System.Drawing.Size)
        Me.txtKeyWord.TabIndex = CType(resources.GetObject("txtKeyWord.TabIndex"), Integer)
        Me.txtKeyWord.Text = resources.GetString("txtKeyWord.Text")
        Me.txtKeyWord.TextAlign = CType(resources.GetObject("txtKeyWord.TextAlign"), System.Windows.Forms.HorizontalAlignment)
        Me.tltMain.SetToolTip(Me.txtKeyWord, resources.GetString("txtKeyWord.ToolTip"))
        Me.txtKeyWord.Visible = CType(resources.GetObject("txtKeyWord.Visible"), Boolean)
        Me.txtKeyWord.WordWrap = CType(resources.GetObject("txtKeyWord.WordWrap"), Boolean)
        '
        'btnNext
        '
        Me.btnNext.AccessibleDescription = resources.GetString("btnNext.AccessibleDescription")
        Me.btnNext.AccessibleName = resources.GetString("btnNext.AccessibleName")
        Me.btnNext.Anchor = CType(resources.GetObject("btnNext.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnNext.BackgroundImage = CType(resources.GetObject("btnNext.BackgroundImage"), System.Drawing.Image)
        Me.btnNext.Dock = CType(resources.GetObject("btnNext.Dock"), System.Windows.Forms.DockStyle)
        Me.btnNext.Enabled = CType(resources.GetObject("btnNext.Enabled"), Boolean)
        Me.btnNext.FlatStyle = CType(resources.GetObject("btnNext.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnNext.Font = CType(resources.GetObject("btnNext.Font"), System.Drawing.Font)
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.ImageAlign = CType(resources.GetObject("btnNext.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnNext.ImageIndex = CType(resources.GetObject("btnNext.ImageIndex"), Integer)
        Me.btnNext.ImeMode = CType(resources.GetObject("btnNext.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnNext.Location = CType(resources.GetObject("btnNext.Location"), System.Drawing.Point)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.RightToLeft = CType(resources.GetObject("btnNext.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnNext.Size = CType(resources.GetObject("btnNext.Size"), System.Drawing.Size)
        Me.btnNext.TabIndex = CType(resources.GetObject("btnNext.TabIndex"), Integer)
        Me.btnNext.Text = resources.GetString("btnNext.Text")
        Me.btnNext.TextAlign = CType(resources.GetObject("btnNext.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltMain.SetToolTip(Me.btnNext, resources.GetString("btnNext.ToolTip"))
        Me.btnNext.Visible = CType(resources.GetObject("btnNext.Visible"), Boolean)
        '
        'lblFind
        '
        Me.lblFind.AccessibleDescription = resources.GetString("lblFind.AccessibleDescription")
        Me.lblFind.AccessibleName = resources.GetString("lblFind.AccessibleName")
        Me.lblFind.Anchor = CType(resources.GetObject("lblFind.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblFind.AutoSize = CType(resources.GetObject("lblFind.AutoSize"), Boolean)
        Me.lblFind.Dock = CType(resources.GetObject("lblFind.Dock"), System.Windows.Forms.DockStyle)
        Me.lblFind.Enabled = CType(resources.GetObject("lblFind.Enabled"), Boolean)
        Me.lblFind.Font = CType(resources.GetObject("lblFind.Font"), System.Drawing.Font)
        Me.lblFind.Image = CType(resources.GetObject("lblFind.Image"), System.Drawing.Image)
        Me.lblFind.ImageAlign = CType(resources.GetObject("lblFind.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblFind.ImageIndex = CType(resources.GetObject("lblFind.ImageIndex"), Integer)
        Me.lblFind.ImeMode = CType(resources.GetObject("lblFind.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblFind.Location = CType(resources.GetObject("lblFind.Location"), System.Drawing.Point)
        Me.lblFind.Name = "lblFind"
        Me.lblFind.RightToLeft = CType(resources.GetObject("lblFind.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblFind.Size = CType(resources.GetObject("lblFind.Size"), System.Drawing.Size)
        Me.lblFind.TabIndex = CType(resources.GetObject("lblFind.TabIndex"), Integer)
        Me.lblFind.Text = resources.GetString("lblFind.Text")
        Me.lblFind.TextAlign = CType(resources.GetObject("lblFind.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltMain.SetToolTip(Me.lblFind, resources.GetString("lblFind.ToolTip"))
        Me.lblFind.Visible = CType(resources.GetObject("lblFind.Visible"), Boolean)
        '
        'pnlTreeview
        '
        Me.pnlTreeview.AccessibleDescription = resources.GetString("pnlTreeview.AccessibleDescription")
        Me.pnlTreeview.AccessibleName = resources.GetString("pnlTreeview.AccessibleName")
        Me.pnlTreeview.Anchor = CType(resources.GetObject("pnlTreeview.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlTreeview.AutoScroll = CType(resources.GetObject("pnlTreeview.AutoScroll"), Boolean)
        Me.pnlTreeview.AutoScrollMargin = CType(resources.GetObject("pnlTreeview.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlTreeview.AutoScrollMinSize = CType(resources.GetObject("pnlTreeview.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlTreeview.BackgroundImage = CType(resources.GetObject("pnlTreeview.BackgroundImage"), System.Drawing.Image)
        Me.pnlTreeview.Controls.Add(Me.trvMain)
        Me.pnlTreeview.Controls.Add(Me.btnClose)
        Me.pnlTreeview.Dock = CType(resources.GetObject("pnlTreeview.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlTreeview.Enabled = CType(resources.GetObject("pnlTreeview.Enabled"), Boolean)
        Me.pnlTreeview.Font = CType(resources.GetObject("pnlTreeview.Font"), System.Drawing.Font)
        Me.pnlTreeview.ImeMode = CType(resources.GetObject("pnlTreeview.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlTreeview.Location = CType(resources.GetObject("pnlTreeview.Location"), System.Drawing.Point)
        Me.pnlTreeview.Name = "pnlTreeview"
        Me.pnlTreeview.RightToLeft = CType(resources.GetObject("pnlTreeview.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlTreeview.Size = CType(resources.GetObject("pnlTreeview.Size"), System.Drawing.Size)
        Me.pnlTreeview.TabIndex = CType(resources.GetObject("pnlTreeview.TabIndex"), Integer)
        Me.pnlTreeview.Text = resources.GetString("pnlTreeview.Text")
        Me.tltMain.SetToolTip(Me.pnlTreeview, resources.GetString("pnlTreeview.ToolTip"))
        Me.pnlTreeview.Visible = CType(resources.GetObject("pnlTreeview.Visible"), Boolean)
        '
        'btnClose
        '
        Me.btnClose.AccessibleDescription = resources.GetString("btnClose.AccessibleDescription")
        Me.btnClose.AccessibleName = resources.GetString("btnClose.AccessibleName")
        Me.btnClose.Anchor = CType(resources.GetObject("btnClose.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackgroundImage = CType(resources.GetObject("btnClose.BackgroundImage"), System.Drawing.Image)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Dock = CType(resources.GetObject("btnClose.Dock"), System.Windows.Forms.DockStyle)
        Me.btnClose.Enabled = CType(resources.GetObject("btnClose.Enabled"), Boolean)
        Me.btnClose.FlatStyle = CType(resources.GetObject("btnClose.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnClose.Font = CType(resources.GetObject("btnClose.Font"), System.Drawing.Font)
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = CType(resources.GetObject("btnClose.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnClose.ImageIndex = CType(resources.GetObject("btnClose.ImageIndex"), Integer)
        Me.btnClose.ImeMode = CType(resources.GetObject("btnClose.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnClose.Location = CType(resources.GetObject("btnClose.Location"), System.Drawing.Point)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.RightToLeft = CType(resources.GetObject("btnClose.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnClose.Size = CType(resources.GetObject("btnClose.Size"), System.Drawing.Size)
        Me.btnClose.TabIndex = CType(resources.GetObject("btnClose.TabIndex"), Integer)
        Me.btnClose.Text = resources.GetString("btnClose.Text")
        Me.btnClose.TextAlign = CType(resources.GetObject("btnClose.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltMain.SetToolTip(Me.btnClose, resources.GetString("btnClose.ToolTip"))
        Me.btnClose.Visible = CType(resources.GetObject("btnClose.Visible"), Boolean)
        '
        'pnlTop
        '
        Me.pnlTop.AccessibleDescription = resources.GetString("pnlTop.AccessibleDescription")
        Me.pnlTop.AccessibleName = resources.GetString("pnlTop.AccessibleName")
        Me.pnlTop.Anchor = CType(resources.GetObject("pnlTop.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlTop.AutoScroll = CType(resources.GetObject("pnlTop.AutoScroll"), Boolean)
        Me.pnlTop.AutoScrollMargin = CType(resources.GetObject("pnlTop.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlTop.AutoScrollMinSize = CType(resources.GetObject("pnlTop.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlTop.BackgroundImage = CType(resources.GetObject("pnlTop.BackgroundImage"), System.Drawing.Image)
        Me.pnlTop.Controls.Add(Me.btnCollapseAll)
        Me.pnlTop.Controls.Add(Me.txtKeyWord)
        Me.pnlTop.Controls.Add(Me.btnNext)
        Me.pnlTop.Controls.Add(Me.lblFind)
        Me.pnlTop.Controls.Add(Me.btnExpandAll)
        Me.pnlTop.Dock = CType(resources.GetObject("pnlTop.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlTop.Enabled = CType(resources.GetObject("pnlTop.Enabled"), Boolean)
        Me.pnlTop.Font = CType(resources.GetObject("pnlTop.Font"), System.Drawing.Font)
        Me.pnlTop.ImeMode = CType(resources.GetObject("pnlTop.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlTop.Location = CType(resources.GetObject("pnlTop.Location"), System.Drawing.Point)
        Me.pnlTop.Name = "pnlTop"
        Me.pnlTop.RightToLeft = CType(resources.GetObject("pnlTop.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlTop.Size = CType(resources.GetObject("pnlTop.Size"), System.Drawing.Size)
        Me.pnlTop.TabIndex = CType(resources.GetObject("pnlTop.TabIndex"), Integer)
        Me.pnlTop.Text = resources.GetString("pnlTop.Text")
        Me.tltMain.SetToolTip(Me.pnlTop, resources.GetString("pnlTop.ToolTip"))
        Me.pnlTop.Visible = CType(resources.GetObject("pnlTop.Visible"), Boolean)
        '
        'cmnTreeview
        '
        Me.cmnTreeview.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cmnMnuItmGoToMainTable})
        Me.cmnTreeview.RightToLeft = CType(resources.GetObject("cmnTreeview.RightToLeft"), System.Windows.Forms.RightToLeft)
        '
        'cmnMnuItmGoToMainTable
        '
        Me.cmnMnuItmGoToMainTable.DefaultItem = True
        Me.cmnMnuItmGoToMainTable.Enabled = CType(resources.GetObject("cmnMnuItmGoToMainTable.Enabled"), Boolean)
        Me.cmnMnuItmGoToMainTable.Index = 0
        Me.cmnMnuItmGoToMainTable.Shortcut = CType(resources.GetObject("cmnMnuItmGoToMainTable.Shortcut"), System.Windows.Forms.Shortcut)
        Me.cmnMnuItmGoToMainTable.ShowShortcut = CType(resources.GetObject("cmnMnuItmGoToMainTable.ShowShortcut"), Boolean)
        Me.cmnMnuItmGoToMainTable.Text = resources.GetString("cmnMnuItmGoToMainTable.Text")
        Me.cmnMnuItmGoToMainTable.Visible = CType(resources.GetObject("cmnMnuItmGoToMainTable.Visible"), Boolean)
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuNext, Me.mnuExpand, Me.mnuCollapse})
        Me.mnuMain.RightToLeft = CType(resources.GetObject("mnuMain.RightToLeft"), System.Windows.Forms.RightToLeft)
        '
        'mnuNext
        '
        Me.mnuNext.Enabled = CType(resources.GetObject("mnuNext.Enabled"), Boolean)
        Me.mnuNext.Index = 0
        Me.mnuNext.Shortcut = CType(resources.GetObject("mnuNext.Shortcut"), System.Windows.Forms.Shortcut)
        Me.mnuNext.ShowShortcut = CType(resources.GetObject("mnuNext.ShowShortcut"), Boolean)
        Me.mnuNext.Text = resources.GetString("mnuNext.Text")
        Me.mnuNext.Visible = CType(resources.GetObject("mnuNext.Visible"), Boolean)
        '
        'mnuExpand
        '
        Me.mnuExpand.Enabled = CType(resources.GetObject("mnuExpand.Enabled"), Boolean)
        Me.mnuExpand.Index = 1
        Me.mnuExpand.Shortcut = CType(resources.GetObject("mnuExpand.Shortcut"), System.Windows.Forms.Shortcut)
        Me.mnuExpand.ShowShortcut = CType(resources.GetObject("mnuExpand.ShowShortcut"), Boolean)
        Me.mnuExpand.Text = resources.GetString("mnuExpand.Text")
        Me.mnuExpand.Visible = CType(resources.GetObject("mnuExpand.Visible"), Boolean)
        '
        'mnuCollapse
        '
        Me.mnuCollapse.Enabled = CType(resources.GetObject("mnuCollapse.Enabled"), Boolean)
        Me.mnuCollapse.Index = 2
        Me.mnuCollapse.Shortcut = CType(resources.GetObject("mnuCollapse.Shortcut"), System.Windows.Forms.Shortcut)
        Me.mnuCollapse.ShowShortcut = CType(resources.GetObject("mnuCollapse.ShowShortcut"), Boolean)
        Me.mnuCollapse.Text = resources.GetString("mnuCollapse.Text")
        Me.mnuCollapse.Visible = CType(resources.GetObject("mnuCollapse.Visible"), Boolean)
        '
        'frmTreeView
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlTop)
        Me.Controls.Add(Me.pnlTreeview)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ForeColor = System.Drawing.Color.Black
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.Menu = Me.mnuMain
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "frmTreeView"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.tltMain.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.pnlTreeview.ResumeLayout(False)
        Me.pnlTop.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
