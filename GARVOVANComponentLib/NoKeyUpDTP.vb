Imports System.Windows.Forms

''' <summary>
''' Date picker that discards key-up messages.
''' </summary>
Public Class NoKeyUpDTP
    Inherits DateTimePicker

    Private WM_KEYUP As Integer = &H101

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' WM_KEYUP never reaches the base control; key-down is still handled.
        If m.Msg = WM_KEYUP Then

        Else
            MyBase.WndProc(m)
        End If

    End Sub

End Class
