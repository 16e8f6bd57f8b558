' Groups child actions under one title and passes Refresh on to each of them.
Namespace OBVEVO.UI
Public Class ParentAction
    Inherits OBVEVO.UI.UIActionBase
    Private _subActions As List(Of OBVEVO.UI.UIActionBase)

    Public Property SubActions As List(Of OBVEVO.UI.UIActionBase)
        Get
            Return _subActions
        End Get
        Set(ByVal value As List(Of OBVEVO.UI.UIActionBase))
            _subActions = value
            MyBase.OnPropertyChanged("SubActions")
        End Set
    End Property

    Public Sub New( _
        ByVal title As String, _
        ByVal subActionList As List(Of OBVEVO.UI.UIActionBase) _
    )
        MyBase.New(title, String.Empty, False)
        Me.SubActions = subActionList
    End Sub

    Public Overrides Sub Refresh()
        ' Each child is refreshed in list order. A list of Nothing throws here.
        For Each action As OBVEVO.UI.UIActionBase In _subActions
            action.Refresh()
        Next
    End Sub
End Class
End Namespace
