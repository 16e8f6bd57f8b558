' Implements IDebtorAccountsTabBridge, giving the debtor accounts tab permission checks, license
' and workspace values, and the modal forms for cards, bank operations, export and bank packet
' requests. The create, edit and delete checks all go through CheckUserAccess, which reads the
' current procedure id from AMAState and caches the project group for it in projectGroups. Most
' other members read WorkspaceState or AMAState at call time, so their results follow whatever
' procedure and user are current when they are called.
Imports GARTARO.Domain
Imports GARTARO.UserPermission
Imports GARTARO.Data.CS.UserPermission
Imports GARTARO.Data.CS.Debtor.Model

Namespace CreditorClaims
    Public Class DebtorAccountsTabBridge
        Implements IDebtorAccountsTabBridge
        ''' <summary>
        ''' Project groups keyed by procedure id; entries are added on the first check for an id and
        ''' are never removed while this instance lives.
        ''' </summary>
        Dim projectGroups As New Dictionary(Of Guid, ProjectGroup)

        ''' <summary>
        ''' Workspace state of the running main controller; the cast requires the base controller
        ''' instance to be a MainController.
        ''' </summary>
        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        ''' <summary>
        ''' The three access checks differ only in the command constant they pass to
        ''' CheckUserAccess.
        ''' </summary>
        Public Function CheckCreateUserAccess(owner As System.Windows.Forms.IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckCreateUserAccess
            Return CheckUserAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Create, owner)
        End Function

        Public Function CheckEditUserAccess(owner As System.Windows.Forms.IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckEditUserAccess
            Return CheckUserAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Update, owner)
        End Function

        Public Function CheckDeleteUserAccess(owner As System.Windows.Forms.IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckDeleteUserAccess
            Return CheckUserAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Delete, owner)
        End Function

        ''' <summary>
        ''' Outside enterprise mode every operation is allowed. In enterprise mode access is refused
        ''' without a current procedure or without the permission. Only the permission case and a
        ''' failed check show a warning.
        ''' </summary>
        Private Function CheckUserAccess(ByVal operation As String, owner As IWin32Window) As Boolean
            Try
                If OBVEVO.Common.Common.g_IsEnterprise Then
                    If AMAState.ManProcId = Guid.Empty Then
                        Return False
                    End If
                    ' Only the first check for a procedure id queries ProjectGroupController.
                    ' Later checks reuse the cached group, so a group changed after that is not
                    ' seen by this instance.
                    If Not projectGroups.ContainsKey(AMAState.ManProcId) Then
                        Dim amaProj As ProjectGroup =
                            ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId)
                        projectGroups.Add(AMAState.ManProcId, amaProj)
                    End If
                    If Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projectGroups(AMAState.ManProcId), operation) Then
                        OBVEVO.Common.Alert.Warning(owner, PermissionChecker.NotEnoughAccessLevel())
                        Return False
                    End If
                End If
                Return True
            Catch exp As Exception
                ' Any exception from the group lookup or the permission check is shown as a
                ' warning and treated as no access.
                OBVEVO.Common.Alert.Warning(owner, exp.Message)
                Return False
            End Try
        End Function

        Public Function GetDebtorAccountBridge() As IDebtorAccountBridge Implements IDebtorAccountsTabBridge.GetDebtorAccountBridge
            Return New DebtorAccountBridge()
        End Function

        Public Function GetLicenseToken() As String Implements IDebtorAccountsTabBridge.GetLicenseToken
            ' Returns an empty string when there is no current license or its license_id is empty.
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.license_id) Then
                Return LicenseManager2.CurrentLicense.license_id
            End If
            Return String.Empty
        End Function

        Public Function GetMaxSupportDate() As Date Implements IDebtorAccountsTabBridge.GetMaxSupportDate
            Return WorkspaceState.MaxSupportDate
        End Function

        Public Function GetCurrentAmaUserId() As Guid Implements IDebtorAccountsTabBridge.GetCurrentAmaUserId
            ' Guid.Empty signals that there is no current user.
            If Not WorkspaceState.CurrentUser Is Nothing Then
                Return WorkspaceState.CurrentUser.Id
            End If
            Return Guid.Empty
        End Function

        Public Function GetCurrentManprocId() As Guid Implements IDebtorAccountsTabBridge.GetCurrentManprocId
            Return AMAState.ManProcId
        End Function

        Public Function ShowDebtorBankCardsForm(amaUserId As Guid, debtorId As Guid, manprocId As Guid, owner As System.Windows.Forms.Form) As Boolean Implements IDebtorAccountsTabBridge.ShowDebtorBankCardsForm
            ' The form is centred over owner. The result is True only when the cards form closes
            ' with OK, and Using disposes the form either way.
            Using frm As New DebtorCardsForm(debtorId, manprocId, amaUserId)
                frm.StartPosition = FormStartPosition.CenterParent
                Return frm.ShowDialog(owner) = DialogResult.OK
            End Using
        End Function

        Public Function ShowFormDebtorAccountOperations(amaUserId As Guid, debtorId As Guid, manprocId As Guid, mode As Integer, owner As System.Windows.Forms.Form) As Boolean Implements IDebtorAccountsTabBridge.ShowFormDebtorAccountOperations
            ' The project id is taken from the current manager id in WorkspaceState, not from the
            ' arguments; mode is passed to the form unchanged.
            Dim projectId As Guid = WorkspaceState.CurrentManagerId
            Using frm As New App.Interop.RequestBankForm(amaUserId, projectId, debtorId, manprocId, mode)
                Return frm.ShowDialog(owner) = DialogResult.OK
            End Using
        End Function

        ''' <summary>
        ''' The export folder is the outgoing-mail folder of amaUserId, and the current connection
        ''' string is handed to the export module.
        ''' </summary>
        Public Sub EVRONOOpenExportForm(owner As System.Windows.Forms.Form, amaUserId As Guid) Implements IDebtorAccountsTabBridge.EVRONOOpenExportForm
            ' ExportPackage shows the export form modally, centred on screen, not over the
            ' caller's form.
            valvinia.mod.evrono.binded.Module.ExportPackage(App.Interop.CorrespondenceFolders.GetMailTypeFolder(amaUserId, OBVEVO.Data.DBCommon.MailTypeEnum.MailOut), False, OBVEVO.Data.DB.g_Connection.ConnectionString, owner, amaUserId)
        End Sub

        Public Sub ShowFormBankPacketRequest(owner As System.Windows.Forms.Form) Implements IDebtorAccountsTabBridge.ShowFormBankPacketRequest
            ' The bridge carries the current manager, debtor, procedure and procedure ids from the
            ' workspace, plus the caller's form.
            Dim bridge As New PacketRequestBridge(WorkspaceState.CurrentManagerId, AMAState.DebtorID,
                AMAState.ManProcId, AMAState.ProcedureID, owner)
            Dim PacketRequestExternal = GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(
                OBVEVO.Data.DB.g_Connection, bridge, Nothing, False)

            Using frm = New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(PacketRequestExternal, OBVEVO.WebForms.Helpers.PathHelper.FormsPath,
                                                                OBVEVO.Domain.PacketRequest.PacketRequestKind.KO)
                ' The bridge starts out with the caller's form as owner and is switched to the
                ' packet request form before that form is shown modally.
                bridge.SetOwnerWindow(frm)
                frm.ShowDialog(owner)
            End Using
        End Sub

    End Class
End Namespace
