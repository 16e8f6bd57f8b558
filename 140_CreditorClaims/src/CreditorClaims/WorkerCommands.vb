' Holds fixed string keys naming worker-related commands, kept in one non-inheritable class so
' every caller matches on the same text.
Namespace CreditorClaims
Public NotInheritable Class WorkerCommands
    Public Const NewWorkerKey As String = "NewWorker"
    Public Const GridFiredKey As String = "GridFired"
    Public Const WorkerPropertiesKey As String = "WorkerProperties"
    Public Const DeleteWorkerKey As String = "DeleteWorker"
    Public Const ResizeKey As String = "Resize"
    ''' <summary>
    ''' Unlike the other constants, this value ends in a period, so it acts as a prefix joined with
    ''' further text rather than as a complete key.
    ''' </summary>
    Public Const ProcedurePrefix As String = "Procedure."
    Public Const FiredWorkersKey As String = "FiredWorkers"
    Public Const ImportFromBufferKey As String = "ImportFromBuffer"
    Public Const ShowWorkerFiredNotificationFormKey As String = "ShowWorkerFiredNotificationForm"
    Public Const ShowWorkerDismissalOrderFormKey As String = "ShowWorkerDismaissalOrderForm"
End Class
End Namespace
