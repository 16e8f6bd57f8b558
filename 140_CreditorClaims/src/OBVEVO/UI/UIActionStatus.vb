' Status action whose title reports whether the main database is reachable; Refresh re-reads that
' from the main controller.
Imports OBVEVO.UIBase

Namespace OBVEVO.UI

Public Class UIActionStatus
    Inherits OBVEVO.UI.UIAction

    Public Sub New()
        MyBase.New("Статус: доступна основная база", String.Empty)

        ' Set after the base constructor has already raised IsEnabled. The base constructor also
        ' calls the overridden Refresh, so the main controller must exist at construction.
        _isEnabled = False

    End Sub

    Public Overrides Sub Refresh()
        Me.UpdateTitle()

    End Sub

    Private Sub UpdateTitle()
        _title = IIf(DirectCast(AMABaseController.Instance, ManagerProcedureForms.MainController).AMAState.IsAccessMasterDB, "Статус: доступна основная база", "Статус: нет связи с основной базой")
        MyBase.OnPropertyChanged("Title")
    End Sub

End Class

End Namespace
