' Implements the host bridge for the debtor-accounts tab: permission checks, license and user
' queries, and the bank-card, account-operation, export and bank packet-request dialogs.
' Permission checks run only when the g_IsProPlus flag is set. They resolve the project group of
' the current managed procedure and cache it per procedure id for the life of the bridge.
' Procedure, debtor and user ids are read from the shared workspace state on each call, so results
' follow whichever procedure is active at that moment.
Imports GARTARO.Data.CS.Debtor.Model
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Helpers

Namespace ManagerProcedureForms

    Public Class DebtorAccountsBridge
        Implements IDebtorAccountsTabBridge

        ''' <summary>
        ''' Caches project groups by managed-procedure id. An entry is added on its first check and
        ''' is never refreshed or removed, so a changed group is seen only by a new bridge instance.
        ''' </summary>
        Private _projectGroups As New Dictionary(Of Guid, GARTARO.Domain.ProjectGroup)()

        ''' <summary>
        ''' Read on every access from the application controller singleton, which must be a
        ''' MainController or the cast throws.
        ''' </summary>
        Protected ReadOnly Property AMAState As WorkspaceState
            Get
                Return CType(AMABaseController.Instance, MainController).AMAState
            End Get
        End Property

        Public Function CheckCreateUserAccess(owner As IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckCreateUserAccess
            Return CheckAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Create, owner)
        End Function

        Public Function CheckEditUserAccess(owner As IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckEditUserAccess
            Return CheckAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Update, owner)
        End Function

        Public Function CheckDeleteUserAccess(owner As IWin32Window) As Boolean Implements IDebtorAccountsTabBridge.CheckDeleteUserAccess
            Return CheckAccess(GARTARO.Common.CS.AppCommands.CommonEmployer.Delete, owner)
        End Function

        ''' <summary>
        ''' Shared by the create, edit and delete checks. When g_IsProPlus is off it returns True
        ''' with no lookup. When the flag is on, it denies if no procedure is active. Otherwise it
        ''' gets or reuses the project group and asks the permission checker whether the current
        ''' user may run the command, warning over owner when not. Any exception is logged and
        ''' counts as a denial.
        ''' </summary>
        Private Function CheckAccess(command As String, owner As IWin32Window) As Boolean
            Try
                If OBVEVO.Common.Common.g_IsProPlus Then
                    If AMAState.ManProcId = Guid.Empty Then
                        Return False
                    End If
                    If Not _projectGroups.ContainsKey(AMAState.ManProcId) Then
                        Dim projectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(AMAState.ManProcId, Nothing)
                        ' A Nothing result is cached like any other value and is passed to the
                        ' permission checker on this call and on later ones.
                        _projectGroups.Add(AMAState.ManProcId, projectGroup)
                    End If
                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, _projectGroups(AMAState.ManProcId), command) Then
                        OBVEVO.Common.Alert.Warning(owner, GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                        Return False
                    End If
                End If
                Return True
            Catch ex As Exception
                log4net.LogManager.GetLogger(GetType(DebtorAccountsBridge)).Error(ex.Message, ex)
                Return False
            End Try
        End Function

        Public Function GetDebtorAccountBridge() As IDebtorAccountBridge Implements IDebtorAccountsTabBridge.GetDebtorAccountBridge
            Return New DebtorAccountBridge()
        End Function

        ''' <summary>
        ''' Returns String.Empty both when there is no current license and when its license id is
        ''' blank.
        ''' </summary>
        Public Function GetLicenseToken() As String Implements IDebtorAccountsTabBridge.GetLicenseToken
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.license_id) Then
                Return LicenseManager2.CurrentLicense.license_id
            Else
                Return String.Empty
            End If
        End Function

        Public Function GetMaxSupportDate() As Date Implements IDebtorAccountsTabBridge.GetMaxSupportDate
            Return WorkspaceState.MaxSupportDate
        End Function

        Public Function GetCurrentAmaUserId() As Guid Implements IDebtorAccountsTabBridge.GetCurrentAmaUserId
            If WorkspaceState.CurrentUser IsNot Nothing Then
                Return WorkspaceState.CurrentUser.Id
            Else
                Return Guid.Empty
            End If
        End Function

        Public Function GetCurrentManprocId() As Guid Implements IDebtorAccountsTabBridge.GetCurrentManprocId
            Return AMAState.ManProcId
        End Function

        Public Function ShowDebtorBankCardsForm(debtorId As Guid, manProcId As Guid, procedureId As Guid, owner As Form) As Boolean Implements IDebtorAccountsTabBridge.ShowDebtorBankCardsForm
            ' The form constructor takes the ids in the order manProcId, procedureId, debtorId,
            ' which differs from this method's parameter order. The result is True only when the
            ' dialog closes with OK, and the form is disposed when the Using block ends.
            Dim form As New DebtorCardsForm(manProcId, procedureId, debtorId)
            form.StartPosition = FormStartPosition.CenterParent
            Using form
                Return form.ShowDialog(owner) = DialogResult.OK
            End Using
        End Function

        Public Function ShowFormDebtorAccountOperations(debtorId As Guid, manProcId As Guid, accountId As Guid, mode As Integer, owner As Form) As Boolean Implements IDebtorAccountsTabBridge.ShowFormDebtorAccountOperations
            ' The manager id comes from the workspace state, not from the caller.
            Dim managerId As Guid = WorkspaceState.CurrentManagerId
            Dim form As New Global.BackgroundTasks.PacketRequestBankForm(debtorId, managerId, manProcId, accountId, mode)
            Using form
                Return DirectCast(form, Form).ShowDialog(owner) = DialogResult.OK
            End Using
        End Function

        Public Sub EVRONOOpenExportForm(owner As Form, debtorId As Guid) Implements IDebtorAccountsTabBridge.EVRONOOpenExportForm
            ' The export routine receives the debtor's outgoing-mail folder and the current
            ' connection string. Its errors are not handled here.
            valvinia.[mod].evrono.binded.[Module].ExportPackage(Global.App.Interop.CorrespondenceFolders.GetMailTypeFolder(debtorId, DBCommon.MailTypeEnum.MailOut), False, DB.g_Connection.ConnectionString, owner, debtorId)
        End Sub

        Public Sub ShowFormBankPacketRequest(owner As Form) Implements IDebtorAccountsTabBridge.ShowFormBankPacketRequest
            ' The manager, debtor, procedure and managed-procedure ids all come from the workspace
            ' state rather than the caller. Owner is only the bridge's initial window.
            Dim bridge As New PacketRequestBridge(WorkspaceState.CurrentManagerId, AMAState.DebtorID, AMAState.ManProcId, AMAState.ProcedureID, owner)
            Dim external As GARTARO.PacketRequest.Forms.Interfaces.IBankPacketRequestExternal = GARTARO.PacketRequest.Factory.PacketRequestFactory.ExternalFactory.BuildBankPacketRequestExternal(DB.g_Connection, bridge, Nothing, False)
            Using form As New GARTARO.PacketRequest.Forms.UnionPacketRequestForm(external, PathHelper.FormsPath, OBVEVO.Domain.PacketRequest.PacketRequestKind.Bank)
                ' Once the packet-request form exists, the bridge is pointed at it as its owner
                ' window, replacing the caller's form given at construction.
                bridge.SetOwnerWindow(form)
                DirectCast(form, Form).ShowDialog(owner)
            End Using
        End Sub

    End Class

End Namespace
