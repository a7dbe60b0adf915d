' Declares the handler signature for events that carry ColorEventArgs.
Namespace VScodePrint2015

Public Delegate Sub colorEventHandler(ByVal sender As Object, ByVal e As ColorEventArgs)

End Namespace
