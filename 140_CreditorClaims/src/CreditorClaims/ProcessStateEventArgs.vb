' Progress report for a long-running process: a message, a state, progress and position counters,
' a selection index that starts at -1, and a cancel flag.
Namespace CreditorClaims

    Public Class ProcessStateEventArgs
        Inherits System.EventArgs

        Public Message As String = String.Empty
        Public State As ProcessState = ProcessState.StartProcess
        Public Progress As Integer = 0
        Public Position As Integer = 0
        Public SelectedIndex As Integer = -1
        Public IsCancelled As Boolean = False

    End Class

End Namespace
