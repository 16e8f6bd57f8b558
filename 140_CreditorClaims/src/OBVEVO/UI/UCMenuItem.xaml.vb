' Menu entry view that marks the preview mouse-up handled for disabled actions, which in WPF also
' suppresses the paired MouseUp that would run the command.
Imports System.Windows.Input

Namespace OBVEVO.UI

    Partial Public Class UCMenuItem
        Inherits UCActionBase

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

        End Sub

        Private Sub Me_MouseUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.PreviewMouseUp
            If TypeOf DataContext Is UIAction Then
                e.Handled = Not CType(DataContext, UIAction).IsEnabled
            End If
        End Sub
    End Class

End Namespace
