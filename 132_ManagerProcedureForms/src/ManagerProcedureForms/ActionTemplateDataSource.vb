' Supplies the action-template grid with rows for the current procedure. DS_Action loads that
' procedure's actions once and caches them until ClearDataSource drops the cache, so the next read
' reloads for whatever ProcedureID is then stored. Each read of DataSource rewrites every row's
' c_date with a computed description. IndexColumnName makes action_id the row key.
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms

    Public Class ActionTemplateDataSource
        Inherits GridViewState

        Private dataSet As ActionDS

        Public Sub New(view As IView)
            MyBase.New(view)
        End Sub

        Public Overrides ReadOnly Property DataSource As DataTable
            Get
                Dim dt As ActionDS.ActionDataTable = Me.DS_Action.Action

                For Each row As ActionDS.ActionRow In dt.Rows
                    row.c_date = ViewMngProcActionBO.GetActionDescription(row)
                Next

                Return dt
            End Get
        End Property

        Public Property DS_Action As ActionDS
            Get
                Me.CheckFirstLoading()
                If Me.dataSet Is Nothing Then
                    Me.dataSet = ActionBO.GetByProcedureId(Me.AMAState.ProcedureID, Nothing)
                End If
                Return dataSet
            End Get
            Set(value As ActionDS)
                dataSet = value
            End Set
        End Property

        Public Overrides Sub ClearDataSource()
            Me.dataSet = Nothing
        End Sub

        Public Overrides ReadOnly Property IndexColumnName As String
            Get
                Return "action_id"
            End Get
        End Property
    End Class

End Namespace
