' Provides a button that raises BeforeClick to its handlers on each click and then opens a modal
' frmLookUpFind search dialog. The dialog is given the lookup table, the target controls and the
' size that were stored earlier through write-only properties. When the dialog closes, its
' isRowSelected result is copied back and the dialog is disposed. The caller must set dTableLookUp
' before any click, because the dialog reads the table as it loads.
Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
<DefaultEvent("BeforeClick")> _
Public Class LookUpTableButton
    Inherits Button

    ''' <summary>
    ''' Adding the button to the container lets the container dispose it along with its other
    ''' components.
    ''' </summary>
    Public Sub New(ByVal Container As IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "Declaration"
    Private P_formSize As Size
    Private P_isRowSelected As Boolean
    Private P_objControl() As System.Windows.Forms.Control
    Private P_dTableLookUp As DataTable
    Private aListControlForReturnValue As ArrayList
#End Region

#Region "  Event Declaration  "
    Public Event BeforeClick As EventHandler
#End Region

    Public WriteOnly Property FormSize() As Size
        Set(ByVal Value As Size)
            P_formSize = Value
        End Set
    End Property

    Public Property isRowSelected() As Boolean
        Get
            Return P_isRowSelected
        End Get
        Set(ByVal Value As Boolean)
            P_isRowSelected = Value
        End Set
    End Property

    Public WriteOnly Property objControl() As System.Windows.Forms.Control()
        Set(ByVal Value As System.Windows.Forms.Control())
            P_objControl = Value
        End Set
    End Property

    Public WriteOnly Property dTableLookUp() As DataTable
        Set(ByVal Value As DataTable)
            P_dTableLookUp = Value
        End Set
    End Property

#Region "  Private method  "
    Private Sub Search()
        Dim objSearch As New frmLookUpFind
        objSearch.objControl = P_objControl
        objSearch.dTableLookUp = P_dTableLookUp
        objSearch.Size = P_formSize
        ' ShowDialog blocks until the form closes, so the flag read next reflects the user's final
        ' choice.
        objSearch.ShowDialog()
        P_isRowSelected = objSearch.isRowSelected
        objSearch.Dispose()
    End Sub
#End Region

#Region "  Event method  "
    Private Sub tlbTextBoxLookUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        ' BeforeClick runs before the dialog opens, so a handler can still change the table,
        ' controls or size that Search passes on.
        RaiseEvent BeforeClick(sender, e)
        Search()
    End Sub
#End Region

End Class
