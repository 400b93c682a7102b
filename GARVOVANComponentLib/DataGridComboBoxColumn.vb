''' <summary>
''' Text column that shows a combo box over the cell while editing, as DataGridDTPColumn does with
''' its date picker; the picked item is written back on commit and on leaving the combo box.
''' </summary>
Public Class DataGridComboBoxColumn
    Inherits DataGridTextBoxColumn
    Public ColumnComboBox As NoKeyUpCombo
    Private _source As CurrencyManager
    Private m_intRowNum As Integer
    Private m_bolIsEditing As Boolean
    Public strColName As String
    Public strOriginName As String

    Public Sub New()
        _source = Nothing
        m_bolIsEditing = False

        ColumnComboBox = New NoKeyUpCombo
        ColumnComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        ColumnComboBox.Visible = False

        AddHandler ColumnComboBox.Leave, AddressOf LeaveComboBox
        AddHandler ColumnComboBox.SelectionChangeCommitted, AddressOf ComboStartEditing
    End Sub

    Private Sub HandleScroll(ByVal sender As Object, ByVal e As System.EventArgs)
        If ColumnComboBox.Visible Then
            ColumnComboBox.Hide()
        End If
    End Sub

    Private Sub ComboStartEditing(ByVal sender As Object, ByVal e As System.EventArgs)
        m_bolIsEditing = True
        Me.ColumnStartedEditing(sender)
    End Sub

    Private Sub LeaveComboBox(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_bolIsEditing Then
            SetColumnValueAtRow(_source, m_intRowNum, ColumnComboBox.Text)
            m_bolIsEditing = False
            Me.Invalidate()
        End If
        ColumnComboBox.Hide()
    End Sub

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
        m_intRowNum = rowNum
        _source = source

        ColumnComboBox.Parent = Me.TextBox.Parent
        ColumnComboBox.Location = Me.TextBox.Location
        ColumnComboBox.Width = Me.TextBox.Size.Width
        ColumnComboBox.SelectedIndex = ColumnComboBox.FindStringExact(Me.TextBox.Text)
        Me.TextBox.Visible = False
        ColumnComboBox.Visible = True

        AddHandler Me.DataGridTableStyle.DataGrid.Scroll, AddressOf HandleScroll

        ColumnComboBox.BringToFront()
        ColumnComboBox.Focus()
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
        If m_bolIsEditing Then
            m_bolIsEditing = False
            SetColumnValueAtRow(dataSource, rowNum, ColumnComboBox.Text)
        End If
        Return True
    End Function
End Class
