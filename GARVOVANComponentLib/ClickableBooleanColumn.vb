''' <summary>
''' The Boolean column that EnhancedDataGrid.DataGridColumnStyle makes for grdBoolean, named like
''' the grid's other column styles.
''' </summary>
Public Class ClickableBooleanColumn
    Inherits DataGridBoolColumn

    Public strColName As String
    Public strOriginName As String
End Class
