' Handles the button that opens DataExchangeForm for the current manager procedure, modal on the
' main form and disposed on close.
Imports System.Windows
Imports OBVEVO.Data
Imports OBVEVO.Common
Imports OBVEVO.UIBase
Imports ManagerProcedureForms

Namespace OBVEVO.UI
Class updateDataFromGalteNor

    Private ReadOnly Property CurrentState() As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Sub btnUpdateDataFromGalteNor_Click(sender As Object, e As RoutedEventArgs)
        ' With an empty ManProcId the click does nothing and no form is created.
        If Not CurrentState.ManProcId.Equals(Guid.Empty) Then
            Using formUpdateDataFromGalteNor = New DataExchangeForm(CurrentState.ManProcId)
                formUpdateDataFromGalteNor.ShowDialog(CurrentState.MainForm)
            End Using
        End If
    End Sub
End Class
End Namespace
