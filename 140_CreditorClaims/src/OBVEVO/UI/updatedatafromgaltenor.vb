' Opens the data exchange dialog for the current procedure over the main window, when a procedure
' is selected.
Imports System.Windows
Imports CreditorClaims
Imports OBVEVO.UIBase

Namespace OBVEVO.UI
Public Class updateDataFromGalteNor
    Private ReadOnly Property AMAState As WorkspaceState
        Get
            Return CType(AMABaseController.Instance, MainController).AMAState
        End Get
    End Property

    Public Sub btnUpdateDataFromGalteNor_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' An empty ManProcId means no procedure is selected, so nothing is opened.
        If AMAState.ManProcId.Equals(Guid.Empty) Then Return
        Using form As New DataExchangeForm(AMAState.ManProcId)
            form.ShowDialog(AMAState.MainForm)
        End Using
    End Sub


End Class
End Namespace
