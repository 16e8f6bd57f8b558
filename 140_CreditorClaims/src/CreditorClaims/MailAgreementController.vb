' Controller for the register of agreements under a selected procedure. It enables toolbar
' commands based on the current selection and opens the properties dialog for a new or existing
' agreement. It also deletes the selected agreements along with their attached-file folders and
' optional action-log entries, and prints a list. In enterprise mode, creating, deleting and
' printing first pass a permission check; if that check throws, the error is logged, shown to the
' user and the operation stops. The dialog and delete paths end by sending "Refresh" through
' DoCommand, which hands it to the base controller.
Imports OBVEVO.Data
Imports OBVEVO.UIBase
Imports OBVEVO.ErrorHelper
Imports OBVEVO.Common

Imports OBVEVO.Reports
Imports GARTARO.UserPermission
Imports AppCommands = GARTARO.Common.CS.AppCommands

Namespace CreditorClaims
    ''' <summary>
    ''' Customises the base mail controller for agreements by overriding its command and action
    ''' hooks.
    ''' </summary>
    Public Class MailAgreementController
        Inherits MailController
        ''' <summary>
        ''' Used only to record failures of the permission checks below.
        ''' </summary>
        Private Shared logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(MailAgreementController))

        Public Sub New(ByVal alertBox As IView)
            MyBase.New(alertBox)

            ' The most recently constructed controller becomes the shared instance, so Initialize
            ' and direct construction both update it.
            MailAgreementControllerInstance = Me
        End Sub

        Protected Overrides ReadOnly Property FirstAction() As Action
            Get
                ' The first toolbar action is the "new agreement" button, tied to the NewMail
                ' command and showing its text.
                Return New ActionToolbar(MailCommands.NewMail, "Новый договор", "TAddButton.png") With _
                        {.IsAdd = True, .IsVisibleText = True}
            End Get
        End Property

        Private Shared m_instance As MailAgreementController = Nothing
        Public Shared Property MailAgreementControllerInstance() As MailAgreementController
            Get
                Return m_instance
            End Get
            Set(ByVal Value As MailAgreementController)
                m_instance = Value
            End Set
        End Property

        Public Overloads Shared Sub Initialize(ByVal alertBox As IView)

            ' The constructor also assigns m_instance, so both assignments point at the same new
            ' controller.
            m_instance = New MailAgreementController(alertBox)

        End Sub

        Public Overrides Function EnabledCommand(command As String) As Boolean
            ' Every command handled here needs a selected procedure. For example, DeleteMail with
            ' a procedure selected but no rows selected gives True AndAlso False, which is False.
            Dim enabled As Boolean = AMAState.IsProcedureSelected
            Select Case command
                Case MailCommands.NewMail, MailCommands.FilterMail
                    ' enabled
                Case MailCommands.ShowMailProps
                    enabled = enabled AndAlso AMAState.IsSingle
                Case MailCommands.DeleteMail
                    enabled = enabled AndAlso AMAState.IsHasSelection

                ' Print uses a literal command name rather than a MailCommands constant.
                Case "Print"
                    enabled = enabled AndAlso AMAState.IsHasSelection

                Case MailCommands.CreateMailRegistry
                    ' Registry creation is always disabled for agreements, whatever is selected.
                    enabled = False


                Case Else
                    ' Commands not listed here skip the procedure check and use the base rule.
                    Return MyBase.EnabledCommand(command)
            End Select
            Return enabled
        End Function

        Public Overrides Function CheckedCommand(command As String) As Boolean
            Select Case command
                Case Else
                    Return MyBase.CheckedCommand(command)
            End Select
        End Function

        Public Overrides Sub DoCommand(command As String)
            ' Disabled commands are ignored without any message.
            If EnabledCommand(command) Then
                AMAState.MainForm.Cursor = Cursors.WaitCursor
                Try
                    Select Case command

                        Case Else
                            MyBase.DoCommand(command)
                    End Select
                Catch ex As Exception
                    Alert.ShowErrorBox(ex)
                Finally
                    ' Restored in Finally so that an exception shown above does not leave the wait
                    ' cursor on.
                    AMAState.MainForm.Cursor = Cursors.Default
                End Try
            End If
        End Sub

        Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
            Dim pk As Guid
            If isNew Then

                Try

                    ' Creating a record requires the Create operation for the project group, and
                    ' only when running in enterprise mode.
                    If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                        Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                        Return
                    End If

                Catch ex As Exception

                    logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                    Alert.ShowErrorBox(ex)
                    Return

                End Try

                ' An empty key tells the properties form to start a new agreement.
                pk = Guid.Empty
            Else
                ' Assumes the current row belongs to the agreement dataset; otherwise the cast
                ' throws.
                pk = CType(AMAState.CurrentRow, MailAgreementDS.MailAgreementRow).mail_id
            End If
            Dim f As New MailRegistryForms.MailPropertiesForm(AMAState.ManProcId, pk, DBCommon.MailTypeEnum.MailAgreement, WorkspaceState.CurrentUser.Id, False)
            f.ShowDialog(AMAState.MainForm)
            ' The list is refreshed however the dialog was closed.
            DoCommand("Refresh")
        End Sub

        Protected Overrides Sub DoDeleteMail()
            Try

                ' Deletion is gated by the Delete operation, and only in enterprise mode.
                If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Delete) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If

            Catch ex As Exception

                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return

            End Try
            ' The suffix picks the plural "записи" for more than one selected row and the singular
            ' "запись" otherwise.
            If Alert.YesNo(AMAState.MainForm, _
              String.Format("Вы уверены, что хотите удалить запис{0} из реестра?", _
                IIf(AMAState.SelectedRows.Count > 1, "и", "ь"))) Then
                For Each row As MailAgreementDS.MailAgreementRow In AMAState.SelectedRows
                    ' Removes the database record first, then the row's attached-files folder,
                    ' which is located by procedure, record id and mail type.
                    OBVEVO.Data.BO.Mail.MailAgreementBO.Delete(row.mail_id)
                    GARTARO.Data.CS.AttachedFile.AttachedFileHelper.TryDeleteFolder(GARTARO.Data.CS.AttachedFile.AttachedFileHelper.GetCurrentFilesPath(row.manproc_id, row.mail_id, DBCommon.MailTypeEnum.MailAgreement), AMAState.MainForm)

                    ' DATAMART-47: выводить запись в журнал действий
                    If Settings.Instance.ASaveLog AndAlso Launcher.Host.MaxDebtors = 0 Then
                        ' Logging happens only when log saving is on and MaxDebtors equals 0.
                        DeleteRowLog(row)
                    End If

                Next
                ' A single refresh runs after all selected rows are processed.
                DoCommand("Refresh")
            End If
        End Sub

        Protected Overrides Sub DoPrint()
            Try

                ' Printing is gated by the Create operation, the same check used for new records.
                If OBVEVO.Common.Common.g_IsEnterprise AndAlso Not PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, AppCommands.CommonEmployer.Create) Then
                    Alert.Warning(AMAState.MainForm, PermissionChecker.NotEnoughEmplAccessLevel())
                    Return
                End If

            Catch ex As Exception

                logger.ErrorFormat("Ошибка при проверке уровня доступа: {0}", ex)
                Alert.ShowErrorBox(ex)
                Return

            End Try
            OBVEVO.Reports.BO.ReportBO.PrintMailAgreementList(AMAState.SelectedRows, AMAState.DebtorName)
        End Sub

        ''' <summary>
        ''' Builds a readable description of the deleted agreement and saves it as one log entry.
        ''' For example, number 12 with subject "аренда" and no other fields gives "Договор № 12
        ''' предмет договора: аренда". The subject is joined without a comma, while the later fields
        ''' each start with ", ".
        ''' </summary>
        Private Sub DeleteRowLog(ByVal agrRow As MailAgreementDS.MailAgreementRow)

            Dim description As String = "Договор № " & agrRow.mail_number

            If Not agrRow.Isdocument_nameNull() Then
                description = description & " предмет договора: " & agrRow.document_name
            End If

            ' Contact and notes are skipped when null or empty, whereas the subject is checked
            ' only for null.
            If Not agrRow.Iscontact_nameNull() AndAlso Not String.IsNullOrEmpty(agrRow.contact_name) Then
                description = description & ", контрагент: " & agrRow.contact_name

            End If

            ' дата договора
            If Not agrRow.Issend_dateNull() Then
                description = description & ", дата: " & agrRow.send_date.ToShortDateString()
            End If

            ' сумма
            If Not agrRow.IssummNull() Then
                ' The amount is formatted as currency from the row's "summ" column.
                description = description & ", сумма договора: " & DBCommon.StringDBValue(agrRow, "summ", DBCommon.DBTypeEnum.Currency)
            End If

            If Not agrRow.IsnotesNull() AndAlso Not String.IsNullOrEmpty(agrRow.notes) Then
                description = description & ", заметки: """ & agrRow.notes & """"
            End If
            Dim logCtrl As LogsController = New LogsController()
            logCtrl.AddLogsToRow(agrRow, "Удалена запись ", description, WorkspaceState.CurrentUser.Id, AMAState.ManProcId)

            ' A new LogsController is created for each call, so each deleted row is saved to the
            ' database separately.
            logCtrl.SaveLogsToDB(Nothing)
        End Sub


    End Class

End Namespace
