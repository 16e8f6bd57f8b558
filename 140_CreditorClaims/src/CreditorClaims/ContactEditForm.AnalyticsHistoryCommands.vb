' Opens a saved analytics query when its row in the contact edit form's analytics history grid is
' double-clicked. The handler reads the selected row's id and loads the query record. It stops
' with a warning if the access-link check fails and the result is not cached on disk, or if the
' row's status is 2 or 3. Otherwise it closes the owning form and passes the record to the shared
' analytics controller. Every command reports checked and enabled, and no view is exposed.
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.Analytics

Namespace CreditorClaims
Partial Public Class ContactEditForm
    Inherits System.Windows.Forms.Form

#Region " Nested classes "
    Partial Private Class AnalyticsHistoryController
        Implements OBVEVO.UIBase.IController


        ''' <summary>
        ''' Only "DClick" has a case; every other command id returns without effect.
        ''' </summary>
        Public Sub DoCommand(ByVal commandId As String) Implements OBVEVO.UIBase.IController.DoCommand
            Select Case commandId
                Case "DClick"

                    ' TryCast gives Nothing when the current grid row is not a data row, and the
                    ' handler then exits silently.
                    Dim DR As Xceed.Grid.DataRow = TryCast(_listControl.Grid.CurrentRow, Xceed.Grid.DataRow)
                    If DR Is Nothing Then Exit Sub
                    Dim analytics_query_id = DR.Cells("analytics_query_id").Value
                    ' Uses the first row returned for the id.
                    Dim row = OBVEVO.Data.AnalyticsQueryBO.GetById(analytics_query_id).AnalyticsQuery(0)
                    ' Warns when the access-link check fails and either no cache file is recorded
                    ' or the recorded file is missing from the cache folder built from the query's
                    ' access value and user email.
                    If (Not OBVEVO.Common.Settings.VerifyingAccessLink("") AndAlso row.Iscache_fileNull) Or (Not OBVEVO.Common.Settings.VerifyingAccessLink("") AndAlso
                    Not row.Iscache_fileNull AndAlso Not IO.File.Exists(IO.Path.Combine(OBVEVO.Analytics.AnalyticsFM.GetCacheFolder(row.access, row.user_email), row.cache_file))) Then
                        Alert.Warning(Nothing, "Нет соединения с сервером")
                        Exit Sub
                    End If
                    ' Checked only after the connection test; any status other than 2 or 3 goes on
                    ' to open the query.
                    Dim status = CInt(DR.Cells("status").Value)
                    If status = 2 Then
                        Alert.Warning(Nothing, "Запрос ещё не готов!")
                        Exit Sub
                    ElseIf status = 3 Then
                        Alert.Warning(Nothing, "Не найдено!")
                        Exit Sub
                    End If
                    ' The owner form is closed before the query is opened.
                    _owner.Close()
                    Dim access = Convert.ToInt32(row.access)
                    ' For access 1, the "AnalyticsRequestHistoryWEB" command runs on the shared
                    ' controller before the query is opened.
                    If access = 1 Then
                        OBVEVO.UIBase.AMABaseController.Instance.DoCommand("AnalyticsRequestHistoryWEB")
                    End If
                    ' CType throws if the shared instance is not an AnalyticsController; the ?.
                    ' only guards against Nothing.
                    Dim Cnt As AnalyticsController = CType(OBVEVO.UIBase.AMABaseController.Instance, AnalyticsController)
                    Cnt?.OpenAnalyticsQuery(row)
                    Exit Sub
            End Select
        End Sub

        Public Function CheckedCommand(ByVal commandId As String) As Boolean Implements OBVEVO.UIBase.IController.CheckedCommand
            Return True
        End Function

        Public Function EnabledCommand(ByVal commandId As String) As Boolean Implements OBVEVO.UIBase.IController.EnabledCommand
            Return True
        End Function

        Public ReadOnly Property View() As OBVEVO.UIBase.IView Implements OBVEVO.UIBase.IController.View
            Get
                Return Nothing
            End Get
        End Property

    End Class
#End Region


End Class

End Namespace
