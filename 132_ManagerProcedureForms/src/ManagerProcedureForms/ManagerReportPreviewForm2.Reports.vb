Imports System.IO
Imports GARTARO.ReportPreviewPersonal.Report
Imports GARTARO.MassReport.Forms
Imports GARTARO.MassReport.Interfaces
Imports GARTARO.ReportPreviewPersonal.Report.Controllers
Imports GARTARO.ReportPreviewPersonal.Report.Forms
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.ManagerReportPreview.RestructuringPlan
Imports OBVEVO.WebForms.Browsers
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms
''' <summary>
''' The report members of IManagerReportPreviewExternal for the one procedure shown here: its report
''' record, files and mass-report list go through the same reports controller as ManagerReportPreviewForm's.
''' Dialogs run on the UI thread after the page's call returns, and their result reaches the page
''' through window.externalObj.success with the id the call returned, as the form commands do.
''' </summary>
Partial Public Class ManagerReportPreviewForm2

    Private _reportController As IMassReportController

    Private ReadOnly Property ReportController As IMassReportController
        Get
            If _reportController Is Nothing Then
                _reportController = ReportLauncher.CreateMassReportController()
            End If
            Return _reportController
        End Get
    End Property

    Private Shared Function ParseReport(reportJson As String) As OBVEVO.Domain.MassReport.Report
        Return JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.Report)(reportJson)
    End Function

    Private Function RunReportCommand(command As Func(Of String)) As String
        Dim callbackId As String = Guid.NewGuid().ToString()
        BeginInvoke(New Action(
            Sub()
                Dim data As String
                Try
                    data = command()
                Catch ex As Exception
                    logger.Error("Ошибка при выполнении команды отчёта АУ", ex)
                    data = "error"
                End Try
                If wbManagerReportPreview.IsHandleCreated Then
                    BrowserExtension.InvokeScript(wbManagerReportPreview, "window.externalObj.success", New Object() {callbackId, data})
                End If
            End Sub))
        Return callbackId
    End Function

    Public Function GetReportStatus() As String Implements IManagerReportPreviewExternal.GetReportStatus
        Return JsonConvert.SerializeObject(ReportController.GetByManProcId(main_doc_id))
    End Function

    Public Function IsAMALite() As String Implements IManagerReportPreviewExternal.IsAMALite
        Return JsonConvert.SerializeObject(OBVEVO.Common.Common.g_IsLite)
    End Function

    Public Function GetSupportActive() As String Implements IManagerReportPreviewExternal.GetSupportActive
        Return JsonConvert.SerializeObject(ReportController.GetSupportIsActive())
    End Function

    Public Function ShowShowInactiveSupportWarning() As String Implements IManagerReportPreviewExternal.ShowShowInactiveSupportWarning
        Return RunReportCommand(Function()
                                    ReportController.ShowInactiveSupportWarning(Me)
                                    Return String.Empty
                                End Function)
    End Function

    ''' <summary>
    ''' The mass-report list opens from here as from the other preview.
    ''' </summary>
    Public Function GetOpenMassReportVisibility() As Boolean Implements IManagerReportPreviewExternal.GetOpenMassReportVisibility
        Return True
    End Function

    Public Function OpenMassReportForm() As String Implements IManagerReportPreviewExternal.OpenMassReportForm
        Return RunReportCommand(Function()
                                    If Application.OpenForms.OfType(Of FormMassReport)().Any() Then
                                        Alert.Info(Me, "Окно со списком отчетов уже открыто")
                                    Else
                                        Using massReportForm As New FormMassReport(ReportController, Nothing)
                                            massReportForm.ShowDialog(Me)
                                        End Using
                                    End If
                                    Return String.Empty
                                End Function)
    End Function

    Public Function AlertYesNo(reportJson As String) As String Implements IManagerReportPreviewExternal.AlertYesNo
        Return RunReportCommand(Function() JsonConvert.SerializeObject(ReportController.AlertYesNo(Me, reportJson)))
    End Function

    Public Sub UpdateReportApproveDate(stringReport As String) Implements IManagerReportPreviewExternal.UpdateReportApproveDate
        Dim report = ParseReport(stringReport)
        report.ApproveDate = Date.Now
        ReportController.UpdateReports(New List(Of OBVEVO.Domain.MassReport.Report) From {report})
    End Sub

    Public Sub CatchReportAction(reportActionJson As String) Implements IManagerReportPreviewExternal.CatchReportAction
        ReportController.CatchAction(JsonConvert.DeserializeObject(Of OBVEVO.Domain.MassReport.MassReportAction)(reportActionJson), Me)
    End Sub

    Public Sub OpenReport(reportJSON As String) Implements IManagerReportPreviewExternal.OpenReport
        ReportController.OpenReport(ParseReport(reportJSON), Me)
    End Sub

    Public Sub OpenReportFolder(manProcIdString As String, fileName As String) Implements IManagerReportPreviewExternal.OpenReportFolder
        Dim manProcId As Guid
        If Not Guid.TryParse(manProcIdString, manProcId) Then
            Throw New ArgumentException("Неверный формат идентификатора процедуры")
        End If
        ReportController.OpenReportFolder(manProcId, fileName, Me)
    End Sub

    Public Function GetPathForArbitr(fileName As String) As String Implements IManagerReportPreviewExternal.GetPathForArbitr
        Return ReportController.GetReportFullPath(main_doc_id, fileName)
    End Function

    Public Function IsReportDocExist(reportJson As String) As String Implements IManagerReportPreviewExternal.IsReportDocExist
        Return JsonConvert.SerializeObject(File.Exists(ReportController.GetReportFullPath(main_doc_id, ParseReport(reportJson).FileName)))
    End Function

    Public Function OpenAttachedDocsArbitrForm(reportJson As String) As String Implements IManagerReportPreviewExternal.OpenAttachedDocsArbitrForm
        Return RunReportCommand(Function() JsonConvert.SerializeObject(ReportController.OpenAttachedDocsForm(ParseReport(reportJson), Me)))
    End Function

    Public Function OpenReportSentCreditorsForm(reportJson As String) As String Implements IManagerReportPreviewExternal.OpenReportSentCreditorsForm
        Return RunReportCommand(Function()
                                    ReportController.OpenReportSentCreditorsForm(New List(Of OBVEVO.Domain.MassReport.Report) From {ParseReport(reportJson)}, Me)
                                    Return String.Empty
                                End Function)
    End Function

    Public Function PrepareDocumentsForMyArbitr() As String Implements IManagerReportPreviewExternal.PrepareDocumentsForMyArbitr
        Return RunReportCommand(Function()
                                    ReportController.PrepareDocumentsForMyArbitr(main_doc_id)
                                    Return String.Empty
                                End Function)
    End Function

    Public Function OpenDocSignForm() As String Implements IManagerReportPreviewExternal.OpenDocSignForm
        Return RunReportCommand(Function()
                                    ReportController.OpenDocSignForm(main_doc_id)
                                    Return String.Empty
                                End Function)
    End Function

    ''' <summary>
    ''' The page gets the plan as the restructuring section shows it, or nothing on cancel.
    ''' </summary>
    Public Function OpenFormRestructuringPlanInfo() As String Implements IManagerReportPreviewExternal.OpenFormRestructuringPlanInfo
        Return RunReportCommand(Function()
                                    Dim manProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                                    Dim plan As RestructuringPlanContent = If(manProc.Isrestructuring_plan_jsonNull(),
                                        New RestructuringPlanContent(),
                                        JsonConvert.DeserializeObject(Of RestructuringPlanContent)(manProc.restructuring_plan_json))
                                    Using planForm As New FormRestructuringPlanInfo(plan, New RestructuringPlanController(main_doc_id, DB.g_Connection))
                                        If planForm.ShowDialog(Me) <> DialogResult.OK Then
                                            Return String.Empty
                                        End If
                                    End Using
                                    manProc = ManagerProcedureBO.GetByManProcId(main_doc_id).ManagerProcedure(0)
                                    Return JsonConvert.SerializeObject(ManagerReportData.RestructPlanCollect(manProc, _reportDate))
                                End Function)
    End Function

End Class
End Namespace
