''' <summary>
''' A drop-down list that edits the current cell of a DataGrid. RelatedControl must be set first,
''' and its Parent must be the DataGrid. Clicking an item or pressing Enter writes the trimmed
''' SelectedValue into the grid's current cell and into the related control, then hides the form.
''' Showing the form moves focus to the list, and losing activation hides it.
''' </summary>
Public Class frmDataGridComboBox

    Dim m_RelatedControl As Control
    Property RelatedControl() As Control
        Get
            Return m_RelatedControl
        End Get
        Set(ByVal Value As Control)
            m_RelatedControl = Value
        End Set
    End Property

    Private Sub frmDataGridComboBox_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Try
            Me.Visible = False
        Catch excp As Exception
            Throw excp
        End Try
    End Sub

    Private Sub frmDataGridComboBox_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Me.Visible Then
                Me.lstBox.Focus()
            End If
        Catch excp As Exception
            Throw excp
        End Try
    End Sub

    Private Sub lstBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstBox.MouseDown
        Try
            ' With nothing selected, nothing is written and the form stays open.
            If Me.lstBox.SelectedIndex = -1 Then Exit Sub
            Dim theGrid As DataGrid
            ' Parent is assigned to a DataGrid variable, so a parent that is not a DataGrid fails
            ' here.
            theGrid = m_RelatedControl.Parent
            theGrid.Item(theGrid.CurrentCell) = Me.lstBox.SelectedValue.ToString.Trim
            m_RelatedControl.Text = Me.lstBox.SelectedValue.ToString.Trim
            Me.Visible = False
        Catch excp As Exception
            Throw excp
        End Try
    End Sub

    Private Sub lstBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstBox.KeyDown
        Try
            If e.KeyCode = Keys.Enter Then
                ' Other keys are left to the list's own handling, such as arrow-key navigation.
                If Me.lstBox.SelectedIndex = -1 Then Exit Sub
                Dim theGrid As DataGrid
                theGrid = m_RelatedControl.Parent
                theGrid.Item(theGrid.CurrentCell) = Me.lstBox.SelectedValue.ToString.Trim
                m_RelatedControl.Text = Me.lstBox.SelectedValue.ToString.Trim
                Me.Visible = False
            End If
        Catch excp As Exception
            Throw excp
        End Try
    End Sub
End Class
