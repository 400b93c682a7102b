Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Date column that shows a date picker over the cell while editing and reads and writes values as
''' en-GB dates.
''' </summary>
Public Class DataGridDTPColumn
    Inherits DataGridTextBoxColumn
    Public ColumnDTP As NoKeyUpDTP
    Private _source As CurrencyManager
    Private m_intRowNum As Integer
    Private m_bolIsEditing As Boolean
    ''' <summary>
    ''' Shared by all instances, so each new column resets it to -1.
    ''' </summary>
    Public Shared intRowCount As Integer
    Private FormatDTP As DateTimePickerFormat = DateTimePickerFormat.Short
    ''' <summary>
    ''' Used by the picker only when the format is Custom.
    ''' </summary>
    Private customFormatDTP As String = "dd-MMM-yyyy"
    Private CustomDTPFormat As String
    ''' <summary>
    ''' Uses day-first British parsing without the user's overrides, so machine settings do not
    ''' change how dates are read.
    ''' </summary>
    Dim myCIintl As New System.Globalization.CultureInfo("en-GB", False)
    Public strColName As String
    Public strOriginName As String

    Public Sub New()

        _source = Nothing
        m_bolIsEditing = False
        intRowCount = -1

        ColumnDTP = New NoKeyUpDTP

        AddHandler ColumnDTP.Leave, AddressOf LeaveComboBox
        AddHandler ColumnDTP.ValueChanged, AddressOf ComboStartEditing

    End Sub

    ''' <summary>
    ''' The picker sits at a fixed position, so it is hidden on scroll instead of drifting away from
    ''' its cell.
    ''' </summary>
    Private Sub HandleScroll(ByVal sender As Object, ByVal e As System.EventArgs)

        If ColumnDTP.Visible Then
            ColumnDTP.Hide()
        End If

    End Sub

    'As soon as we have a value changed we need to know we're in the middle of editing
    'to set the text in combo to the dataGridView so it dsiplays. If we wait until the user
    'leaves the control, it won't display until after editing has passed

    Private Sub ComboStartEditing(ByVal sender As Object, ByVal e As System.EventArgs)

        m_bolIsEditing = True
        ' Marks the cell dirty so the grid calls Commit and shows the new value at once.
        Me.ColumnStartedEditing(sender)

    End Sub


    Private Sub LeaveComboBox(ByVal sender As Object, ByVal e As System.EventArgs)

        If m_bolIsEditing Then
            SetColumnValueAtRow(_source, m_intRowNum, ColumnDTP.Text)
            m_bolIsEditing = False
            Me.Invalidate()
        End If

        ColumnDTP.Hide()

        AddHandler Me.DataGridTableStyle.DataGrid.Scroll, AddressOf HandleScroll

    End Sub

    Public Property FormatCalenderDG() As DateTimePickerFormat
        Get
            Return FormatDTP
        End Get
        Set(ByVal Value As DateTimePickerFormat)
            FormatDTP = Value
        End Set
    End Property

    Public Property CustomFormatCalenderDG() As String
        Get
            Return customFormatDTP
        End Get
        Set(ByVal Value As String)
            customFormatDTP = Value
        End Set
    End Property

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)

        ' The base Edit positions the text box to the cell bounds first; the picker then copies
        ' its location and width but keeps its own height.
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
        m_intRowNum = rowNum

        _source = source
        ColumnDTP.Parent = Me.TextBox.Parent
        ColumnDTP.Location = Me.TextBox.Location

        ColumnDTP.Size = New System.Drawing.Size(Me.TextBox.Size.Width, ColumnDTP.Size.Height)
        ColumnDTP.Format = FormatCalenderDG
        ColumnDTP.CustomFormat = CustomFormatCalenderDG

        ' Throws if the cell text is not a date; DBNull cells arrive as today's date.
        ColumnDTP.Value = Convert.ToDateTime(Me.TextBox.Text, myCIintl)
        Me.TextBox.Visible = False
        ColumnDTP.Visible = True

        AddHandler Me.DataGridTableStyle.DataGrid.Scroll, AddressOf HandleScroll

        ColumnDTP.BringToFront()
        ' Focusing the picker ensures Leave fires later, which writes the value back.
        ColumnDTP.Focus()

    End Sub

    Protected Overrides Function Commit(ByVal dataSource As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Boolean
        ' Writes only when the picker changed; returning True always ends the edit.
        If m_bolIsEditing Then
            m_bolIsEditing = False
            SetColumnValueAtRow(dataSource, rowNum, ColumnDTP.Text)
        End If
        Return True
    End Function

    Protected Overrides Sub ConcedeFocus()

        System.Console.WriteLine("ConcedeFocus")

        '------------------------------------------------------------------------------------------
        ' Had intermittent focus problems with cell cursor sometimes remaining on the combo in the
        ' previous column. This seemed to be the solution
        '------------------------------------------------------------------------------------------

        MyBase.ConcedeFocus()

    End Sub

    ''' <summary>
    ''' DBNull becomes today's date so display and Edit always have a date to parse.
    ''' </summary>
    Protected Overrides Function GetColumnValueAtRow(ByVal [source] As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer) As Object

        Dim objColumnValueAtRow As Object = MyBase.GetColumnValueAtRow([source], rowNum)
        If Not IsDBNull(objColumnValueAtRow) Then
            Return objColumnValueAtRow
        Else
            Return Today
        End If

    End Function

    Protected Overrides Sub SetColumnValueAtRow(ByVal [source] As CurrencyManager, ByVal rowNum As Integer, ByVal value As Object)
        ' Text is parsed day-first; non-date text throws here.
        Dim objValue As Object = Convert.ToDateTime(value, myCIintl)
        MyBase.SetColumnValueAtRow([source], rowNum, objValue)
    End Sub

End Class
