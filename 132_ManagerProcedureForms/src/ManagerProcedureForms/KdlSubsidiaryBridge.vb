' Connects the subsidiary-liability and KM object sale screens to the host application's
' procedures, accounting, licensing and data exchange. SaleObjectKMBridge runs a chain of modal
' dialogs: a deposit prompt, then an income transaction for the sale minus the deposit, then, if
' that is confirmed and a deposit was entered, a transfer transaction for the deposit.
' SubsidiaryBridge reloads the manager procedure by id on each call and uses it to pick an action,
' build the debtor's name, fill a missing declaration date or configure a data transfer; it also
' answers license, support and subscription queries. OfficeAddinInstaller runs an installer
' executable from the assembly's folder with elevation and reports success from its exit code.
Imports Interop.Datamart
Imports GARTARO.Data.CS.DebitorDebt.Model
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Common
Imports OBVEVO.DataExchange
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase
Imports OBVEVO.Analytics
Imports GARTARO.Subsidiary.Forms.Models
Imports Form = System.Windows.Forms.Form
Imports GARTARO.Subsidiary.Data

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Holds no state; each call opens its forms modally in sequence, so every step sees the result
    ''' of the previous dialog.
    ''' </summary>
    Public Class SaleObjectKMBridge 'Интерфейс для работы с продажей объектов КМ
        Implements ISaleObjectKMBridge

        ''' <summary>
        ''' Добавление операции "Поступление" и  "Перечисление дохода от продажи объекта КМ" в движение денежных средств
        ''' </summary>
        ''' <param name="ManProcID">Id процедуры</param>
        ''' <param name="DebtorID">Id должника</param>
        ''' <param name="CreditorID">Id кредитора</param>
        ''' <param name="bankCardNums">Номер карты</param>
        ''' <param name="passport">Паспорт</param>
        ''' <param name="executiveDoc">Исполнительный документ</param>
        ''' <param name="saleContract">Договор купли-продажи</param>
        ''' <param name="summa">Сумма продажи</param>
        ''' <param name="doNotOpenAccountIOFactForm">Продавались ли объекты ранее</param>
        Public Function AddTransactionForObjectKM(ManProcID As Guid, DebtorID As Guid, CreditorID As Guid, bankCardNums As Boolean, passport As String,
        executiveDoc As String, saleContract As String, summa As Double,
        Optional ByVal doNotOpenAccountIOFactForm As Boolean = False) As Boolean Implements ISaleObjectKMBridge.AddTransactionForObjectKM
            ' The deposit form gets the full sale sum, and it stays undisposed until the end
            ' because SummDeposit is read again when the transfer is created.
            Using dp As New FormWithInputForDepositField(summa)
            dp.ShowDialog()

            ' Both OK and Ignore continue to the transactions; any other result, such as closing
            ' the dialog, returns False and creates nothing.
            If dp.DialogResult = DialogResult.OK OrElse dp.DialogResult = DialogResult.Ignore Then
                ' Example: a sale of 100000 with a deposit of 20000 gives an income of 80000; a
                ' deposit of 0 books the whole sum as income and later skips the transfer.
                Dim amountIncome As Double = Convert.ToDouble(summa) - dp.SummDeposit
                Dim payer As String = passport
                Dim comment As String = String.Empty

                ' Builds payer as passport plus bracketed documents, e.g. passport "P", executive
                ' document "E", contract "C" gives "P (E, C)"; only a contract gives "P (C)";
                ' neither leaves just "P".
                If Not String.IsNullOrEmpty(executiveDoc) OrElse Not String.IsNullOrEmpty(saleContract) Then
                    payer += " ("

                    If Not String.IsNullOrEmpty(executiveDoc) Then
                        payer += executiveDoc
                        ' The comment for the transfer gets only the executive document, as "
                        ' (E)", and stays empty when there is none.
                        comment += " (" & executiveDoc & ")"
                    End If

                    If Not String.IsNullOrEmpty(saleContract) Then
                        If Not String.IsNullOrEmpty(executiveDoc) Then payer += ", "
                        payer += saleContract
                    End If

                    payer += ")"
                End If

                ' The edit form is opened on the first created row, so
                ' CreateNewIncomeForSaleObject is expected to return at least one transaction row.
                Dim accountDS As AccountDS = AccountTransactionBO.CreateNewIncomeForSaleObject(ManProcID, DebtorID, amountIncome, payer, CreditorID, bankCardNums, doNotOpenAccountIOFactForm)
                Using trf As New AccountTransactionForm(ManProcID, accountDS.AccountTransaction(0), CType(accountDS.AccountTransaction(0).transaction_type, DBCommon.AccountingTypeEnum), False, False, False, True, Guid.Empty)
                trf.ShowDialog()

                ' The deposit transfer is created only when the user confirms the income form with
                ' OK and the deposit is above zero.
                If trf.DialogResult = Windows.Forms.DialogResult.OK AndAlso dp.SummDeposit > 0 Then
                    Dim accountDS2 As AccountDS = AccountTransactionBO.CreateNewTransferForSaleObject(ManProcID, DebtorID, dp.SummDeposit, CreditorID, bankCardNums, comment, doNotOpenAccountIOFactForm)
                    ' One transfer row opens the single-row editor, several rows open the form
                    ' with the whole dataset, and zero rows opens nothing.
                    If accountDS2.AccountTransaction.Count = 1 Then
                        Using edittrf As New AccountTransactionForm(ManProcID, accountDS2.AccountTransaction(0), CType(accountDS2.AccountTransaction(0).transaction_type, DBCommon.AccountingTypeEnum), False, False, False, True, Guid.Empty)
                        edittrf.ShowDialog()
                        End Using
                    ElseIf accountDS2.AccountTransaction.Count > 1 Then
                        Using edittrf As New AccountTransactionForm(ManProcID, accountDS2, CType(accountDS2.AccountTransaction(0).transaction_type, DBCommon.AccountingTypeEnum), False, False, False, True, Guid.Empty)
                        edittrf.ShowDialog()
                        End Using
                    End If
                End If
                End Using

                ' True reports that the deposit dialog was accepted, whatever the user did in the
                ' later transaction forms.
                Return True
            Else
                Return False
            End If
            End Using
        End Function

        ''' <summary>
        ''' Открытие транзакции из таблицы Движение денежных средств
        ''' </summary>
        ''' <param name="ManProcID">Id оперативки</param>
        ''' <param name="accountTransactionRow">Транзакция из таблицы Движение денежных средств</param>
        Public Sub OpenAccountTransactionForm(ManProcID As Guid,
                accountTransactionRow As AccountDS.AccountTransactionRow) Implements ISaleObjectKMBridge.OpenAccountTransactionForm
            ' Reopens an existing movement using the row's transaction_id, account_id and
            ' transaction_type, rather than the row object itself.
            Dim trf As New AccountTransactionForm(ManProcID, accountTransactionRow.transaction_id, accountTransactionRow.account_id, CType(accountTransactionRow.transaction_type, DBCommon.AccountingTypeEnum), False, False, False, False, Nothing, Guid.Empty, True, Nothing, Nothing, Guid.Empty, False)
            trf.ShowDialog()
        End Sub

        Public Function OpenMessageboxWithLink() As Boolean Implements ISaleObjectKMBridge.OpenMessageboxWithLink
            Dim pfm As Form = New FormMessageboxWithLink()
            pfm.ShowDialog()
            ' Ignore switches the main window to the accounting summary section and returns False;
            ' every other result returns True.
            If pfm.DialogResult = Windows.Forms.DialogResult.Ignore Then
                CType(AMABaseController.Instance, MainController).ShowAccountingSummarySection()
                Return False
            End If
            Return True
        End Function
    End Class

    ''' <summary>
    ''' The only state is two read-only fields; every method that needs procedure data loads it
    ''' again from ManagerProcedureBO.
    ''' </summary>
    Public Class SubsidiaryBridge
        Implements ISubsidiaryBridge

        Private ReadOnly _subsidiaryNullDate As Date = New Date(1900, 1, 1)

        ''' <summary>
        ''' Used in OpenSubsidiaryLiabilityStatementByFormActionProps both as the document id for
        ''' the action lookup and as the analytic type passed to ActionEditForm.
        ''' </summary>
        Public ReadOnly SubsidiaryDocumentId As Guid = New Guid("{00002961-0000-0000-0000-000000000000}")

        Public Sub OpenDocumentForm(manProcId As Guid, owner As Form) Implements ISubsidiaryBridge.OpenDocumentForm
            Dim actionId As Guid
            Dim formDoc As String = "Исковое заявление КДЛ"
            Dim formAction As String = "Click"
            Dim formLabel As String = "Исковое заявление КДЛ"
            Dim ga As New GoogleAnalytics
            Dim analyticType As Guid = New Guid("{00002961-0000-0000-0000-000000000000}")
            Dim manProcedureDs = ManagerProcedureBO.GetByManProcId(manProcId)
            ' Reads the first ManagerProcedure row directly, so the procedure must exist.
            Dim procID As Guid = manProcedureDs.ManagerProcedure(0).procedure_id
            Dim parentProcID As Guid = Guid.Empty

            ' When the parent id is null it stays Guid.Empty, so only the procedure's own type can
            ' match below.
            If Not manProcedureDs.ManagerProcedure(0).Isp_parent_idNull() Then parentProcID = manProcedureDs.ManagerProcedure(0).p_parent_id

            ' The four procedure types are checked in order against the procedure or its parent,
            ' and the first match sets the action; if none matches, actionId stays Guid.Empty and
            ' the form still opens.
            If procID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) OrElse parentProcID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) Then
                actionId = New Guid("{00000537-0000-0000-0000-000000000000}")
            ElseIf procID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) OrElse parentProcID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) Then
                actionId = New Guid("{000003F2-0000-0000-0000-000000000000}")
            ElseIf procID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) OrElse parentProcID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
                actionId = New Guid("{00000520-0000-0000-0000-000000000000}")
            ElseIf procID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) OrElse parentProcID.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
                actionId = New Guid("{000004C0-0000-0000-0000-000000000000}")
            End If

            Dim doc As New ActionEditForm(manProcId, actionId, analyticType, owner, True, Guid.Empty, Nothing, "")
            ' The analytics event is sent before the dialog is shown, so it is recorded even if
            ' the user cancels.
            ga.SendAction(formDoc, formAction, formLabel)
            doc.ShowDialog(owner)
        End Sub

        ''' <summary>
        ''' Returns Nothing for an empty id, a null info, a missing procedure or debtor, or any
        ''' result other than OK; on OK it returns the same info instance given to the form.
        ''' </summary>
        Public Function OpenOldSubsidiaryForm(manProcId As Guid, info As SubsidiaryInfo, owner As Form) As SubsidiaryInfo Implements ISubsidiaryBridge.OpenOldSubsidiaryForm
            If manProcId = Guid.Empty Then Return Nothing

            If info Is Nothing Then Return Nothing

            Dim result As SubsidiaryInfo = Nothing

            Dim manProcedureDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If manProcedureDs.ManagerProcedure.Count > 0 Then
                Dim deptorDs As DeptorDS = DeptorBO.GetById(manProcedureDs.ManagerProcedure(0).deptor_id)

                If deptorDs.Deptor.Count > 0 Then
                    Dim row As DeptorDS.DeptorRow = deptorDs.Deptor(0)
                    Dim namLast As String = String.Empty
                    Dim namFirst As String = String.Empty
                    Dim namMiddle As String = String.Empty

                    ' Null name parts become empty strings before StringUtils.FullName, which
                    ' receives them in first, middle, last order.
                    If Not row.Ismanager_lastnameNull() Then namLast = row.manager_lastname
                    If Not row.Ismanager_firstnameNull() Then namFirst = row.manager_firstname
                    If Not row.Ismanager_middlenameNull() Then namMiddle = row.manager_middlename

                    Dim fullName As String = StringUtils.FullName(namFirst, namMiddle, namLast)

                    Using pfm As New SubsidiaryPersonsForm(False, fullName, False, info)
                        Dim r As DialogResult = pfm.ShowDialog(owner)

                        If r = System.Windows.Forms.DialogResult.OK Then
                            result = info
                        End If
                    End Using
                End If
            End If

            Return result
        End Function

        Public Function GetLicenseToken() As String Implements ISubsidiaryBridge.GetLicenseToken
            ' The license id serves as the token; this reads CurrentLicense without a null check,
            ' unlike StartLoadControlPersons.
            Return LicenseManager2.CurrentLicense.license_id
        End Function

        Public Function GetSupportIsActive() As Boolean Implements ISubsidiaryBridge.GetSupportIsActive
            ' License state is reloaded first, then the dates are compared by day only, so support
            ' ending today still counts as active.
            WorkspaceState.InitializeLicense()
            Return WorkspaceState.MaxSupportDate.Date.CompareTo(DateTime.Now.Date) >= 0
        End Function

        Public Sub ShowActivateSupportForm() Implements ISubsidiaryBridge.ShowActivateSupportForm
            ' License state is reloaded after the buy page, so a later GetSupportIsActive call
            ' reads the refreshed maximum support date.
            LicenseManager3.OpenDordadorBuyPage()
            WorkspaceState.InitializeLicense()
        End Sub

        Public Function GetIsTrial() As Boolean Implements ISubsidiaryBridge.GetIsTrial
            Return Launcher.Host.IsTrial
        End Function

        Public Sub OpenPacketRequest(manProcId As Guid, owner As Form) Implements ISubsidiaryBridge.OpenPacketRequest
            ' The statistic is sent before the packet request form opens, regardless of what the
            ' user does in it.
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SubsidiaryPacketRequest, Nothing)
            Dim fmPacketRequest As New PacketRequestForm(manProcId, PartyKind.Subsidiary, Nothing)
            fmPacketRequest.ShowDialog(owner)
        End Sub

        ''' <summary>
        ''' Acts only when the procedure exists and declaration_date is null; an existing
        ''' declaration date is never overwritten here.
        ''' </summary>
        Public Sub SetProcedureDeclarationDateByDialog(manProcId As Guid, owner As Form) Implements ISubsidiaryBridge.SetProcedureDeclarationDateByDialog
            Dim manProcedureDs As ManagerProcedureDS = ManagerProcedureBO.GetByManProcId(manProcId)

            If manProcedureDs.ManagerProcedure.Count > 0 Then
                Dim manProcRow As ManagerProcedureDS.ManagerProcedureRow = manProcedureDs.ManagerProcedure(0)

                If manProcRow.Isdeclaration_dateNull Then
                    Dim caseNumber = String.Empty

                    If Not manProcRow.Isprocedure_startNull() Then
                        ' caseNumber actually receives the procedure start date as dd.MM.yyyy
                        ' text, or stays empty when there is no start date.
                        caseNumber = manProcRow.procedure_start.ToString("dd.MM.yyyy")
                    End If

                    Dim namCountry As String = manProcRow.verdict_def_id
                    Dim fm = New DeclarationDateDialog(namCountry, caseNumber, String.Empty, True)

                    Using fm
                        Dim resultDialog As DialogResult = fm.ShowDialog(owner)

                        If resultDialog = Windows.Forms.DialogResult.OK Then
                            ' Only under the ProPlus flag is the user's update right checked for
                            ' the procedure's project group; without it a warning is shown and
                            ' nothing is saved.
                            If OBVEVO.Common.Common.g_IsProPlus Then
                                Try
                                    Dim projectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(manProcId, Nothing)

                                    If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, projectGroup, GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                                        Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel())
                                        Exit Sub
                                    End If
                                Catch ex As Exception
                                End Try
                            End If

                            ' The dialog's date text is written as a DateTime value, then Update
                            ' persists the whole procedure dataset.
                            DBCommon.SetDbValue(manProcRow, "declaration_date", fm.txtDate.Text, DBCommon.DBTypeEnum.DateTime)
                            ManagerProcedureBO.Update(manProcedureDs, Nothing)
                        End If
                    End Using
                End If
            End If
        End Sub

        Public Function HasMimelioSubscription() As Boolean Implements ISubsidiaryBridge.HasMimelioSubscription
            ' False when there is no license, no end date, or an end date that DateTime.TryParse
            ' cannot read with the current culture.
            If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
                Dim dateOk As DateTime = DateTime.MinValue

                If DateTime.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, dateOk) Then
                    ' Day-level comparison, so a subscription ending today is still active.
                    Return dateOk.Date.CompareTo(DateTime.Now.Date) >= 0
                End If
            End If

            Return False
        End Function

        Public Sub StartLoadControlPersons(ByVal manProcId As Guid, ByVal owner As IWin32Window) Implements ISubsidiaryBridge.StartLoadControlPersons
            ' Stays empty when no license is loaded, and the transfer is then configured with an
            ' empty token.
            Dim token As String = String.Empty

            If LicenseManager2.CurrentLicense IsNot Nothing Then
                token = LicenseManager2.CurrentLicense.license_id
            End If

            Dim transProcedures As New List(Of DataTransferProcedureInfoShort)
            ' Describes the single procedure to transfer, with every send option off.
            Dim transProcedureInfoShort As New DataTransferProcedureInfoShort

            transProcedureInfoShort.AllowCTB = False
            transProcedureInfoShort.AllowSendKmToDatamart = False
            transProcedureInfoShort.AllowSendRegistryToDatamart = False
            transProcedureInfoShort.AllowSendReportToDatamart = False
            transProcedureInfoShort.AllowSendRttToDatamart = False
            transProcedureInfoShort.IsDeptorPayer = False
            transProcedureInfoShort.ManProcID = manProcId
            transProcedureInfoShort.SendKmForBidding = False
            transProcedures.Add(transProcedureInfoShort)

            ' Every sync, download and send switch is turned off, so the transfer does only what
            ' LoadControlPersons enables.
            Dim transSettings As New DataTransferSettings

            transSettings.Procedures = transProcedures
            transSettings.AMAVersion = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL.ToString()
            transSettings.ManagerId = WorkspaceState.CurrentManagerId
            transSettings.UserId = WorkspaceState.CurrentUser.Id
            transSettings.SaveCourtDocs = False
            transSettings.GetCourtDates = False
            transSettings.AddElrolorOutcomes = False
            transSettings.DownloadEfrsbMessage = False
            transSettings.AutomationEfrsbMessageInManagerProcedureProps = False
            transSettings.AutomationEfrsbMessageInMeetingProps = False
            transSettings.ShouldSyncWithGoogleCalendar = False
            transSettings.ShouldSaveClaims = False
            transSettings.SkipClaimsWithoutContactData = False
            transSettings.DeleteContentAfterSync = False
            transSettings.ContentSyncPath = Nothing
            transSettings.Procedures = transProcedures
            transSettings.Token = token
            transSettings.ContractNumber = LicenseManager2.DefaultContractNumber
            transSettings.ProductEdition = WorkspaceState.ProductEdition
            transSettings.SendKmForBidding = False
            transSettings.IsSendDebtorsDebt = False
            ' Controlled persons are loaded only while the subscription checked by
            ' HasMimelioSubscription is active.
            transSettings.LoadControlPersons = HasMimelioSubscription()

            Dim autostart As Boolean = True
            ' autostart is passed as True together with the settings, and the form is then shown
            ' modally over owner.
            Dim transferForm As New OBVEVO.DataExchange.DataTransferForm.DataTransferForm(transSettings, autostart)
            transferForm.ShowDialog(owner)
        End Sub

        Public Sub SendDatamartStatistic(section As DMStatisticSections) Implements ISubsidiaryBridge.SendDatamartStatistic
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
        End Sub

        Public Function GetRegions() As Dictionary(Of String, String) Implements ISubsidiaryBridge.GetRegions
            ' Returns the shared dictionary itself, so callers see the same instance as the rest
            ' of the application.
            Return RegionAddressDictionary.AllAddressRegionDictionary
        End Function

        Public Function GetFSManProcDir(ByVal manProcId As Guid) As String Implements ISubsidiaryBridge.GetFSManProcDir
            ' Passes Nothing as the second argument and returns whatever folder the file storage
            ' reports for the procedure.
            Return FileStorageBO.GetFolderByManProcId(manProcId, Nothing)
        End Function

        Public Sub GenerateSubsidiaryLiabilityStatement(ByVal manProcId As Guid, ByVal prosecution As ProsecutionFull, ByVal boolIsOldSubsidiariFormat As Boolean, ByVal owner As IWin32Window) Implements ISubsidiaryBridge.GenerateSubsidiaryLiabilityStatement
            Dim documentBuilder As New ProcedureDocumentBuilder()
            ' Document generation, including any dialogs over owner, is left entirely to
            ' ProcedureDocumentBuilder.
            documentBuilder.GenerateControlPersonDocument(manProcId, prosecution, boolIsOldSubsidiariFormat, owner)
        End Sub

        ''' <summary>
        ''' Unlike OpenDocumentForm, the action is looked up from the action documents instead of
        ''' fixed ids, and a missing procedure or action ends with a warning instead of opening the
        ''' form.
        ''' </summary>
        Public Sub OpenSubsidiaryLiabilityStatementByFormActionProps(ByVal manProcId As Guid, ByVal owner As Form) Implements ISubsidiaryBridge.OpenSubsidiaryLiabilityStatementByFormActionProps
            Dim actionId As Guid
            Dim analyticType As Guid = SubsidiaryDocumentId
            Dim manProcedureDs = ManagerProcedureBO.GetByManProcId(manProcId)

            If manProcedureDs.ManagerProcedure.Count = 0 Then
                Alert.Warning(owner, "Заданная процедура не найдена.")
                Exit Sub
            End If

            ' The stored procedure id is mapped to its type and back to that type's guid, and this
            ' guid is matched against procedure_id of the action document rows.
            Dim sourceProcedureType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcedureDs.ManagerProcedure(0).procedure_id, Nothing)
            Dim sourceProcedureGuid As Guid = DBCommon.GetGuid(sourceProcedureType)
            ' FirstOrDefault takes the first matching row when several actions share the document
            ' for one procedure type.
            Dim actionDocumentRow As ActionDocumentDS.ActionDocumentRow = ActionDocumentBO.GetByDocumentId(analyticType, Nothing).ActionDocument.FirstOrDefault(Function(docRow) docRow.procedure_id = sourceProcedureGuid)

            If actionDocumentRow Is Nothing Then
                Alert.Warning(owner, "Мероприятие соответствующее документу ""Заявление о привлечении к субсидиарной ответственности"" не найдено.")
                Exit Sub
            End If

            actionId = actionDocumentRow.action_id
            Dim doc As New ActionEditForm(manProcId, actionId, analyticType, owner, True, Guid.Empty, Nothing, "")
            doc.ShowDialog(owner)
        End Sub

    End Class

    ''' <summary>
    ''' Shared helpers only; both public calls build a fresh start info and differ just in the
    ''' argument passed to the installer.
    ''' </summary>
    Public Class OfficeAddinInstaller
        ''' <summary>
        ''' Wait limit for the installer process: 60000 ms, i.e. 60 seconds.
        ''' </summary>
        Private Const TIMEOUTMS As Integer = 60000

        Public Shared Function Install() As Boolean
            Dim startInfo = GetStartInfo()
            startInfo.Arguments = "/i"
            Return Execute(startInfo)
        End Function

        Public Shared Function Uninstall() As Boolean
            Dim startInfo = GetStartInfo()
            startInfo.Arguments = "/u"
            Return Execute(startInfo)
        End Function
        ''' <summary>
        ''' Success means the process exited within the limit with code 0. If it is still running,
        ''' reading ExitCode throws, and that, like a declined elevation prompt, ends in the catch
        ''' as False.
        ''' </summary>
        Private Shared Function Execute(startInfo As ProcessStartInfo) As Boolean
            Dim result As Boolean
            Try
                Using installerProcess As New Process() With {
                            .StartInfo = startInfo
                        }
                installerProcess.Start()
                installerProcess.WaitForExit(TIMEOUTMS)
                result = installerProcess.ExitCode = 0
                End Using
            Catch
                result = False
            End Try
            Return result
        End Function
        Private Shared Function GetStartInfo() As ProcessStartInfo
            Dim startInfo As New ProcessStartInfo()
            Dim installerPath = GetNativeInstallerPath()
            ' The working directory is the installer's own folder, so it starts from where it
            ' lies.
            startInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(installerPath)
            startInfo.FileName = installerPath
            ' UseShellExecute must be True for the "runas" verb to request elevation.
            startInfo.UseShellExecute = True
            startInfo.Verb = "runas"
            Return startInfo
        End Function

        Private Shared Function GetNativeInstallerPath() As String
            ' для поддержки симлинков нельзя брать Application.StartupPath, т.к. он резолвит симлинки
            ' всё что надо пользователю находится в корне AMA, т.е. симлинки нужны только для подсистем внутри AMA
            ' поэтому используем путь к текущей сборке, а не Application.StartupPath
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(GetType(OfficeAddinInstaller).Assembly.Location), "AMAOfficeAddinInstaller.exe")
        End Function

    End Class

End Namespace
