Imports System.Windows.Forms

''' <summary>
''' Carries the row, column and new value of a changed checkbox cell.
''' </summary>
Public Class BoolValueChangedEventArgs
    Inherits EventArgs

    Private columnVal As Integer
    Private rowVal As Integer
    Private boolVal As Boolean

    ''' <summary>
    ''' Arguments are row first, then column.
    ''' </summary>
    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal val As Boolean)
        Me.rowVal = row
        Me.columnVal = col
        Me.boolVal = val
    End Sub

    ''' <summary>
    ''' Row and Column can be changed after construction, but BoolValue is read-only.
    ''' </summary>
    Public Property Column() As Integer
        Get
            Return columnVal
        End Get
        Set(ByVal Value As Integer)
            columnVal = Value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return rowVal
        End Get
        Set(ByVal Value As Integer)
            rowVal = Value
        End Set
    End Property

    Public ReadOnly Property BoolValue() As Boolean
        Get
            Return boolVal
        End Get
    End Property

End Class

''' <summary>
''' Handler signature for events that pass BoolValueChangedEventArgs when a Boolean value
''' changes.
''' </summary>
Public Delegate Sub BoolValueChangedEventHandler(ByVal sender As Object, ByVal e As BoolValueChangedEventArgs)
