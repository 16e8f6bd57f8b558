' Supplies the mass creditor report module with what it needs from this application through the
' IReportSentCreditortsBridge interface. Each member hands the call on: dialogs open the debtor,
' manager, support and message forms, PDF conversion goes through ComBO, folder paths through
' FileStorageBO, sending through the RSEM module, and progress calls through the shared Progress
' form. The only state is the logger.
Imports System.IO
Imports OBVEVO.Domain.MassReport.CreditorSent
Imports OBVEVO.Common
Imports OBVEVO.Common.CS
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Reports.BO
Imports OBVEVO.UIBase
Imports GARTARO.Data.CS.CustomMessageBox

Namespace ManagerProcedureForms
    Public Class ReportSentCreditorsBridge
        Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge

        Private ReadOnly _log As log4net.ILog
        Public Sub New()
            _log = log4net.LogManager.GetLogger(GetType(ReportSentCreditorsBridge))
        End Sub
        Sub OpenDebtorProps(debtorId As Guid, owner As System.Windows.Forms.IWin32Window) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.OpenDebtorProps
            Using D As New DebtorForm(debtorId)
                D.ShowDialog(owner)
            End Using
        End Sub

        Sub OpenManagerProps(managerId As Guid, owner As System.Windows.Forms.IWin32Window) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.OpenManagerProps
            Using D As New FormManagerProps(managerId, False)
                D.ShowDialog(owner)
            End Using
        End Sub

        Function ConvertReportToPdf(sourcePath As String, wordApplication As Object) As String Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ConvertReportToPdf
            ' GetTempFileName creates an empty file only to reserve a unique name; its PDF twin,
            ' for example tmpAB12.tmp becoming tmpAB12.pdf, is where the conversion writes.
            Dim TempCreditorFile As String = Path.GetTempFileName()
            Dim TempCreditorFilePdf As String = Path.ChangeExtension(TempCreditorFile, "pdf")
            Try
                If Not ComBO.TryConvertDocToPdf(sourcePath, TempCreditorFilePdf, wordApplication) Then
                    ' A failed conversion is signalled by an empty string rather than an
                    ' exception.
                    Return String.Empty
                End If
                Return TempCreditorFilePdf
            Finally
                ' Only the placeholder .tmp file is removed, in every case; the PDF stays for the
                ' caller to use and delete.
                File.Delete(TempCreditorFile)
            End Try

        End Function

        Function GetProcedureFolderPath(procedureId As Guid) As String Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.GetProcedureFolderPath
            Return FileStorageBO.GetProcedureFolderPath(procedureId)
        End Function

        Function SentReportByRSEM(ByVal model As CreditorSentModel) As String Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.SentReportByRSEM

            ' The statistic is sent before the send is tried, so it is recorded even when sending
            ' fails.
            SendStatistic(model.DebtorINN, Interop.Datamart.DMStatisticSections.SendReportToRSEM)

            Dim result As String
            ' The RSEM module is disposed as soon as it returns its result string.
            Using rsemModule As New valvinia.mod.rsem.binded.RSEMModule(New RsemExceptionBridge())
                result = rsemModule.SendByCreditorModel(model)
            End Using
            Return result

        End Function

        Private Sub SendStatistic(inn As String, section As Interop.Datamart.DMStatisticSections)
            ' Statistics go out only when the shared controller is a MainController; otherwise the
            ' call does nothing.
            Dim controller As MainController = TryCast(AMABaseController.Instance, MainController)
            If controller IsNot Nothing Then
                controller.SendDatamartStatistic(inn, "", "", section)
            End If

        End Sub

        Function GetSupportIsActive() As Boolean Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.GetSupportIsActive
            WorkspaceState.InitializeLicense()
            ' Only dates are compared, so support counts as active through its last day: a support
            ' date equal to today returns True.
            Return DateTime.Compare(WorkspaceState.MaxSupportDate.Date, DateTime.Now.Date) >= 0
        End Function

        Sub ShowInactiveSupportWarning(owner As System.Windows.Forms.IWin32Window) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ShowInactiveSupportWarning
            Dim warningForm As New SupportActivationForm
            warningForm.ShowDialog(owner)
        End Sub

        Function AlertYesNo(message As String, owner As IWin32Window) As Boolean Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.AlertYesNo
            Using messageForm As New FormMessageCustomButtons(message, "", "Отправить по корректным адресам", "Вернуться к редактированию", "", Drawing.SystemIcons.Question, 450, False)
                messageForm.ShowDialog(owner)
                ' True only for the first button, the one that sends to the correct addresses; the
                ' second button, or closing the dialog, gives False.
                Return messageForm.CustomButtonResult = CustomButtonResult.Button1
            End Using
        End Function

        Sub ProgressFormStart(caption As String, message As String, waitMode As Boolean, Optional hideCollapse As Boolean = True, Optional parent As System.Windows.Forms.IWin32Window = Nothing) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ProgressFormStart
            ' Progress.Start takes its arguments in a different order: parent first, and
            ' hideCollapse before waitMode.
            Progress.Start(parent, caption, message, hideCollapse, waitMode)
        End Sub

        Sub ProgressFormClose() Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ProgressFormClose
            Progress.CloseP()
        End Sub

        Sub ProgressFormShowMessage(message As String) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ProgressFormShowMessage
            Progress.ShowMessage(message)
        End Sub

        Sub ProgressFormUpdateActivityInfo(activity As String, details As String, progressValue As Integer) Implements GARTARO.MassReport.Interfaces.ReportSentCreditors.IReportSentCreditortsBridge.ProgressFormUpdateActivityInfo
            Progress.UpdateActivityInfo(activity, details, progressValue)
        End Sub

    End Class
End Namespace
