' Carries the settings and outcome of one process launch as event data.
Namespace ManagerProcedureForms

    ''' <summary>
    ''' Параметры запуска процесса
    ''' </summary>
    Public Class ProcessStartArgs
        Inherits EventArgs

        Public CommandLine As String = String.Empty
        Public StartMode As ProcessStage = ProcessStage.StartProcess
        Public Timeout As Integer = 0
        Public Attempts As Integer = 0
        ''' <summary>
        ''' Stays at -1 and Completed stays False until someone sets them.
        ''' </summary>
        Public ExitCode As Integer = -1
        Public Completed As Boolean = False

    End Class

End Namespace
