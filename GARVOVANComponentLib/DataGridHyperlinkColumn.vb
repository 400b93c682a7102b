Option Explicit On 
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Public Class DataGridHyperlinkColumn
	Inherits DataGridTextBoxColumn
    Public ColumnHlink As NoKeyUpHyperLink
    ''' <summary>
    ''' Edit captures the source and row so LeaveComboBox can write to the row that was opened;
    ''' Commit uses the row the grid passes instead.
    ''' </summary>
    Private _source As CurrencyManager = Nothing
    Private m_intRowNum As Integer
    Private m_bolIsEditing As Boolean = False
    ''' <summary>
    ''' Holds the typed text. ComboClick seeds it from the cell, and both write-back paths clear it
    ''' to "".
    ''' </summary>
    Private _str As String
    ''' <summary>
    ''' Shared, so constructing any column resets it to -1 for every instance.
    ''' </summary>
    Public Shared intRowCount As Integer
    Public strColName As String
    Public strOriginName As String

    Public Sub New()
        intRowCount = -1
        ColumnHlink = New NoKeyUpHyperLink
        AddHandler ColumnHlink.Leave, AddressOf LeaveComboBox
        AddHandler ColumnHlink.DoubleClick, AddressOf ComboDoubleClick
        AddHandler ColumnHlink.Click, AddressOf ComboClick
        AddHandler ColumnHlink.KeyPress, AddressOf ComboStartEditing
    End Sub
    ''' <summary>
    ''' Clicking first makes later keys append to the cell's current text rather than to an empty or
    ''' stale _str.
    ''' </summary>
    Private Sub ComboClick(ByVal sender As Object, ByVal e As EventArgs)
        _str = TextBox.Text
    End Sub
    ''' <summary>
    ''' The overlay does not follow a scroll, so it is hidden instead.
    ''' </summary>
    Private Sub HandleScroll(ByVal sender As Object, ByVal e As EventArgs)
        If ColumnHlink.Visible = True Then ColumnHlink.Hide()
    End Sub
    Private Sub ComboStartEditing(ByVal sender As Object, _
      ByVal e As System.Windows.Forms.KeyPressEventArgs)

        ' The flag lets Commit and LeaveComboBox write the link text back; without it typed text
        ' is discarded. A read-only cell takes no keys.
        If TextBox.ReadOnly Then Return
        m_bolIsEditing = True
        SetColumnText(e)
        MyBase.ColumnStartedEditing(CType(sender, Control))
        Return
    End Sub
    Private Sub ComboDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Any failure to start the process is shown as a message box rather than raised.
            System.Diagnostics.Process.Start("http://" & ColumnHlink.Text)
        Catch ex As Exception
            MessageBox.Show("The Link is Not Recognize", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
    ''' <summary>
    ''' Text is stored only if a key was typed; otherwise the link is simply hidden. Removing the
    ''' Scroll handler pairs with the AddHandler in Edit, so handlers do not build up over repeated
    ''' edits.
    ''' </summary>
    Private Sub LeaveComboBox(ByVal sender As Object, ByVal e As EventArgs)
        If m_bolIsEditing Then
            SetColumnValueAtRow(_source, m_intRowNum, ColumnHlink.Text)
            _str = ""
            m_bolIsEditing = False
            Me.Invalidate()
        End If
        ColumnHlink.Hide()
        RemoveHandler DataGridTableStyle.DataGrid.Scroll, AddressOf HandleScroll
    End Sub
    Protected Overrides Sub Edit(ByVal source As CurrencyManager, _
        ByVal rowNum As Integer, ByVal bounds As Rectangle, _
        ByVal [readOnly] As Boolean, ByVal instantText As String, _
        ByVal cellIsVisible As Boolean)


        ' The link is shown for a read-only cell too, but then it takes no keys.
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, _
            cellIsVisible)
        ' The base Edit must run first, because the link copies the text box's parent, location,
        ' width and text that it sets up.
        m_intRowNum = rowNum
        _source = source
        TextBox.ReadOnly = [readOnly]
        ColumnHlink.Parent = TextBox.Parent
        ColumnHlink.Location = TextBox.Location
        ColumnHlink.Size = New Size(TextBox.Size.Width, ColumnHlink.Size.Height)
        ColumnHlink.Text = TextBox.Text
        TextBox.Visible = False
        ColumnHlink.Visible = True
        AddHandler DataGridTableStyle.DataGrid.Scroll, AddressOf HandleScroll
        ColumnHlink.BringToFront()
        ColumnHlink.Focus()

    End Sub
    ''' <summary>
    ''' Returns True whether or not anything was pending, so the grid always treats the commit as
    ''' successful.
    ''' </summary>
    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, _
        ByVal rowNum As Integer) As Boolean
        If m_bolIsEditing Then
            m_bolIsEditing = False
            SetColumnValueAtRow(dataSource, rowNum, ColumnHlink.Text)
            _str = ""
        End If
        Return True
    End Function
    Protected Overrides Sub ConcedeFocus()
        Console.WriteLine("ConcedeFocus")
        MyBase.ConcedeFocus()

    End Sub
    ' this routine fills the textbox of the grid
    Protected Overrides Function GetColumnValueAtRow(ByVal source As CurrencyManager, _
        ByVal rowNum As Integer) As Object
        Dim cv As Object

        ' Both branches return the base value unchanged, DBNull included.
        cv = MyBase.GetColumnValueAtRow(source, rowNum)
        'test if this row contains null
        'which can happen if user types ESC

        If Not IsDBNull(cv) Then
            Return cv
        Else
            Return cv
        End If
    End Function
    ' this routine sets the value in the dataset with the content of the grid
    Protected Overrides Sub SetColumnValueAtRow(ByVal _
       source As CurrencyManager, ByVal rowNum As Integer, _
       ByVal value As Object)
        Dim cv As Object = value

        MyBase.SetColumnValueAtRow(source, rowNum, cv)

    End Sub
    Protected Sub SetColumnText(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim intLenString, intHashCode As Integer
        Dim m_keyChar As String
        ' The character's hash is compared with a fixed value that the comment below marks as
        ' Backspace.
        intHashCode = e.KeyChar.GetHashCode
        m_keyChar = e.KeyChar.ToString
        intLenString = Trim(TextBox.Text).Length
        If intHashCode = 524296 Then    'Press Backspace
            'Do not add "m_keychar" into the string
            intLenString = Len(_str)
            ' With an empty _str, Backspace changes nothing. For example, "abc" becomes "ab".
            If intLenString <> 0 Then
                _str = Mid(_str, 1, intLenString - 1)    'Eliminate 1 character in the end

            End If
        Else
            ' otherwise, add m_keyChar into the end of the string
            _str = _str & m_keyChar
        End If
        ' The link shows the whole accumulated string, so each key press replaces the displayed
        ' text.
        ColumnHlink.Text = _str
    End Sub
End Class

Public Class NoKeyUpHyperLink
    Inherits LinkLabel
    Private WM_KEYUP As Integer = &H101S
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Key-up messages are dropped. Every other message goes to the base LinkLabel.
        If m.Msg = WM_KEYUP Then
        Else
            MyBase.WndProc(m)
        End If
    End Sub
End Class

Public Class DataTableCollection
    Inherits CollectionBase

    Default Public Property Item(ByVal index As Integer) As DataTable
        Get
            ' The cast assumes only DataTable objects were stored through this class's members.
            Return CType(List(index), DataTable)
        End Get
        Set(ByVal Value As DataTable)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As DataTable) As Integer
        Return List.Add(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As DataTable)
        List.Insert(index, value)
    End Sub

    Public Sub Remove(ByVal value As DataTable)
        List.Remove(value)
        Dim grid As New EnhancedDataGrid
    End Sub
End Class
