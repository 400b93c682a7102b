Imports System.Windows.Forms

''' <summary>
''' Designer component that only hosts the nested ButtonColumn and DataGridColumnClickArgs
''' classes.
''' </summary>
Public Class DataGridButtonColumn
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Adding itself to the container lets the container dispose this component along with the
    ''' form.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    'NOTE: The Component Designer requires this method
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Child components are released only on an explicit Dispose, not during finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'Note: Component Designer requires the following procedures
    '      Modify it using the Component Designer
    '      Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region


    Partial Public Class ButtonColumn
        Inherits System.Windows.Forms.DataGridTextBoxColumn


        Dim intColumn As Integer
        Private rectPaint As Rectangle = New Rectangle
        ''' <summary>
        ''' Field initializers run after the base constructor, so the base TextBox and its font
        ''' already exist here.
        ''' </summary>
        Dim fnt As Font = New Font(MyBase.TextBox.Font.Name, MyBase.TextBox.Font.Size, FontStyle.Regular)
        ''' <summary>
        ''' Click is raised only once dg refers to a grid, because MouseUp is wired through
        ''' WithEvents.
        ''' </summary>
        WithEvents dg As DataGrid
        ''' <summary>
        ''' One-shot timer that repaints a single cell after a delay.
        ''' </summary>
        WithEvents tmrRedraw As Timer = New Timer
        Dim ptRedraw As Point
        Private m_colBack As Color = SystemColors.Control
        Private m_colFore As Color = SystemColors.ControlText

        Public strColName As String
        Public strOriginName As String

        Public Event Click(ByVal sender As Object, ByVal e As DataGridColumnClickArgs)

        Public Property Font() As Font
            Get
                Return fnt
            End Get
            Set(ByVal Value As Font)
                fnt = Value
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return m_colBack
            End Get
            Set(ByVal Value As Color)
                m_colBack = Value
            End Set
        End Property

        Public Property ForeColor() As Color
            Get
                Return m_colFore
            End Get
            Set(ByVal Value As Color)
                m_colFore = Value
            End Set
        End Property
        ''' <summary>
        ''' Left empty so clicking the cell never opens the text box editor and the cell behaves
        ''' like a button.
        ''' </summary>
        Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        End Sub 'Edit

        Sub New()
            MyBase.New()

            AddHandler MyBase.TextBox.MouseDown, New MouseEventHandler(AddressOf dg_MouseDown)

            ' Delay of 600 ms before the pending cell is repainted.
            tmrRedraw.Interval = 600
        End Sub
        Private Sub tmrRedraw_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrRedraw.Tick
            ' Disabled first so each Enabled = True yields exactly one repaint.
            tmrRedraw.Enabled = False
            Dim rectPaint As Rectangle
            ' GetCellBounds takes row then column, so ptRedraw.X holds the row and ptRedraw.Y
            ' the column.
            rectPaint = DataGridTableStyle.DataGrid.GetCellBounds(ptRedraw.X, ptRedraw.Y)

            DataGridTableStyle.DataGrid.Invalidate(rectPaint)
        End Sub

        Private Sub dg_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dg.MouseUp
            Dim ht As DataGrid.HitTestInfo
            ht = dg.HitTest(New Point(e.X, e.Y))

            ' The column and the hit type must both match, so clicks on headers or outside the
            ' cells raise nothing.
            If ht.Column = intColumn And ht.Type = DataGrid.HitTestType.Cell Then
                RaiseEvent Click(Me, New DataGridColumnClickArgs(ht.Row, intColumn))
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Row and column of a clicked button cell, fixed at construction.
    ''' </summary>
    Public Class DataGridColumnClickArgs
        Inherits EventArgs

        Private m_intRow As Integer
        Private m_intCol As Integer

        Public Sub New(ByVal intRow As Integer, ByVal intCol As Integer)
            m_intRow = intRow
            m_intCol = intCol
        End Sub

        Public ReadOnly Property Row() As Integer
            Get
                Return m_intRow
            End Get
        End Property

        Public ReadOnly Property Column() As Integer
            Get
                Return m_intCol
            End Get
        End Property
    End Class

End Class
