' Code-behind for a section tile. Its DataContext is an AMASection, and a mouse-up runs that
' section's command through the controller.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports GARTARO.Common
Imports OBVEVO.UIBase

Namespace OBVEVO.UI

Partial Public Class PanelSection
    Private ReadOnly Property State As AMASection
        Get
            Return Me.DataContext
        End Get
    End Property

    Private Sub Section_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        AMABaseController.Instance.DoCommand(Me.State.Command)
    End Sub

End Class
End Namespace
