' Adapts the mass-report packet interface to this application's own services. Every member
' forwards straight to an existing OBVEVO report, file-storage, datamart or progress helper, and
' the class holds no state of its own. CreateWordApp returns a late-bound Word object of the kind
' ConvertReportToPdf accepts as its wordApp argument. The four progress members map one-to-one
' onto the shared Progress helper's start, message, activity update and close calls.
Imports OBVEVO.Domain.FileStorage
Imports OBVEVO.UIBase

Namespace ManagerProcedureForms
Public Class ReportsBridge
    Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge

    ''' <summary>
    ''' This method returns nothing, so callers cannot tell from it whether ComBO managed the
    ''' conversion.
    ''' </summary>
    Sub ConvertReportToPdf(sourcePath As String, targetPath As String, wordApp As Object) Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.ConvertReportToPdf
        OBVEVO.Reports.BO.ComBO.TryConvertDocToPdf(sourcePath, targetPath, wordApp)
    End Sub

    Function GetReportFolderPath(procedureId As Guid) As String Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.GetReportFolderPath
        ' Builds the path by appending the ProcedureReports folder name to the procedure's own
        ' storage folder, so each procedure's reports sit beneath that procedure's folder.
        Return System.IO.Path.Combine(OBVEVO.Data.BO.FileStorageBO.GetProcedureFolderPath(procedureId), AMAFileStorage.ProcedureReports.GetFolderName())
    End Function

    Public Sub SendStatisticToDatamart(section As Integer) Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.SendStatisticToDatamart
        Dim toReturn As Interop.Datamart.DMStatisticSections
        ' The integer is parsed into a DMStatisticSections value; when parsing fails nothing is
        ' sent and no error is raised. Sending goes through the application controller, which must
        ' be a MainController for the cast to succeed.
        If [Enum].TryParse(Of Interop.Datamart.DMStatisticSections)(section, toReturn) Then
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(toReturn,
                                                               Nothing)
        End If
    End Sub

    Function CreateWordApp() As Object Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.CreateWordApp
        ' Starts Word through its COM ProgID and returns it late-bound as Object, so no Word
        ' interop types are needed here; nothing in this class closes the instance.
        Return CreateObject("Word.Application", "")
    End Function

    Sub ProgressFormStart(caption As String, message As String, owner As Windows.Forms.IWin32Window, firstFlag As Boolean, secondFlag As Boolean) Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.ProgressFormStart
        OBVEVO.Common.CS.Progress.Start(owner, caption, message, firstFlag, secondFlag)
    End Sub
    Sub ProgressFormClose() Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.ProgressFormClose
        OBVEVO.Common.CS.Progress.CloseP()
    End Sub
    Sub ProgressFormShowMessage(message As String) Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.ProgressFormShowMessage
        OBVEVO.Common.CS.Progress.ShowMessage(message)
    End Sub
    Sub ProgressFormUpdateActivityInfo(activity As String, message As String, progress As Integer) Implements GARTARO.MassReport.Interfaces.PacketReports.IPacketReportsBridge.ProgressFormUpdateActivityInfo
        OBVEVO.Common.CS.Progress.UpdateActivityInfo(activity, message, progress)
    End Sub
End Class
End Namespace
