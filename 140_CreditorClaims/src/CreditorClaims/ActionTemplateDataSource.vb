' Supplies the template grid with the actions of the selected procedure, loading them lazily and
' caching them until ClearDataSource drops the cache.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class ActionTemplateDataSource
    Inherits GridViewState

    Private __DS_Action As OBVEVO.Data.ActionDS

    Public Sub New(view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>
    ''' Each read rewrites c_date on every row with ViewMngProcActionBO.GetActionDescription, so
    ''' that column shows a description text.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As DataTable
        Get
            Dim dt As ActionDS.ActionDataTable = DS_Action.Action

            For Each action As ActionDS.ActionRow In dt.Rows
                action.c_date = ViewMngProcActionBO.GetActionDescription(action)
            Next
            Return dt
        End Get
    End Property


    Public Property DS_Action() As OBVEVO.Data.ActionDS
        Get
            CheckFirstLoading()
            ' The cache ignores later ProcedureID changes until ClearDataSource or the setter
            ' resets it.
            If __DS_Action Is Nothing Then
                __DS_Action = ActionBO.GetByProcedureId(Me.AMAState.ProcedureID)
            End If
            Return __DS_Action
        End Get
        Set(ByVal value As OBVEVO.Data.ActionDS)
            __DS_Action = value
        End Set
    End Property


    Public Overrides Sub ClearDataSource()
        Me.__DS_Action = Nothing
    End Sub

    Public Overrides ReadOnly Property IndexColumnName() As String
        Get
            Return "action_id"
        End Get
    End Property

End Class
End Namespace
