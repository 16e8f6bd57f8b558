' Serves EFRSB message-posting requests for the creditor claims application by forwarding each one
' to the main controller, to the creditor-meeting message builders or to interop posting routines.
' The manager procedure, the workspace state, the procedure and debtor ids and the assembly
' adapter are all looked up on demand from the singleton MainController. Only the controller and
' the manager procedure row are cached, and the row is reloaded whenever ManProcId changes.
' GetOwner returns Nothing until SetOwner is called. The claim-posting methods read
' BridgeCreditorRegistryDS, which the caller must assign. The message-number lookup logs any
' client failure and returns Nothing.
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.Domain.Efrsb
Imports System.Linq
Imports Interop.Instruction
Imports OBVEVO.Domain
Imports Interop.Datamart
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports CreditorClaims

Namespace App.Messaging
Public Class PostMessageService
    Implements IEfrsbPostMessage
    ''' <summary>
    ''' Used only to log failures of the message-number lookup in GetInfoByEfrsbMessageNumber.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(PostMessageService))
    Dim _manProcRow As ManagerProcedureDS.ManagerProcedureRow
    Private ReadOnly Property GetManProcRow As ManagerProcedureDS.ManagerProcedureRow
        Get
            ' The cached row is compared with ManProcId on every read, so switching procedures
            ' reloads it. FirstOrDefault yields Nothing when no row exists, and callers that read
            ' manager_id from it would then throw NullReferenceException.
            If _manProcRow Is Nothing OrElse _manProcRow.manproc_id <> ManProcId Then
                _manProcRow = ManagerProcedureBO.GetByManProcId(ManProcId).ManagerProcedure.FirstOrDefault
            End If
            Return _manProcRow
        End Get
    End Property
    Dim _controller As MainController
    Private ReadOnly Property GetController As MainController
        Get
            If _controller Is Nothing Then
                ' The controller is resolved once and kept for this instance's lifetime. The CType
                ' throws InvalidCastException if the singleton is not a MainController.
                _controller = CType(AMABaseController.Instance, MainController)
            End If
            Return _controller
        End Get
    End Property
    Private ReadOnly Property GetAmaState As WorkspaceState
        Get
            ' Not cached, so each call sees the controller's current workspace state.
            Return Me.GetController.AMAState
        End Get
    End Property
    Private ReadOnly Property GetAssemblyAdapter As GARTARO.Data.CS.CreditorMeeting.AssemblyAdapter
        Get
            ' Evaluated on every call. The CType throws if the current content view state is not
            ' an AssemblyAdapterProvider.
            Return CType(Me.GetAmaState.ContentView.ContentViewState, AssemblyAdapterProvider).AssemblySourceCache
        End Get
    End Property
    Dim _winOw As Windows.Forms.IWin32Window
    ReadOnly Property GetOwner As Windows.Forms.IWin32Window
        Get
            ' This window is passed as the owner to every message dialog call below.
            Return _winOw
        End Get
    End Property
    ''' <summary>
    ''' Claims data assigned by the caller and read only by DoPostDemandMessage and
    ''' DoPostInclusionClaimMessage.
    ''' </summary>
    Public Property BridgeCreditorRegistryDS As CreditorRegistryDS
    Dim _manProcId As Guid
    Public Property ManProcId As Guid
        Get
            ' Guid.Empty means "not set". The first read copies the id from the controller state
            ' and keeps it, so later changes in that state are not picked up. Assigning Guid.Empty
            ' makes the next read fall back to the controller again.
            If _manProcId = Guid.Empty Then
                Dim controller = CType(AMABaseController.Instance, MainController)
                _manProcId = controller.AMAState.ManProcId
            End If
            Return _manProcId
        End Get
        Set(value As Guid)
            _manProcId = value
        End Set
    End Property
    Public Sub SetOwner(troller As Windows.Forms.IWin32Window) Implements IEfrsbPostMessage.SetOwner
        _winOw = troller
    End Sub
    Public Sub DoSendStatisticToDatamart(Sum As Integer) Implements IEfrsbPostMessage.DoSendStatisticToDatamart
        ' Only codes 357 (CreditorsDemand) and 358 (DiscussionIssue) send statistics. Any other
        ' value is ignored without error.
        Select Case Sum
            Case 357
                Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.CreditorsDemand, Nothing)
            Case 358

                Me.GetController.DoSendStatisticToDatamart(DMStatisticSections.DiscussionIssue, Nothing)
        End Select
    End Sub
    Public Sub OpenInstruction(Sum As Integer) Implements IEfrsbPostMessage.OpenInstruction
        ' A code of 0 is replaced with 49 before the URL is built. For example, OpenInstruction(0)
        ' opens the URL for 49.
        If Sum = 0 Then
            Sum = 49
        End If
        Dim url = InstructionUrlHelper.GetUrl(Sum)
        ' Process.Start with a URL opens it through the shell's default handler.
        System.Diagnostics.Process.Start(url)
    End Sub
    Public Sub DoServiceFedresursArbitralDecree() Implements IEfrsbPostMessage.DoServiceFedresursArbitralDecree
        ' An empty string is passed as the first argument, with the stored owner window.
        Me.GetController.ServiceFedresursArbitralDecree(String.Empty, Me.GetOwner)
    End Sub
    Public Sub DoCommAssemblyMessage() Implements IEfrsbPostMessage.DoCommAssemblyMessage
        ' Each assembly message method passes the same context: the adapter, the manager of the
        ' current procedure row, and the workspace's procedure and debtor ids. The owner window is
        ' passed twice.
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.CommAssemblyMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoWorkerAssemblyMessage() Implements IEfrsbPostMessage.DoWorkerAssemblyMessage
        ' Unlike its siblings, this call passes the workspace MainForm as the fifth argument
        ' instead of the owner window.
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetAmaState.MainForm, Me.GetOwner)
    End Sub

    Public Sub DoBuilderAssemblyMessage() Implements IEfrsbPostMessage.DoBuilderAssemblyMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoAssemblyMessage() Implements IEfrsbPostMessage.DoAssemblyMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemblyMessage2(Me.GetAssemblyAdapter,
                                                                         Me.GetManProcRow.manager_id,
                                                                         Me.GetAmaState.ProcedureID,
                                                                         Me.GetAmaState.DebtorID,
                                                                         Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoCommAssemblyResultMessage() Implements IEfrsbPostMessage.DoCommAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.CommAssemblyResultMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoWorkerAssemblyResultMessage() Implements IEfrsbPostMessage.DoWorkerAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.WorkerAssemblyResultMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoBuilderAssemblyResultMessage() Implements IEfrsbPostMessage.DoBuilderAssemblyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.BuilderAssemblyResultMessage(
            Me.GetAssemblyAdapter,
            Me.GetManProcRow.manager_id,
            Me.GetAmaState.ProcedureID,
            Me.GetAmaState.DebtorID,
            Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoAssemlbyResultMessage() Implements IEfrsbPostMessage.DoAssemlbyResultMessage
        GARTARO.Data.CS.CreditorMeeting.ElrolorMeetingMessages.AssemlbyResultMessage2(Me.GetAssemblyAdapter,
                                                                               Me.GetManProcRow.manager_id,
                                                                               Me.GetAmaState.ProcedureID,
                                                                               Me.GetAmaState.DebtorID,
                                                                               Me.GetOwner, Me.GetOwner)
    End Sub

    Public Sub DoPostDemandMessage() Implements IEfrsbPostMessage.DoPostDemandMessage
        ' Without registry data, or with no claim rows, nothing is posted and the method returns
        ' silently. manproc_id equals ManProcId here, because GetManProcRow reloads the row
        ' whenever the two differ.
        If Me.BridgeCreditorRegistryDS IsNot Nothing AndAlso Me.BridgeCreditorRegistryDS.CreditorClaim.Any Then
            Dim x = Me.BridgeCreditorRegistryDS
            Global.OBVEVO.Interop.Elrolor.PostDemandMessage(GetManProcRow.manproc_id, x, Me.GetOwner)
        End If

    End Sub

    Public Sub DoPostInclusionClaimMessage() Implements IEfrsbPostMessage.DoPostInclusionClaimMessage
        ' Uses the same guard and arguments as DoPostDemandMessage, but calls the inclusion-claim
        ' routine instead.
        If Me.BridgeCreditorRegistryDS IsNot Nothing AndAlso Me.BridgeCreditorRegistryDS.CreditorClaim.Any Then
            Dim x = Me.BridgeCreditorRegistryDS
            Global.OBVEVO.Interop.Elrolor.PostInclusionClaimMessage(GetManProcRow.manproc_id, x, Me.GetOwner)
        End If
    End Sub

    Public Function GetInfoByEfrsbMessageNumber(Sum As String) As EfrsbMessageRowClientInfo Implements IEfrsbPostMessage.GetInfoByEfrsbMessageNumber
        ' Base_url is Shared, so setting it here changes the base URL for every Client instance,
        ' not just this one.
        Global.Interop.Elrolor.Clients.Client.Base_url = Global.OBVEVO.Common.Settings.Instance.BaseEfrsbUrl

        Dim efrClient = New Global.Interop.Elrolor.Clients.Client() With {
            .License_token = LicenseManager2.CurrentLicense.license_id
        }
        Dim efMessageRow As Global.Interop.Elrolor.Clients.MessageRow = Nothing
        Try
            ' On any exception efMessageRow stays Nothing, so the method then returns Nothing
            ' instead of throwing.
            efMessageRow =
                efrClient.Получить_сообщение_по_номеру(Sum)
        Catch ex As Exception
            ' The log records the request URL with the token replaced by a placeholder, together
            ' with the requested number and the exception.
            log.ErrorFormat(
                "url - {0}/efrsb/ama-api.php/message?number={1}&auth=(Токен). Произошла ошибка при получении сообщения по номеру - {2}",
                Global.Interop.Elrolor.Clients.Client.Base_url,
                Sum, ex)
        End Try
        Return ConvertMessageRow(efMessageRow)

    End Function
    ''' <summary>
    ''' A plain field-by-field copy with no conversion of values. Nothing in gives Nothing out,
    ''' which also covers a failed lookup.
    ''' </summary>
    Public Shared Function ConvertMessageRow(ueInfoText As Global.Interop.Elrolor.Clients.MessageRow) As EfrsbMessageRowClientInfo
        If ueInfoText Is Nothing Then Return Nothing
        Dim info As New EfrsbMessageRowClientInfo() With {
                            .Revision = ueInfoText.Revision,
                            .Body = ueInfoText.Body,
                            .Id = ueInfoText.id,
                            .BankruptID = ueInfoText.BankruptID,
                            .ArbitrManagerID = ueInfoText.ArbitrManagerID,
                            .PublishDate = ueInfoText.PublishDate,
                            .MessageInfo_MessageType = ueInfoText.MessageInfo_MessageType,
                            .DecisionType = ueInfoText.DecisionType,
                            .Number = ueInfoText.Number,
                            .MessageGUID = ueInfoText.MessageGUID
    }
        Return info
    End Function
End Class
End Namespace
