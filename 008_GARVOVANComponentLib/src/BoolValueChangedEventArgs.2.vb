''' <summary>
''' Handler signature for events that pass BoolValueChangedEventArgs when a Boolean value
''' changes.
''' </summary>
Public Delegate Sub BoolValueChangedEventHandler(ByVal sender As Object, ByVal e As BoolValueChangedEventArgs)
