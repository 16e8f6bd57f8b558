' Declares delegate signatures for callbacks, procedure events, process-stage handlers and UI
' hooks, plus an enumeration of registration states.
Imports System.Windows

Namespace ManagerProcedureForms
Public Delegate Sub ActionCallback(ByVal sender As Object)
Public Delegate Sub ProcedureEventHandler(ByVal sender As Object, ByVal e As ProcessStartArgs)
''' <summary>
''' Each Process*Handler pairs the sender with its own event-args type, so a handler written for one
''' stage cannot be attached to another.
''' </summary>
Public Delegate Sub ProcessStartedHandler(ByVal sender As Object, ByVal e As CellFormatEventArgs)
Public Delegate Sub ProcessErrorHandler(ByVal sender As Object, ByVal e As CellEditStateEventArgs)
Public Delegate Sub ProcessCancelHandler(ByVal sender As Object, ByVal e As CellValueCommitEventArgs)
Public Delegate Sub ProcessWarningHandler(ByVal sender As Object, ByVal e As CellValueChangingEventArgs)
Public Delegate Sub ProcessEndedHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
Public Delegate Sub NotifyCallback()

End Namespace

Namespace OBVEVO.UI
    Public Delegate Sub ChangeCurrentItem()
    Public Delegate Function CheckEnabled() As Boolean
End Namespace

Namespace OBVEVO.WorkContext
    ''' <summary>
    ''' No values are given, so the members number 0 to 5 in declaration order.
    ''' </summary>
    Public Enum StatusRegistred
        NotRegistred

        IsSupported

        IsSupportedExpired

        NotSupported

        PureTrial

        PureTrialExpired

    End Enum
End Namespace
