''' <summary>
''' Handler signature for events that pass DataGridFormatCellEventArgs for a grid cell.
''' </summary>
Public Delegate Sub FormatCellEventHandler(ByVal sender As Object, ByVal e As DataGridFormatCellEventArgs)

''' <summary>
''' Event data for FormatCellEventHandler.
''' </summary>
Public Class DataGridFormatCellEventArgs
    Inherits EventArgs
End Class
