<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataGridDatePicker
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents mCal As System.Windows.Forms.MonthCalendar

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.mCal = New System.Windows.Forms.MonthCalendar
        Me.SuspendLayout()
        '
        'mCal
        '
        Me.mCal.Dock = System.Windows.Forms.DockStyle.Fill
        Me.mCal.Location = New System.Drawing.Point(0, 0)
        Me.mCal.Name = "mCal"
        Me.mCal.TabIndex = 0
        '
        'frmDataGridDatePicker
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 175)
        Me.ControlBox = False
        Me.Controls.Add(Me.mCal)
        Me.MinimumSize = New System.Drawing.Size(0, 160)
        Me.Name = "frmDataGridDatePicker"
        Me.Opacity = 0.8
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
