' Holds fixed text names for worker-related commands as public constants in one non-inheritable
' class, so other code can use the constant instead of repeating the literal.
Namespace ManagerProcedureForms
Public NotInheritable Class WorkerCommands

#Region "Constants"

    Public Const NewWorkerCommand As String = "NewWorker"
    Public Const GridFiredCommand As String = "GridFired"
    Public Const WorkerPropertiesCommand As String = "WorkerProperties"
    Public Const DeleteWorkerCommand As String = "DeleteWorker"
    Public Const ResizeCommand As String = "Resize"
    ''' <summary>
    ''' Unlike the other constants, this value ends in a period, so it reads as the start of a
    ''' longer command name rather than a whole one.
    ''' </summary>
    Public Const ProcedurePrefix As String = "Procedure."
    Public Const FiredWorkersCommand As String = "FiredWorkers"
    Public Const ImportFromBufferCommand As String = "ImportFromBuffer"
    Public Const ShowFiredNotificationFormCommand As String = "ShowWorkerFiredNotificationForm"
    Public Const ShowDismissalOrderFormCommand As String = "ShowWorkerDismaissalOrderForm"

#End Region

End Class
End Namespace
