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
        Catch ex As Exception
            Me.ResetText()
        End Try

        ' Keys other than Enter, and any caught exception, return False.
        Return blnResult
    End Function 'ProcessCmdKey

End Class
