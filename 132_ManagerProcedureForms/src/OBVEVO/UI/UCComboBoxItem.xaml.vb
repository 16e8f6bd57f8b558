' Clicking a combo box entry makes it current: its Tag must hold the owning state and its
' DataContext the item, and if either is missing the click is ignored.
Imports System.Windows.Input

Namespace OBVEVO.UI

  Partial Public Class UCComboBoxItem

    Public Sub New()
      InitializeComponent()
    End Sub

    Private Sub Me_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseUp
      If TypeOf sender Is UCComboBoxItem Then
        Dim oUC As UCComboBoxItem = CType(sender, UCComboBoxItem)
        Dim state As UCComboBoxBaseState = CType(oUC.Tag, UCComboBoxBaseState)
        Dim item As ComboBoxItem = CType(oUC.DataContext, ComboBoxItem)
        If state IsNot Nothing AndAlso item IsNot Nothing Then
          state.CurrentItem = item
        End If
      End If
    End Sub

  End Class

End Namespace
