''' <summary>
''' A calendar pop-up that writes a picked date into the current cell of a DataGrid. RelatedControl
''' must be set first, and its Parent must be the grid. When the form is shown, the calendar starts
''' on the control's date. A pick, or losing activation, hides the form.
''' </summary>
Public Class frmDataGridDatePicker

    Dim m_RelatedControl As Control
    Property RelatedControl() As Control
        Get
            Return m_RelatedControl
        End Get
        Set(ByVal Value As Control)
            m_RelatedControl = Value
        End Set
    End Property

    Private Sub mCal_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mCal.DateSelected
        Try
            Dim t As DataGrid
            t = m_RelatedControl.Parent
            ' e.End is the last date of the selected range, so a range writes its final day.
            t.Item(t.CurrentCell) = e.End
            ' Assigning a Date to Text converts it to a string in the current culture's format.
            m_RelatedControl.Text = e.End
            Me.Visible = False

        Catch excp As Exception
            Throw excp
        End Try
    End Sub

    Private Sub frmDataGridDatePicker_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Me.Visible Then
                ' Text that is no date, such as an empty cell's, leaves the calendar's selection.
                If IsDate(m_RelatedControl.Text) Then
                    ' Setting both ends to the same date selects that single day.
                    Me.mCal.SelectionStart = m_RelatedControl.Text
                    Me.mCal.SelectionEnd = m_RelatedControl.Text
                End If
                Me.Focus()
            End If
        Catch excp As Exception
            Throw excp
        End Try
    End Sub

    Private Sub frmDataGridDatePicker_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Try
            Me.Visible = False
        Catch excp As Exception
            Throw excp
        End Try
    End Sub

End Class
