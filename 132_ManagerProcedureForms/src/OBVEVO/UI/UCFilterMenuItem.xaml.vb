' Code-behind for a filter menu item, exposing its DataContext as the UIActionBase it is bound to.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports OBVEVO.UIBase
Imports GARTARO.Common

Namespace OBVEVO.UI

Partial Public Class UCFilterMenuItem
    Private ReadOnly Property State As UIActionBase
        Get
            Return Me.DataContext
        End Get
    End Property
End Class
End Namespace
