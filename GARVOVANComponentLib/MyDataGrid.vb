Imports System
Imports System.Windows.Forms

Public Class MyDataGrid
    Inherits DataGrid

    Public Event EnterPressed()

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        Dim blnResult As Boolean
        Try
            If (msg.Msg = 256) Then
                Select Case keyData
                    Case Keys.Enter
                        RaiseEvent EnterPressed()
                        ' Enter is raised to the host first, then still passed to the base grid,
                        ' so the grid's own Enter handling runs after the event handlers.
                        Return MyBase.ProcessCmdKey(msg, keyData)
                End Select
            End If
            ' Other keys go to the base grid, which also hands them to the form's menu shortcuts.
            Return MyBase.ProcessCmdKey(msg, keyData)
        Catch ex As Exception
            Me.ResetText()
        End Try

        ' A caught exception returns False.
        Return blnResult
    End Function 'ProcessCmdKey

End Class
