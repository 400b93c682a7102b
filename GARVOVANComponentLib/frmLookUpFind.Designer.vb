Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLookUpFind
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtSearchBy As System.Windows.Forms.TextBox
    Friend WithEvents cmbSearchBy As System.Windows.Forms.ComboBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents dtgSearchBy As System.Windows.Forms.DataGrid
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtSearchBy = New System.Windows.Forms.TextBox
        Me.cmbSearchBy = New System.Windows.Forms.ComboBox
        Me.btnFind = New System.Windows.Forms.Button
        Me.btnSelect = New System.Windows.Forms.Button
        Me.dtgSearchBy = New System.Windows.Forms.DataGrid
        CType(Me.dtgSearchBy, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Category:"
        '
        'txtSearchBy
        '
        Me.txtSearchBy.BackColor = System.Drawing.Color.White
        Me.txtSearchBy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSearchBy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSearchBy.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSearchBy.Location = New System.Drawing.Point(8, 32)
        Me.txtSearchBy.Name = "txtSearchBy"
        Me.txtSearchBy.Size = New System.Drawing.Size(368, 20)
        Me.txtSearchBy.TabIndex = 1
        '
        'cmbSearchBy
        '
        Me.cmbSearchBy.BackColor = System.Drawing.Color.White
        Me.cmbSearchBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSearchBy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSearchBy.ForeColor = System.Drawing.Color.Black
        Me.cmbSearchBy.Location = New System.Drawing.Point(80, 6)
        Me.cmbSearchBy.Name = "cmbSearchBy"
        Me.cmbSearchBy.Size = New System.Drawing.Size(160, 21)
        Me.cmbSearchBy.TabIndex = 0
        '
        'btnFind
        '
        Me.btnFind.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFind.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnFind.Location = New System.Drawing.Point(384, 31)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(80, 23)
        Me.btnFind.TabIndex = 2
        Me.btnFind.Text = "Find"
        '
        'btnSelect
        '
        Me.btnSelect.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSelect.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSelect.Location = New System.Drawing.Point(472, 31)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(80, 23)
        Me.btnSelect.TabIndex = 4
        Me.btnSelect.Text = "Select"
        '
        'dtgSearchBy
        '
        Me.dtgSearchBy.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtgSearchBy.CaptionVisible = False
        Me.dtgSearchBy.CausesValidation = False
        Me.dtgSearchBy.DataMember = ""
        Me.dtgSearchBy.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dtgSearchBy.Location = New System.Drawing.Point(8, 56)
        Me.dtgSearchBy.Name = "dtgSearchBy"
        Me.dtgSearchBy.RowHeadersVisible = False
        Me.dtgSearchBy.Size = New System.Drawing.Size(704, 440)
        Me.dtgSearchBy.TabIndex = 5
        '
        'frmLookUpFind
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(712, 501)
        Me.Controls.Add(Me.dtgSearchBy)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.cmbSearchBy)
        Me.Controls.Add(Me.txtSearchBy)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmLookUpFind"
        Me.Padding = New System.Windows.Forms.Padding(10, 70, 10, 10)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Find"
        CType(Me.dtgSearchBy, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
