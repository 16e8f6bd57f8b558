' Connects the shared module interface to this application's dialogs, document-scan bridges and
' letter sending. Every edit dialog is shown modally over the deepest owned form, found through
' CurrOwner. The edited data row comes back only when the dialog closes with OK.
' RsemExceptionBridge supplies the sending module with an exception sink, the current license id
' and the host contract number. ShowMessage forwards short status texts to the optional callback
' given to the constructor.
Imports valvinia.[mod].obledor.bind_ama
Imports valvinia.[mod].rsem.binded
Imports valvinia.[mod].rsem.bind_ama
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports Domain = OBVEVO.Domain

Namespace ManagerProcedureForms
    Public Class AmaModuleBridge
        Implements IModuleRosaBridge

        Private ReadOnly _owner As IWin32Window
        Private ReadOnly _showMess As Action(Of String)

        ''' <summary>
        ''' Parents a dialog to the innermost open dialog rather than to the root window. For
        ''' example, if the main form owns A and A owns B, this returns B. An owner that is not a
        ''' Form is returned unchanged.
        ''' </summary>
        Public ReadOnly Property CurrOwner As IWin32Window
            Get
                Dim frm = TryCast(_owner, Form)
                If frm IsNot Nothing Then
                    Return GetSecondLevelOwnedForm(frm)
                End If
                Return _owner
            End Get
        End Property

        Private managerDocScanBridge As New ManagerDocumentScanBridge

        Private debtorPassportScanBridge As New DebtorDocScanBridge
        ''' <summary>
        ''' True while the support end date is now or later. Otherwise the getter shows the modal
        ''' activation form and returns False, so each read after expiry opens that form again.
        ''' </summary>
        Public ReadOnly Property SupportIsActive As Boolean Implements IModuleRosaBridge.SupportIsActive
            Get
                If 0 <= Date.Compare(WorkspaceState.MaxSupportDate, Date.Now) Then
                    Return True

                Else
                    Using fm As New SupportActivationForm()
                        fm.ShowDialog(_owner)
                        Return False
                    End Using
                End If
            End Get
        End Property

        ''' <summary>
        ''' Рекурсивный поиск последнего окна в цепочке окон, принадлежащих форме
        ''' </summary>
        Private Function GetSecondLevelOwnedForm(rootChildForm As Form) As Form
            ' Only the first owned form is followed at each level. A Nothing argument comes back
            ' as Nothing.
            If rootChildForm IsNot Nothing Then
                Dim levelChildForm As Form = rootChildForm.OwnedForms.FirstOrDefault
                If levelChildForm IsNot Nothing Then
                    Return GetSecondLevelOwnedForm(levelChildForm)
                End If
            End If
            Return rootChildForm
        End Function

        ''' <summary>
        ''' Without showMess, ShowMessage does nothing.
        ''' </summary>
        Public Sub New(owner As IWin32Window, Optional showMess As Action(Of String) = Nothing)
            _owner = owner
            _showMess = showMess
        End Sub

        Public Sub OpenCourtDocumentForm(manProcId As Guid, courtDocumentId As Guid) Implements IModuleRosaBridge.OpenCourtDocumentForm
            Using fm As New CourtDocumentsForm(manProcId, courtDocumentId)
                fm.ShowDialog()
            End Using

        End Sub

        Public Function GetManagerDocScanBridge() As GARTARO.FileStore.Core.Interfaces.IManagerDocScanBridge Implements IModuleRosaBridge.GetManagerDocScanBridge
            Return managerDocScanBridge
        End Function

        Public Function GetDebtorPassportScanBridge() As GARTARO.FileStore.Core.Interfaces.IDebtorDocScanBridge Implements IModuleRosaBridge.GetDebtorPassportScanBridge
            Return debtorPassportScanBridge
        End Function

        ''' <summary>
        ''' Returns Nothing when the dialog is cancelled or closed with any result other than OK.
        ''' EditDeptor and EditProcedure follow the same rule.
        ''' </summary>
        Public Function EditManager(managerId As Guid) As ManagerDS.ManagerRow Implements IModuleRosaBridge.EditManager
            Using ef = New FormManagerProps(managerId, False)
                If ef.ShowDialog(CurrOwner) = DialogResult.OK Then Return ef.ManagerPropsRow
            End Using
            Return Nothing
        End Function

        Public Function EditDeptor(debtorId As Guid, Optional manageInn As String = Nothing) As DeptorDS.DeptorRow Implements IModuleRosaBridge.EditDeptor
            Using ef = New DebtorForm(debtorId, manageInn)
                If ef.ShowDialog(CurrOwner) = DialogResult.OK Then Return ef.DebtorRow
            End Using
            Return Nothing
        End Function

        Public Function EditProcedure(manProcId As Guid) As ManagerProcedureDS.ManagerProcedureRow Implements IModuleRosaBridge.EditProcedure
            ' Passes the default value of SettingFlagsState.
            Using ef = New ManagerProcedureForm(manProcId, CType(Nothing, ManagerProcedureForm.SettingFlagsState))
                If ef.ShowDialog(CurrOwner) = DialogResult.OK Then Return ef.ManagerProcedurePropsRow
            End Using
            Return Nothing
        End Function

        ''' <summary>
        ''' The module reports through the callback with a success flag and a status text. Success
        ''' gives a short message and an info alert with the sender's copy address, which is empty
        ''' when From is Nothing. Failure gives a warning showing the module's status text.
        ''' </summary>
        Public Sub SendByService(letterModel As Domain.Mails.EmailLetterModel) Implements IModuleRosaBridge.SendByService

            Using rsemBridge As New RSEMModule(New RsemExceptionBridge)

                rsemBridge.SendByEmailLetterModel(letterModel, Sub(result, statusMessage)
                                                                   If result Then
                                                                       ShowMessage("Успех!")

                                                                       Alert.Info(_owner, $"Письмо с заявкой на открытие счетов отправлено в ПАО ""Совкомбанк"".{Environment.NewLine}{Environment.NewLine}" & $"Копия письма отправлена по адресу: {letterModel.From?.Email}")
                                                                   Else
                                                                       ShowMessage("Возникла ошибка при отправке письма...")
                                                                       Alert.Warning(_owner, statusMessage)
                                                                   End If
                                                               End Sub)

            End Using

        End Sub

        Public Sub ShowMessage(m As String) Implements IModuleRosaBridge.ShowMessage
            _showMess?.Invoke(m)
        End Sub
    End Class


    Public Class RsemExceptionBridge

        Implements IModuleRsemBridge

        ''' <summary>
        ''' Queues the exception details on the shared scheduler under the "rsem" tag. Finished
        ''' tasks are cleared only while the scheduler is idle.
        ''' </summary>
        Public Sub SendExceptionInfo(source As String, message As String, stackTrace As String) Implements IModuleRsemBridge.SendExceptionInfo
            Dim threadManager As CreditorClaims.TaskScheduler = CreditorClaims.TaskScheduler.Instance
            threadManager.QueueMessage(source, message, stackTrace, "rsem")
            If Not threadManager.IsBusy Then
                threadManager.RemoveFinishedTasks()
            End If
        End Sub

        ''' <summary>
        ''' The current license id serves as the token.
        ''' </summary>
        Public Function GetToken() As String Implements IModuleRsemBridge.GetToken
            Return LicenseManager2.CurrentLicense.license_id
        End Function

        Public Function GetContractNumber() As String Implements IModuleRsemBridge.GetContractNumber
            Return Launcher.Host.ContractNumber
        End Function
    End Class

End Namespace
