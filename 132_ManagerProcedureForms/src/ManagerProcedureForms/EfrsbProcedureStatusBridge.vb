' Prepares, shows and stores the EFRSB message for a procedure's finish decree. One message model
' and one linked item id are kept between calls. OpenEfrsbMessageDataForm and GetEfrsbText fill or
' reuse that model, and CreateOrUpdateEfrsbDemand later saves it. The model is read from the
' procedure's stored demand for the decree type, or a new one is created when none is stored. The
' decree type comes from the finish status together with the restructuring flag.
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

        Private ReadOnly _log As log4net.ILog = log4net.LogManager.GetLogger(GetType(EfrsbProcedureStatusBridge))
        Private ReadOnly _efrsbDemandDao As EfrsbDemandDAO
        ''' <summary>
        ''' The model carried between calls. It is Nothing after a cancelled edit, so the next call
        ''' reloads it from storage.
        ''' </summary>
        Private messageEfrsbModel As DataAboutMessageEfrsbModel
        ''' <summary>
        ''' Link id written into the saved demand. It comes from a stored demand's item_id, or is
        ''' generated after an accepted edit. Otherwise it stays Guid.Empty.
        ''' </summary>
        Private _linkedItemId As Guid

        Public Sub New(demandDao As EfrsbDemandDAO)
            Me._efrsbDemandDao = demandDao
        End Sub

        Public Function OpenEfrsbMessageDataForm(processFinishModel As OBVEVO.Domain.ManagerProcedure.ManagerProcedureFinishModel, requestConfirmation As Boolean, owner As IWin32Window) As String Implements IProcedureStatusBridge.OpenEfrsbMessageDataForm
            Dim efrsbMessageText As String = String.Empty
            Dim efrsbMessageType As MessageType = MessageType.ArbitralDecree
            Dim decreeType As ArbitralDecreeType = GetArbitralDecreeType(processFinishModel.ProcedureFinishStatus, requestConfirmation)

            ' A model kept from an earlier call is reused whatever its decree type.
            ' KeepMessageOfStatus, by contrast, checks the type.
            If messageEfrsbModel Is Nothing Then
                messageEfrsbModel = GetFillingMessageEfrsbModel(processFinishModel, decreeType, efrsbMessageType)
            End If

            Dim resultMessage As DataAboutMessageEfrsbModel = DataAboutMessageEfrsbController.OpenFormDataAboutMessageEfrsb(messageEfrsbModel, New Approvals.EfrsbMessagePoster, Nothing, owner)

            ' A non-Nothing result means the user accepted the form. The edited model is kept, and
            ' a link id is created if none exists yet.
            If resultMessage IsNot Nothing Then
                messageEfrsbModel = resultMessage
                If _linkedItemId = Nothing Then
                    _linkedItemId = Guid.NewGuid()
                End If
                efrsbMessageText = GetEfrsbMessageText(processFinishModel.ProcedureFinishStatus)
            Else
                ' On cancel, the text comes from the model as it was before the form opened. The
                ' model is then dropped.
                If messageEfrsbModel IsNot Nothing Then
                    efrsbMessageText = GetEfrsbMessageText(processFinishModel.ProcedureFinishStatus)
                End If
                messageEfrsbModel = Nothing
            End If

            Return efrsbMessageText
        End Function

        Private Function GetEfrsbMessageText(processFinishStatus As Domain.ManagerProcedure.ProcedureFinishStatus) As String
            Dim efrsbMessageText As String = String.Empty

            ' The text is built only when the date is set and not MinValue and the number is not
            ' blank. Otherwise it is empty. The date is formatted as dd.MM.yyyy. Completed selects
            ' the completion wording, and every other status selects the termination wording.
            ' Needs a non-Nothing kept model.
            If messageEfrsbModel.MessageDate.HasValue Then
                If Not messageEfrsbModel.MessageDate.Value = Date.MinValue AndAlso Not String.IsNullOrWhiteSpace(messageEfrsbModel.MessageNumber) Then
                    efrsbMessageText = $"Сообщение на ЕФРСБ о {If(processFinishStatus = Domain.ManagerProcedure.ProcedureFinishStatus.Completed, "завершении процедуры", "прекращении производства")} № {messageEfrsbModel.MessageNumber} от {messageEfrsbModel.MessageDate.Value:dd.MM.yyyy}"
                End If
            End If

            Return efrsbMessageText
        End Function

        ''' <summary>
        ''' The text of the message stored for the procedure's decree of this status.
        ''' </summary>
        Public Function GetEfrsbText(manProcId As Guid, status As Domain.ManagerProcedure.ProcedureFinishStatus, isRd As Boolean) As String Implements IProcedureStatusBridge.GetEfrsbText
            ' The finish model carries only the id and the status, since only these are read when
            ' the model is loaded.
            KeepMessageOfStatus(New Domain.ManagerProcedure.ManagerProcedureFinishModel With {.ManProcId = manProcId, .ProcedureFinishStatus = status}, isRd)
            Return GetEfrsbMessageText(status)
        End Function

        ''' <summary>
        ''' The kept message stays while it is the one of the status's decree; otherwise the
        ''' procedure's stored demand of that decree, or a new one, is kept.
        ''' </summary>
        Private Sub KeepMessageOfStatus(finishModel As Domain.ManagerProcedure.ManagerProcedureFinishModel, isRd As Boolean)
            Dim decreeType As ArbitralDecreeType = GetArbitralDecreeType(finishModel.ProcedureFinishStatus, isRd)
            If messageEfrsbModel Is Nothing OrElse messageEfrsbModel.ArbitralDecreeType <> decreeType Then
                messageEfrsbModel = GetFillingMessageEfrsbModel(finishModel, decreeType, MessageType.ArbitralDecree)
            End If
        End Sub

        ''' <summary>
        ''' The stored demand of the decree for the procedure, or a new one dated today; a stored
        ''' demand's item id becomes the link.
        ''' </summary>
        Private Function GetFillingMessageEfrsbModel(processFinishModel As Domain.ManagerProcedure.ManagerProcedureFinishModel, decreeType As ArbitralDecreeType, efrsbMessageType As MessageType) As DataAboutMessageEfrsbModel
            ' Only the first procedure row and the first stored demand are used.
            Dim manProcRow = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(processFinishModel.ManProcId).ManagerProcedure(0)
            Dim demands = _efrsbDemandDao.DoSelectCommandByManProcIdAndArbitraDecreeType(processFinishModel.ManProcId, CShort(decreeType))
            If demands.EfrsbDemand.Count = 0 Then
                ' A new model leaves the linked item id unchanged.
                Return DataAboutMessageEfrsbController.GetNewDataEfrsb(manProcRow, decreeType, efrsbMessageType, Date.Today)
            End If
            If Not demands.EfrsbDemand(0).Isitem_idNull Then
                _linkedItemId = demands.EfrsbDemand(0).item_id
            End If
            Return DataAboutMessageEfrsbController.GetDataEfrsbByRowWithManProcRow(demands.EfrsbDemand(0), manProcRow)
        End Function

        ''' <summary>
        ''' Saves the message of the finish status (the one OpenEfrsbMessageDataForm edited, when it
        ''' is of that status) as the procedure's demand of its decree, linked by the kept id.
        ''' </summary>
        Public Sub CreateOrUpdateEfrsbDemand(model As Domain.ManagerProcedure.ManagerProcedureFinishModel, isRd As Boolean) Implements IProcedureStatusBridge.CreateOrUpdateEfrsbDemand
            KeepMessageOfStatus(model, isRd)
            ' Saves only under the decree type of the kept model. KeepMessageOfStatus has just
            ' made that type match the status.
            Dim demands = _efrsbDemandDao.DoSelectCommandByManProcIdAndArbitraDecreeType(model.ManProcId, CShort(messageEfrsbModel.ArbitralDecreeType))
            If demands.EfrsbDemand.Count = 0 Then
                ' With no stored demand, a row with a fresh id is added. Its Added state then
                ' selects insert instead of update below.
                Dim newRow = demands.EfrsbDemand.NewEfrsbDemandRow()
                newRow.id = Guid.NewGuid()
                demands.EfrsbDemand.AddEfrsbDemandRow(newRow)
            End If
            Dim row = demands.EfrsbDemand(0)
            ' Can be Guid.Empty if no stored item id was found and no edit was accepted.
            messageEfrsbModel.ItemId = _linkedItemId
            DataAboutMessageEfrsbController.SetDataInRowFromDataEfrsbModel(row, messageEfrsbModel)
            If row.RowState = DataRowState.Added Then
                _efrsbDemandDao.DoInsertCommand(demands)
            Else
                _efrsbDemandDao.DoUpdateCommand(demands)
            End If
        End Sub

        Public Sub DeleteLinkedEfrsbDemand(procedureId As Guid) Implements IProcedureStatusBridge.DeleteLinkedEfrsbDemand
            ' Removes every completion message of the procedure, not only the one of the current
            ' decree type.
            Me._efrsbDemandDao.DoDeleteAllCompleteProcedureMessagesByManProcId(procedureId, Nothing)
        End Sub

        Public Sub SendStatistic(statisticSection As Integer) Implements IProcedureStatusBridge.SendStatistic
            ' Requires the application's base controller instance to be a MainController, or the
            ' cast throws. The integer must be a value of DMStatisticSections.
            Dim controller As MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
            controller.DoSendStatisticToDatamart(CType(statisticSection, DMStatisticSections), Nothing)
        End Sub

        ''' <summary>
        ''' Completed gives the completion of the debt restructuring (isRd) or of the sale of the
        ''' estate, ProductionFinished the end of the proceedings, and any other status no decree.
        ''' </summary>
        Private Function GetArbitralDecreeType(processFinishStatus As Domain.ManagerProcedure.ProcedureFinishStatus, requestConfirmation As Boolean) As ArbitralDecreeType
            Dim decreeType As ArbitralDecreeType = ArbitralDecreeType.ArbitralDecreeEmpty

            Select Case processFinishStatus
                Case Domain.ManagerProcedure.ProcedureFinishStatus.Completed
                    ' requestConfirmation picks between the two completion decrees.
                    decreeType = If(requestConfirmation, ArbitralDecreeType.ArbitralDecree21, ArbitralDecreeType.ArbitralDecree25)
                Case Domain.ManagerProcedure.ProcedureFinishStatus.ProductionFinished
                    decreeType = ArbitralDecreeType.ArbitralDecree8
            End Select

            Return decreeType
        End Function

    End Class
End Namespace
