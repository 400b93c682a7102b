Partial Class DropDownTableButton
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents tltMain As System.Windows.Forms.ToolTip

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DropDownTableButton))
        Me.btn = New System.Windows.Forms.Button
        Me.tltMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'btn
        '
        Me.btn.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn.Image = CType(resources.GetObject("btn.Image"), System.Drawing.Image)
        Me.btn.Location = New System.Drawing.Point(0, 0)
        Me.btn.Name = "btn"
        Me.btn.Size = New System.Drawing.Size(20, 16)
        Me.btn.TabIndex = 0
        Me.tltMain.SetToolTip(Me.btn, "Press F4 to open table")
        '
        'DropDownTableButton
        '
        Me.Controls.Add(Me.btn)
        Me.Name = "DropDownTableButton"
        Me.Size = New System.Drawing.Size(20, 16)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn As System.Windows.Forms.Button

End Class
