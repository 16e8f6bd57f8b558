Namespace App.Payments
    Partial Class SchedulerView
        Inherits CreditorClaims.BrowserContentView

        Protected Overrides Sub Dispose(disposing As Boolean)
            CancelAllBackgroundTasks()
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
