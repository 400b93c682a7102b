''' <summary>
''' Event arguments for the two selection events: each keeps, read-only, the grid row or tree data
''' given to its constructor, plus the inherited Cancel flag that the raising helpers return to
''' their callers.
''' </summary>
Public Class DropDownTableEventArgs
    Inherits System.ComponentModel.CancelEventArgs

    Private m_datarow As DataRowView

    Public Sub New(ByVal newDataRow As DataRowView)
        m_datarow = newDataRow
    End Sub

    Public ReadOnly Property DataRow() As DataRowView
        Get
            Return m_datarow
        End Get
    End Property
End Class

Public Class DropDownTreeViewEventArgs
    Inherits System.ComponentModel.CancelEventArgs
    Private objData As DropDownTreeViewData

    Public Sub New(ByVal Data As DropDownTreeViewData)
        Me.objData = Data
    End Sub

    Public ReadOnly Property Data() As DropDownTreeViewData
        Get
            Return Me.objData
        End Get
    End Property
End Class
