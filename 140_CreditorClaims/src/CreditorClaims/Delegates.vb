' Declares the delegate signatures for notifications and cell events: each takes a sender, the
' cell events add a specific event-args type, and RefreshHandler takes nothing.
Namespace CreditorClaims

Public Delegate Sub NotifyHandler(sender As Object)

Public Delegate Sub ValueChangedHandler(sender As Object, e As CellValueChangedEventArgs)
Public Delegate Sub ContextEventHandler(sender As Object, e As ProcessStateEventArgs)
Public Delegate Sub ItemEventHandler(sender As Object, e As CellFormatEventArgs)
Public Delegate Sub ValueEventHandler(sender As Object, e As CellEditStateEventArgs)
Public Delegate Sub StateEventHandler(sender As Object, e As CellValueCommitEventArgs)
Public Delegate Sub ChangeEventHandler(sender As Object, e As CellValueChangingEventArgs)

Public Delegate Sub RefreshHandler()

End Namespace
