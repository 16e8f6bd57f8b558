' Binds the control to a generic state object built by Init; Refresh forwards new items to that
' state and is ignored until Init has run.
Imports System.Windows
Imports System.Windows.Controls

Namespace OBVEVO.UI

Partial Public Class UCComboBox
    Public State As UCComboBoxBaseState

    Sub Init(Of T As {ComboBoxItem})(ByVal items As List(Of T), ByVal id As Guid)
        State = New UCComboBoxState(Of T)(items, id)
        Me.DataContext = State
    End Sub

    Sub Refresh(ByVal items As System.Collections.IList, Optional ByVal selectedIndex As Integer = -1)
        If State IsNot Nothing Then
            State.LoadItems(items, selectedIndex)
        End If
    End Sub

End Class

End Namespace
