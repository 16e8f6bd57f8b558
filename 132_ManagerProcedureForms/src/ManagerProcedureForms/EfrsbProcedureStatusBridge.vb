Imports GARTARO.AutomationEFRSB.Controllers
Imports GARTARO.AutomationEFRSB.Models
Imports GARTARO.EFRSB.DB.DAO
Imports GARTARO.ProcedureStatus.Interfaces
Imports Interop.Datamart
Imports Interop.Elrolor.Model
Imports Domain = OBVEVO.Domain

Namespace ManagerProcedureForms
    Partial Public Class EfrsbProcedureStatusBridge
        Implements IProcedureStatusBridge

        ''' <summary>
        ''' One instance keeps its message model and linked id between calls, so repeated opens
        ''' continue the same message.
        ''' </summary>
        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(EfrsbProcedureStatusBridge))
        Private ReadOnly _efrsbDemandDao As EfrsbDemandDAO
        Private messageEfrsbModel As DataAboutMessageEfrsbModel
        Private _linkedItemId As Guid

        Public Sub New(demandDao As EfrsbDemandDAO)
            Me._efrsbDemandDao = demandDao
        End Sub

        ''' <summary>
        ''' Returns the register message text, or an empty string when the message has no date or
        ''' number.
        ''' </summary>
        Public Function OpenEfrsbMessageDataForm(processFinishModel As OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel, requestConfirmation As Boolean, owner As IWin32Window) As String Implements IProcedureStatusBridge.OpenEfrsbMessageDataForm
            Dim efrsbMessageText As String = String.Empty
            Dim efrsbMessageType As MessageType = MessageType.ArbitralDecree
            Dim decreeType As ArbitralDecreeType = GetArbitralDecreeType(processFinishModel.ProcedureFinishStatus, requestConfirmation)

            ' The model is built only when none is kept, so reopening the form shows the earlier
            ' edits.
            If messageEfrsbModel Is Nothing Then
                messageEfrsbModel = GetFillingMessageEfrsbModel(processFinishModel, decreeType, efrsbMessageType)
            End If

            Dim resultMessage As DataAboutMessageEfrsbModel = DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(messageEfrsbModel, New Approvals.EfrsbMessagePoster, Nothing, owner)

            If resultMessage IsNot Nothing Then
                messageEfrsbModel = resultMessage
                ' Nothing here means Guid.Empty. The id is created once, after the first confirmed
                ' form, and then reused.
                If _linkedItemId = Nothing Then
                    _linkedItemId = Guid.NewGuid()
                End If
                efrsbMessageText = GetEfrsbMessageText(processFinishModel.ProcedureFinishStatus)
            Else
                ' On cancel, text from the kept model is still returned, then the model is dropped
                ' so the next call rebuilds it.
                If messageEfrsbModel IsNot Nothing Then
                    efrsbMessageText = GetEfrsbMessageText(processFinishModel.ProcedureFinishStatus)
                End If
                messageEfrsbModel = Nothing
            End If

            Return efrsbMessageText
        End Function

        Private Function GetEfrsbMessageText(processFinishStatus As Domain.ManagerProcedure.ProcedureFinishStatus) As String
            Dim efrsbMessageText As String = String.Empty

            ' Text is produced only when the date is set and not MinValue and the number is not
            ' blank. The date is formatted dd.MM.yyyy, and every status except Finished gets the
            ' termination wording.
            If messageEfrsbModel.MessageDate.HasValue Then
                If Not messageEfrsbModel.MessageDate.Value = Date.MinValue AndAlso Not String.IsNullOrWhiteSpace(messageEfrsbModel.MessageNumber) Then
                    efrsbMessageText = $"Сообщение на ЕФРСБ о {If(processFinishStatus = Domain.ManagerProcedure.ProcedureFinishStatus.Finished, "завершении процедуры", "прекращении производства")} № {messageEfrsbModel.MessageNumber} от {messageEfrsbModel.MessageDate.Value:dd.MM.yyyy}"
                End If
            End If

            Return efrsbMessageText
        End Function

        Public Sub DeleteLinkedEfrsbDemand(procedureId As Guid) Implements IProcedureStatusBridge.DeleteLinkedEfrsbDemand
            Me._efrsbDemandDao.DoDeleteAllCompleteProcedureMessagesByManProcId(procedureId, Nothing)
        End Sub

        Public Sub SendStatistic(statisticSection As Integer) Implements IProcedureStatusBridge.SendStatistic
            ' CType throws InvalidCastException unless the shared controller is a MainController.
            Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            controller.DoSendStatisticToDatamart(CType(statisticSection, DMStatisticSections), Nothing)
        End Sub

        ''' <summary>
        ''' Finished with confirmation gives CompletionProcedure, Finished without it gives Other,
        ''' Terminated gives Termination, and any other status keeps ArbitralDecree.
        ''' </summary>
        Private Function GetArbitralDecreeType(processFinishStatus As Domain.ManagerProcedure.ProcedureFinishStatus, requestConfirmation As Boolean) As ArbitralDecreeType
            Dim decreeType As ArbitralDecreeType = ArbitralDecreeType.ArbitralDecree

            Select Case processFinishStatus
                Case Domain.ManagerProcedure.ProcedureFinishStatus.Finished
                    decreeType = If(requestConfirmation, ArbitralDecreeType.ArbitralDecreeCompletionProcedure, ArbitralDecreeType.Other)
                Case Domain.ManagerProcedure.ProcedureFinishStatus.Terminated
                    decreeType = ArbitralDecreeType.ArbitralDecreeTermination
            End Select

            Return decreeType
        End Function

    End Class
End Namespace
