' Implements IEfrsbPostMessage by handing each message kind to the Elrolor interop, the
' creditor-meeting message helpers or the main controller. The instance keeps a few pieces of
' state: a cached procedure row and controller, a ManProcId that falls back to the controller's
' AMAState when unset, an owner window set through SetOwner, and a registry dataset that callers
' assign before posting. Demand and inclusion posting do nothing unless that dataset holds claims.
' The assembly handlers need the current content view state to be an AssemblySourceProvider.
' Lookup by message number returns Nothing when the request fails.
Imports OBVEVO.Data
Imports OBVEVO.Domain.Interfaces


Namespace Approvals
Public Class EfrsbMessagePoster
    Implements IEfrsbPostMessage
    ''' <summary>
    ''' Shared by all instances and written to only when the lookup by message number fails.
    ''' </summary>
    Private Shared ReadOnly logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(EfrsbMessagePoster))
    Private managerProcedure As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
    ''' <summary>
    ''' The cached row is reloaded when it is Nothing or belongs to another ManProcId, so changing
    ''' ManProcId invalidates it. FirstOrDefault yields Nothing when no row exists, and callers that
    ''' read manproc_id or manager_id then throw NullReferenceException.
    ''' </summary>
    Private ReadOnly Property GetManProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow
        Get
            If managerProcedure Is Nothing OrElse managerProcedure.manproc_id <> ManProcId Then
                managerProcedure = OBVEVO.Data.BO.ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure.FirstOrDefault
            End If
            Return managerProcedure
        End Get
    End Property

    Private mainController As ManagerProcedureForms.MainController

    ''' <summary>
    ''' Resolved once and kept. The cast throws InvalidCastException if the shared controller
    ''' instance is not a MainController.
    ''' </summary>
    Private ReadOnly Property GetController As ManagerProcedureForms.MainController
        Get
            If mainController Is Nothing Then
                mainController = CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
            End If
            Return mainController
        End Get
    End Property

    ''' <summary>
    ''' Not cached, so each access reflects the controller's current AMAState.
    ''' </summary>
    Private ReadOnly Property GetAmaState As CreditorClaims.WorkspaceState
        Get
            Return GetController.AMAState
        End Get
    End Property

    ''' <summary>
    ''' Re-read on every call, so it follows whatever content view is active; the cast throws if
    ''' that view's state is not an AssemblySourceProvider.
    ''' </summary>
    Private ReadOnly Property GetAssemblyAdapter As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
        Get
            Return CType(GetAmaState.ContentView.ContentViewState, ManagerProcedureForms.AssemblySourceProvider).AssemblySourceCache
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until SetOwner is called, and is then passed to every dialog-opening call as
    ''' the parent window.
    ''' </summary>
    Private owner As IWin32Window

    Public ReadOnly Property GetOwner As IWin32Window
        Get
            Return owner
        End Get
    End Property

    ''' <summary>
    ''' Supplied by the caller; the demand and inclusion posts check it for Nothing and for an empty
    ''' CreditorClaim table before sending.
    ''' </summary>
    Private creditorRegistryDS As OBVEVO.Data.CreditorRegistryDS
    Public Property BridgeCreditorRegistryDS As OBVEVO.Data.CreditorRegistryDS
        Get
            Return creditorRegistryDS
        End Get
        Set(ByVal Value As OBVEVO.Data.CreditorRegistryDS)
            creditorRegistryDS = Value
        End Set
    End Property
    Private manProcIdValue As Guid
    ''' <summary>
    ''' Guid.Empty means unset. The first read copies the id from the controller's AMAState and
    ''' keeps it, so later changes in the controller are not seen until the setter stores Guid.Empty
    ''' again.
    ''' </summary>
    Public Property ManProcId As Guid
        Get
            If manProcIdValue = Guid.Empty Then
                Dim controller As ManagerProcedureForms.MainController = CType(OBVEVO.UIBase.AMABaseController.Instance, ManagerProcedureForms.MainController)
                manProcIdValue = controller.AMAState.ManProcId
            End If
            Return manProcIdValue
        End Get
        Set(ByVal Value As Guid)
            manProcIdValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Passed unchanged to PrepareFedresursMessage and left as Nothing if never assigned.
    ''' </summary>
    Private fedresursMessageSetting As GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting

    Public Property FormDataAboutMessageEfrsbSetting As GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting
        Get
            Return fedresursMessageSetting
        End Get
        Set(ByVal Value As GARTARO.Data.CS.FedresursMessages.FormFedresursMessagePrepare.FormFedresursMessagePrepareSetting)
            fedresursMessageSetting = Value
        End Set
    End Property
    Sub New()


    End Sub


    Public Sub SetOwner(ByVal ownerWindow As System.Windows.Forms.IWin32Window) Implements IEfrsbPostMessage.SetOwner
        owner = ownerWindow
    End Sub

    ''' <summary>
    ''' Overridable so subclasses can post from other data. The id comes from the loaded row, which
    ''' matches ManProcId whenever a row is found.
    ''' </summary>
    Public Overridable Sub DoPostDemandMessage() Implements IEfrsbPostMessage.DoPostDemandMessage
        If BridgeCreditorRegistryDS IsNot Nothing AndAlso BridgeCreditorRegistryDS.CreditorClaim.Any() Then
            OBVEVO.Interop.Elrolor.PostDemandMessage(GetManProcRow.manproc_id, BridgeCreditorRegistryDS, GetOwner)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same guard as the demand post: with no dataset or no claim rows, nothing is sent
    ''' and no error is raised.
    ''' </summary>
    Public Sub DoPostInclusionClaimMessage() Implements IEfrsbPostMessage.DoPostInclusionClaimMessage
        If BridgeCreditorRegistryDS IsNot Nothing AndAlso BridgeCreditorRegistryDS.CreditorClaim.Any() Then
            OBVEVO.Interop.Elrolor.PostInclusionClaimMessage(GetManProcRow.manproc_id, BridgeCreditorRegistryDS, GetOwner)
        End If
    End Sub

    ''' <summary>
    ''' Only these three sections reach the controller; any other number is ignored without notice.
    ''' The integer is cast back to DMStatisticSections for the call.
    ''' </summary>
    Public Sub DoSendStatisticToDatamart(ByVal statisticNumber As Integer) Implements IEfrsbPostMessage.DoSendStatisticToDatamart
        Select Case statisticNumber
            Case Interop.Datamart.DMStatisticSections.FormDataAboutMessageEfrsbSave,
                    Interop.Datamart.DMStatisticSections.FindInfoByMessageNumber,
                    Interop.Datamart.DMStatisticSections.ProcedureFinishEFRSB

                GetController.DoSendStatisticToDatamart(CType(statisticNumber, Interop.Datamart.DMStatisticSections), Nothing)

        End Select
    End Sub


    Public Sub OpenInstruction(ByVal instructionNumber As Integer) Implements IEfrsbPostMessage.OpenInstruction
        ' Zero stands for "no specific chapter" and falls back to ChapterMeeting; any other number
        ' goes to GetUrl as it is.
        If instructionNumber = 0 Then
            instructionNumber = Interop.Instruction.InstructionUrlIds.ChapterMeeting
        End If
        Process.Start(Interop.Instruction.InstructionUrlHelper.GetUrl(instructionNumber))
    End Sub

    Public Sub DoServiceFedresursArbitralDecree() Implements IEfrsbPostMessage.DoServiceFedresursArbitralDecree
        ' Uses ManProcId directly rather than the procedure row, so this path does not load the
        ' row from the database.
        GetController.PrepareFedresursMessage(String.Empty, ManProcId, FormDataAboutMessageEfrsbSetting, GetOwner)
    End Sub


    Public Sub DoCommAssemblyMessage() Implements IEfrsbPostMessage.DoCommAssemblyMessage
        ' Each assembly handler follows this pattern: the adapter from the content view,
        ' manager_id from the procedure row, and procedure and debtor ids from AMAState, followed
        ' by the window arguments.
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.CommAssemblyMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub


    Public Sub DoWorkerAssemblyMessage() Implements IEfrsbPostMessage.DoWorkerAssemblyMessage
        ' Unlike its sibling handlers, this one passes AMAState's MainForm as the first window
        ' argument instead of the owner.
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetAmaState.MainForm, GetOwner)
    End Sub


    Public Sub DoBuilderAssemblyMessage() Implements IEfrsbPostMessage.DoBuilderAssemblyMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub

    Public Sub DoAssemblyMessage() Implements IEfrsbPostMessage.DoAssemblyMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage2(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub

    Public Sub DoCommAssemblyResultMessage() Implements IEfrsbPostMessage.DoCommAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.CommAssemblyResultMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub


    Public Sub DoWorkerAssemblyResultMessage() Implements IEfrsbPostMessage.DoWorkerAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyResultMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub


    Public Sub DoBuilderAssemblyResultMessage() Implements IEfrsbPostMessage.DoBuilderAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyResultMessage(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub


    Public Sub DoAssemlbyResultMessage() Implements IEfrsbPostMessage.DoAssemlbyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemlbyResultMessage2(GetAssemblyAdapter, GetManProcRow.manager_id, GetAmaState.ProcedureID, GetAmaState.DebtorID, GetOwner, GetOwner)
    End Sub

    Public Sub DoServiceElrolorCompletionOfProcedures() Implements IEfrsbPostMessage.DoServiceElrolorCompletionOfProcedures
        ' The whole flow, including any dialogs, belongs to the controller; this class adds no
        ' checks.
        GetController.SendProcedureCompletionMessage()
    End Sub


    Public Sub DoServiceElrolorOnTerminationOfProceedings() Implements IEfrsbPostMessage.DoServiceElrolorOnTerminationOfProceedings
        GetController.SendTerminationOfProceedings()
    End Sub

    ''' <summary>
    ''' Получить сообщение из Эфира по номеру
    ''' </summary>
    Public Function GetInfoByEfrsbMessageNumber(ByVal efrsbMessageNumber As String) As OBVEVO.Domain.Efrsb.EfrsbMessageRowClientInfo Implements IEfrsbPostMessage.GetInfoByEfrsbMessageNumber
        ' base_url is Shared on Client, so this assignment changes it for every Client instance
        ' and must come before the request.
        Interop.Elrolor.Clients.Client.base_url = OBVEVO.Common.Settings.Instance.BaseEfrsbUrl
        ' The request is authorised with the license id of the current license, which is read at
        ' call time.
        Dim creditorClaimOrder As New Interop.Elrolor.Clients.Client With {.license_token = CreditorClaims.LicenseManager2.CurrentLicense.license_id}
        Dim nextTaskQueue As Interop.Elrolor.Clients.MessageRow = Nothing
        ' Any exception is logged and swallowed, so the variable stays Nothing and the caller
        ' receives Nothing rather than an exception.
        Try
            nextTaskQueue = creditorClaimOrder.Получить_сообщение_по_номеру(efrsbMessageNumber)
        Catch ex As Exception
            ' The log line rebuilds the request URL with a placeholder where the token would go,
            ' so the license id is not written to the log.
            logger.ErrorFormat("url - {0}/efrsb/ama-api.php/message?number={1}&auth=(Токен). Произошла ошибка при получении сообщения по номеру - {2}", Interop.Elrolor.Clients.Client.base_url, efrsbMessageNumber, ex)
        End Try

        Return ToClientInfo(nextTaskQueue)
    End Function


    ''' <summary>
    ''' Shared so it can be used without an instance. Nothing maps to Nothing; otherwise the ten
    ''' fields are copied one to one into a new client info.
    ''' </summary>
    Public Shared Function ToClientInfo(ByVal messageRow As Interop.Elrolor.Clients.MessageRow) As OBVEVO.Domain.Efrsb.EfrsbMessageRowClientInfo
        If messageRow Is Nothing Then Return Nothing
        Return New OBVEVO.Domain.Efrsb.EfrsbMessageRowClientInfo With {
                                .Revision = messageRow.Revision,
                                .Body = messageRow.Body,
                                .Id = messageRow.id,
                                .BankruptID = messageRow.BankruptID,
                                .ArbitrManagerID = messageRow.ArbitrManagerID,
                                .PublishDate = messageRow.PublishDate,
                                .MessageInfo_MessageType = messageRow.MessageInfo_MessageType,
                                .DecisionType = messageRow.DecisionType,
                                .Number = messageRow.Number,
                                .MessageGUID = messageRow.MessageGUID
                                }
    End Function

End Class
End Namespace
