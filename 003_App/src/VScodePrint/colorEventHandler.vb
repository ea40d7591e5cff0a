' Declares the callback signature for events that carry a ColorEventArgs payload.
Namespace VScodePrint
    Public Delegate Sub colorEventHandler(ByVal sender As Object, ByVal e As ColorEventArgs)
End Namespace
