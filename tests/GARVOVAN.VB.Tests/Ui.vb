Imports System.Reflection

''' <summary>Hosts controls on a shown form, types and clicks into them as a user does, reads private members and answers modal forms.</summary>
Public Module Ui
    Public Function Host(ByVal ParamArray controls() As Control) As Form
        Dim frm As New Form With {.Width = 700, .Height = 500}
        For Each ctl As Control In controls
            frm.Controls.Add(ctl)
        Next
        frm.Show()
        Activate(frm)
        Return frm
    End Function

    Public Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XDefaultRootWindow Lib "libX11" (ByVal display As IntPtr) As IntPtr
    Private Declare Ansi Function XInternAtom Lib "libX11" (ByVal display As IntPtr, ByVal name As String, ByVal onlyIfExists As Boolean) As IntPtr
    Private Declare Function XChangeProperty Lib "libX11" (ByVal display As IntPtr, ByVal window As IntPtr, ByVal [property] As IntPtr, ByVal type As IntPtr, ByVal format As Integer, ByVal mode As Integer, ByRef data As IntPtr, ByVal count As Integer) As Integer
    Private Declare Function XFlush Lib "libX11" (ByVal display As IntPtr) As Integer
    Private Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal screen As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delay As IntPtr) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal button As Integer, ByVal isPress As Boolean, ByVal delay As IntPtr) As Integer
    Private Declare Function XTestFakeKeyEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal keycode As Integer, ByVal isPress As Boolean, ByVal delay As IntPtr) As Integer
    Private Declare Function XKeysymToKeycode Lib "libX11" (ByVal display As IntPtr, ByVal keysym As IntPtr) As Integer
    Private Declare Ansi Function XStringToKeysym Lib "libX11" (ByVal name As String) As IntPtr
    Private s_display As IntPtr

    ''' <summary>Names frm the active window on the root window, as a window manager would; Mono's SendKeys types into it.</summary>
    Public Sub Activate(ByVal frm As Form)
        If s_display = IntPtr.Zero Then s_display = XOpenDisplay(IntPtr.Zero)
        Dim window As IntPtr = frm.Handle
        XChangeProperty(s_display, XDefaultRootWindow(s_display), XInternAtom(s_display, "_NET_ACTIVE_WINDOW", False), New IntPtr(33), 32, 0, window, 1)
        XFlush(s_display)
        Pump()
    End Sub

    ''' <summary>Types keys (SendKeys syntax) into the active form, each string once the one before has been handled.</summary>
    Public Sub Type(ByVal ParamArray keys() As String)
        Dim steps As New List(Of Action)
        For Each strKeys As String In keys
            steps.Add(Sub() SendKeys.Send(strKeys))
        Next
        steps.Add(Sub() Pump())
        steps.Add(Sub() Pump())
        InLoop(steps.ToArray())
    End Sub

    ''' <summary>Clicks a point of ctl (its middle unless given) with the left button (or button 3, the right), through the X server as the mouse does.</summary>
    Public Sub Click(ByVal ctl As Control, Optional ByVal pt As Point? = Nothing, Optional ByVal intButton As Integer = 1)
        PointAt(ctl, pt)
        XTestFakeButtonEvent(s_display, intButton, True, IntPtr.Zero)
        XTestFakeButtonEvent(s_display, intButton, False, IntPtr.Zero)
        Settle()
    End Sub

    ''' <summary>Presses a key, by X keysym name, with any modifier keys held (such as Control_L), through the X server as the keyboard does; the pointer rests on ctl, whose window takes the key.</summary>
    Public Sub Key(ByVal ctl As Control, ByVal strKeysym As String, ByVal ParamArray modifiers() As String)
        PointAt(ctl, Nothing)
        Dim keycodes As New List(Of Integer)(modifiers.Concat(New String() {strKeysym}).Select(Function(k) XKeysymToKeycode(s_display, XStringToKeysym(k))))
        ' Keys are handled inside a real message loop, which runs the command-key processing.
        InLoop(Sub()
                   For Each keycode As Integer In keycodes
                       XTestFakeKeyEvent(s_display, keycode, True, IntPtr.Zero)
                   Next
                   For Each keycode As Integer In Enumerable.Reverse(keycodes)
                       XTestFakeKeyEvent(s_display, keycode, False, IntPtr.Zero)
                   Next
                   XFlush(s_display)
               End Sub, Sub() Pump(), Sub() Pump())
    End Sub

    ''' <summary>Clicks a cell of a data grid, a little inside its left edge.</summary>
    Public Sub ClickCell(ByVal grid As DataGrid, ByVal intRow As Integer, ByVal intColumn As Integer)
        Dim rect As Rectangle = grid.GetCellBounds(intRow, intColumn)
        Click(grid, New Point(rect.X + 5, rect.Y + rect.Height \ 2))
    End Sub

    ''' <summary>Clicks a tree node's text.</summary>
    Public Sub ClickNode(ByVal node As TreeNode)
        Click(node.TreeView, New Point(node.Bounds.X + 5, node.Bounds.Y + node.Bounds.Height \ 2))
    End Sub

    Private Sub PointAt(ByVal ctl As Control, ByVal pt As Point?)
        If s_display = IntPtr.Zero Then s_display = XOpenDisplay(IntPtr.Zero)
        Dim ptScreen As Point = ctl.PointToScreen(If(pt, New Point(ctl.Width \ 2, ctl.Height \ 2)))
        XTestFakeMotionEvent(s_display, -1, ptScreen.X, ptScreen.Y, IntPtr.Zero)
    End Sub

    Private Sub Settle()
        XFlush(s_display)
        For i As Integer = 1 To 10
            Threading.Thread.Sleep(20)
            Application.DoEvents()
        Next
    End Sub

    Public Function Raise(Of T As EventArgs)(ByVal target As Object, ByVal strMethod As String, ByVal e As T) As T
        Dim type As Type = target.GetType()
        Dim method As MethodInfo = Nothing
        While method Is Nothing
            method = type.GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            type = type.BaseType
        End While
        method.Invoke(target, New Object() {e})
        Return e
    End Function

    ''' <summary>A private field or property of target, by name; with a value, sets it first.</summary>
    Public Function Member(ByVal target As Object, ByVal strName As String, Optional ByVal value As Object = Nothing) As Object
        Dim type As Type = target.GetType()
        While type IsNot Nothing
            Dim fld As FieldInfo = type.GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If fld IsNot Nothing Then
                If value IsNot Nothing Then fld.SetValue(target, value)
                Return fld.GetValue(target)
            End If
            Dim prop As PropertyInfo = type.GetProperty(strName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.DeclaredOnly)
            If prop IsNot Nothing AndAlso prop.GetIndexParameters().Length = 0 Then
                If value IsNot Nothing Then prop.SetValue(target, value, Nothing)
                Return prop.GetValue(target, Nothing)
            End If
            type = type.BaseType
        End While
        Return Nothing
    End Function

    ''' <summary>Runs each step from a timer inside a real message loop, then leaves it; a step's exception is thrown again after.</summary>
    Public Sub InLoop(ByVal ParamArray steps() As Action)
        Dim intStep As Integer = 0
        Dim exStep As Exception = Nothing
        Dim ctx As New ApplicationContext()
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 Try
                                     If intStep < steps.Length AndAlso exStep Is Nothing Then
                                         intStep += 1
                                         steps(intStep - 1)()
                                         Return
                                     End If
                                 Catch ex As Exception
                                     exStep = ex
                                 End Try
                                 tmr.Stop()
                                 ctx.ExitThread()
                             End Sub
        tmr.Start()
        Application.Run(ctx)
        tmr.Dispose()
        If exStep IsNot Nothing Then Throw New TargetInvocationException(exStep)
    End Sub

    ''' <summary>Runs show, which opens a modal form; once it is up, act runs on it (and should close it). Forms already open are passed over.</summary>
    Public Sub WithModal(ByVal show As Action, ByVal act As Action(Of Form))
        Dim frmSeen As Form = Nothing
        Dim exAct As Exception = Nothing
        Dim frmsOpen As Form() = Application.OpenForms.Cast(Of Form)().ToArray()
        Dim tmr As New Timer With {.Interval = 100}
        AddHandler tmr.Tick, Sub()
                                 Dim frm As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso Not frmsOpen.Contains(f))
                                 If frm Is Nothing Then Return
                                 tmr.Stop()
                                 frmSeen = frm
                                 Try
                                     act(frm)
                                 Catch ex As Exception
                                     exAct = ex
                                     frm.DialogResult = DialogResult.Cancel
                                 End Try
                             End Sub
        tmr.Start()
        Try
            show()
        Finally
            tmr.Dispose()
        End Try
        If exAct IsNot Nothing Then Throw New TargetInvocationException(exAct)
        Assert.IsNotNull(frmSeen, "no modal form was shown")
    End Sub
End Module
