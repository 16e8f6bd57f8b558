' A procedure sink is told of selection, change and cancellation; the first two receive a notifier
' for showing messages.
Namespace ManagerProcedureForms
Public Interface IUpdateNotifier
    Sub ShowNotifyUpdate(ByVal message As String)
End Interface

Public Interface IProcedureSink

    Sub OnProcedureSelected(ByVal notifier As IUpdateNotifier)

    Sub OnProcedureChanged(ByVal notifier As IUpdateNotifier)

    Sub OnProcedureCancelled()

End Interface

End Namespace
