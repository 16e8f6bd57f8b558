' Interface action whose enabled state comes either from a fixed flag or from a delegate evaluated
' on each read. Refresh re-raises IsEnabled so bindings pick up the current value.
Namespace OBVEVO.UI
''' <summary>
''' Класс для хранения информации для создания признака состояния интерфейса
''' </summary>
Public Class UIAction
    Inherits OBVEVO.UI.UIActionBase
    Private _delegateCheckEnabled As CheckEnabled = Nothing
    Protected _isEnabled As Boolean = True

    Public ReadOnly Property IsEnabled As Boolean
        Get
            ' When a delegate is given, it always takes precedence over _isEnabled.
            If (_delegateCheckEnabled IsNot Nothing) Then
                Return _delegateCheckEnabled()
            Else
                Return _isEnabled
            End If

        End Get
    End Property

    Public Sub New(title As String, statusType As String)
        Me.New(title, statusType, True)
    End Sub

    Public Sub New(title As String, statusType As String, isEnabled As Boolean)
        MyBase.New(title, statusType)
        _isEnabled = isEnabled

        ' Refresh is overridable, so this call runs a derived class's override during
        ' construction.
        Me.Refresh()
    End Sub

    Public Sub New(title As String, statusType As String, delegateCheckEnabled As CheckEnabled)
        MyBase.New(title, statusType)
        _delegateCheckEnabled = delegateCheckEnabled
        Me.Refresh()
    End Sub

    Public Overrides Sub Refresh()
        MyBase.OnPropertyChanged("IsEnabled")
    End Sub

End Class
End Namespace
