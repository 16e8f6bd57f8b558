' Backs the additional-information tab of the procedure properties form and is marked COM-visible;
' each public member implements the external tab interface and mostly exchanges JSON or plain
' strings with its caller. GetContentForTab reads the procedure row (ManProc) to build one
' ManProcAdditionalTab snapshot, looking up the registry holder and Rosreestr contacts through
' ContactBO. The Open* methods show modal forms, and the deposit and registry-report ones write
' the edited result back into the same row. Deletion, action re-creation and the ready signal are
' passed to the parent form held by the base class, and the ready signal uses the name GetTabName
' returns.
Imports System.Runtime.InteropServices
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Forms.Search.Models
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model
Imports System.Windows.Forms
Imports System.Linq
Imports GARTARO.Data.CS.FA.Controllers
Imports OBVEVO.Domain.FA
Imports System.Windows
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.ManagerProcedure.OwnerInfo
Imports OBVEVO.Analytics
Imports Newtonsoft.Json

Namespace ManagerProcedureForms
<ComVisible(True)> _
Public Class AdditionalInfoTab
    Inherits ManagerProcedureTabBase
    Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab)

    Private EnableProProjectIntegration As Boolean = False
    Private ParentMpForm As IWin32Window
    Private Shared log As log4net.ILog = log4net.LogManager.GetLogger(GetType(AdditionalInfoTab))
    ''' <summary>
    ''' parentForm must implement IManagerProcedureForm, or DirectCast throws InvalidCastException
    ''' before anything else runs.
    ''' </summary>
    Public Sub New(ByVal parentForm As Form, ByVal manProcRow As OBVEVO.Data.ManagerProcedureDS.ManagerProcedureRow, ByVal debtorRow As OBVEVO.Data.DeptorDS.DeptorRow, ByVal managerRow As OBVEVO.Data.ManagerDS.ManagerRow)
        MyBase.New(DirectCast(parentForm, IManagerProcedureForm), manProcRow, debtorRow, managerRow)
        ParentMpForm = parentForm
    End Sub

    Public Function GetTabName() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetTabName
        ' This key is what TabReady reports to the parent, so changing it changes which tab the
        ' parent marks ready.
        Return "additional"
    End Function

    Public Function GetContentForTab() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetContentForTab
        ' Any failure while building the snapshot is logged, and the method falls through to
        ' return "{}", so the caller always gets JSON text.
        Try
            Dim isDeb As Boolean = False
            ' AndAlso binds tighter than OrElse, so this is (IP and SRO) or CO_OWNERSHIP: a
            ' procedure with only a CO_OWNERSHIP link is an enterprise, while one with only an IP
            ' link is not.
            Dim addTab As New ManProcAdditionalTab With {
                    .IsEnterprise = LinkBO.ProcedureLinks(ManProc.manproc_id, OBVEVO.Common.LinkTypes.IP) AndAlso LinkBO.ProcedureLinks(ManProc.manproc_id, OBVEVO.Common.LinkTypes.SRO) _
                        OrElse LinkBO.ProcedureLinks(ManProc.manproc_id, OBVEVO.Common.LinkTypes.CO_OWNERSHIP),
                    .IsProPlus = IsProPlus,
                    .IsDebug = isDeb,
                    .CreditorRegistryCloseDate = DateStringFromRow(ManProc, "registryclose_date"),
                    .InventoryInfo = StringFromRow(ManProc, "inventory_data"),
                    .EstimateInfo = StringFromRow(ManProc, "estimate_data"),
                    .ManagerFee = StringFromRow(ManProc, "managerfee"),
                    .ManagerFeeDate = DateStringFromRow(ManProc, "managerfee_date"),
                    .MaskMailOut = StringFromRow(ManProc, "mask_mail_out"),
                    .MaskMailIn = StringFromRow(ManProc, "mask_mail_in"),
                    .InsuranceCompanyAdditional = StringFromRow(ManProc, "ensurence_dop_name"),
                    .InsuranceDateNumberAdditional = StringFromRow(ManProc, "ensurence_dop_number"),
                    .NewsPaperPublishDate = DateStringFromRow(ManProc, "publication_date"),
                    .ShowPrepareDataForPreviewButton = Settings.Instance.ShowPrepareDataForPreviewButton
                }
            ' Only the transferred amount from the stored deposit JSON reaches the tab. Malformed
            ' JSON throws into the outer catch, which makes the whole tab return "{}".
            If String.IsNullOrEmpty(ManProc.info_about_deposit) Then
                addTab.Deposit = String.Empty
            Else
                Dim infoAboutDeposit = JsonConvert.DeserializeObject(Of InfoAboutDeposit)(ManProc.info_about_deposit)
                addTab.Deposit = infoAboutDeposit.TransferredToDeposit.ToString()
            End If
            addTab.ProcedureType.Title = ManProc.p_readablename
            addTab.ProcedureType.ShortTitle = ManProc.p_shortname

            ' ContactType "0" marks that no holder is set.
            If ManProc.Isowner_contact_idNull Then
                addTab.CreditorRegistryHolder.ContactType = "0"
            Else
                Try
                    ' The id is assigned before the lookup, so it is kept if the contact read or
                    ' the owner_info parse fails. The inner catch only logs, and the rest of the
                    ' tab is still built.
                    addTab.CreditorRegistryHolder.ContactId = ManProc.owner_contact_id
                    Dim cont = ContactBO.GetById(ManProc.owner_contact_id, Nothing, Nothing).Contact.FirstOrDefault()
                    ' Prefers the short name and falls back to the full name. IIf evaluates both
                    ' branches, so both properties are read either way.
                    addTab.CreditorRegistryHolder.Title = CStr(IIf(String.IsNullOrEmpty(cont.shortname), cont.ContactFullName, cont.shortname))

                    If Not ManProc.Isowner_infoNull AndAlso Not String.IsNullOrEmpty(ManProc.owner_info) Then
                        addTab.CreditorRegistryHolder.RegistryOwner = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Procedures.RegistryOwner)(ManProc.owner_info)
                    End If
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при получении записи о реестродержателе: {0}", ex)
                End Try
            End If

            ' Defaults are set first so a missing, empty or failing lookup leaves an empty id and
            ' title. Unlike the holder, the id is copied only once a contact row is actually
            ' found.
            addTab.Rosreestr.ContactId = Guid.Empty
            addTab.Rosreestr.Title = String.Empty
            If ManProc.Isrosreestr_idNull Then
                addTab.Rosreestr.ContactType = "0"
            Else
                Try
                    Dim rosreestr_idDS = ContactBO.GetById(ManProc.rosreestr_id, Nothing, Nothing)
                    If rosreestr_idDS.Contact.Count > 0 Then
                        Dim rosreestr_idRow = rosreestr_idDS.Contact.FirstOrDefault()
                        If Not IsNothing(rosreestr_idRow) Then
                            addTab.Rosreestr.ContactId = ManProc.rosreestr_id
                            addTab.Rosreestr.Title = CStr(IIf(String.IsNullOrEmpty(rosreestr_idRow.shortname), rosreestr_idRow.ContactFullName, rosreestr_idRow.shortname))
                        End If
                    End If
                Catch ex As Exception
                    log.ErrorFormat("Ошибка при получении записи о Росреестре: {0}", ex)
                End Try
            End If
            Return Newtonsoft.Json.JsonConvert.SerializeObject(addTab)
        Catch ee As System.Exception
            Log.ErrorFormat("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация': {0}", ee)
        End Try
        Return "{}"
    End Function

    Public Function OpenCreditorRegistryHolderLookup() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenCreditorRegistryHolderLookup
        ' The same id goes into the background form arguments and is returned as the identifier of
        ' the opened lookup form.
        Dim bwFormId As Guid = Guid.NewGuid()

        Dim formArgs As New BwFormArgs(bwFormId, "OpenCreditorRegistryHolderLookup", String.Empty, String.Empty)
        Parent.OpenModalBackgroundForm(formArgs)

        Return bwFormId.ToString()
    End Function

    ''' <summary>
    ''' Each matching contact is mapped with lastname as Title and shortname kept separately. The
    ''' result is a JSON array, which is empty when nothing matches.
    ''' </summary>
    Public Function FindRosReestr(ByVal name As String) As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).FindRosreestr
        Dim contactDS = ContactBO.FindContactByNameAndNotPerson(name, 5)
        Dim contactList As New List(Of Object)
        For Each contact As ContactDS.ContactRow In contactDS.Contact
            contactList.Add(New ManProcContact With {.ContactId = contact.contact_id, .Title = contact.lastname, .ShortName = contact.shortname})
        Next
        Return Newtonsoft.Json.JsonConvert.SerializeObject(contactList)
    End Function

    Public Sub DeleteProcedure() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).DeleteProcedure
        Parent.DeleteProcedure()
    End Sub

    Public Sub RecreateActions() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).RecreateActions
        Parent.ReCreateActions()
    End Sub

    Public Sub TabReady() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).TabReady
        Parent.SetTabReady(GetTabName())
    End Sub

    Public Sub OpenNumberingInstructions() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenNumberingInstructions
        ' Opens the help page through the shell's default handler.
        Process.Start("https://help.example/ama.php?id=9")
    End Sub

    Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor
        Dim debtorInfoConditionModel As InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel
        ' Starts from the saved model for this procedure or a default one. The form stores its
        ' changes itself, and the method returns the updated model as JSON or an empty string when
        ' the form gives back Nothing.
        debtorInfoConditionModel = InfoAboutTheFAConditionController.GetInfoByManProcOrDefault(ManProc.manproc_id)
        ManagerProcedureBO.DefineParentId(ManProc.procedure_id)
        Dim updateDebtorInfoConditionModel = InfoAboutTheFAConditionController.OpenFormWithSavingInDB(ManProc.manproc_id,
                                                                                                 ManagerProcedureBO.DefineParentId(ManProc.procedure_id),
                                                                                                 debtorInfoConditionModel, Parent)
        If updateDebtorInfoConditionModel IsNot Nothing Then
            Return Newtonsoft.Json.JsonConvert.SerializeObject(updateDebtorInfoConditionModel)
        Else
            Return String.Empty
        End If

    End Function

    Public Function OpenInfoAboutDeposit() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenInfoAboutDeposit
        Dim depositInfo As New InfoAboutDeposit
        ' With no saved deposit data, the form opens with TransferInFavorOfAU preset to True.
        If Not String.IsNullOrEmpty(ManProc.info_about_deposit) Then
            depositInfo = JsonConvert.DeserializeObject(Of InfoAboutDeposit)(ManProc.info_about_deposit)
        Else
            depositInfo.TransferInFavorOfAU = True
        End If
        CType(OBVEVO.UIBase.AMABaseController.Instance, MainController).DoSendStatisticToDatamart(Interop.Datamart.DMStatisticSections.OpenFormDeposit, Nothing)

        Dim newFormDepositInfo = BackgroundTasks.DepositInfoService.EditDepositInfo(ManProc.manproc_id, ManProc.procedure_id, depositInfo, CType(Parent, System.Windows.Forms.IWin32Window))
        ' A non-null result is written back into the row (JSON plus the finished flag) and its
        ' amount is returned. When the form gives back Nothing, the previously saved amount is
        ' returned if positive: a saved 1500 yields "1500", and no saved data yields "".
        If newFormDepositInfo IsNot Nothing Then
            ManProc.info_about_deposit = JsonConvert.SerializeObject(newFormDepositInfo)
            ManProc.is_deposit_actions_finished = newFormDepositInfo.IsDepositActionsFinished
            Return newFormDepositInfo.TransferredToDeposit.ToString()
        ElseIf depositInfo.TransferredToDeposit > 0.0 Then
            Return depositInfo.TransferredToDeposit.ToString()
        Else
            Return String.Empty
        End If
    End Function

    Public Sub OpenFormFormationRegisterOfCreditorsClaims() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenFormFormationRegisterOfCreditorsClaims
        Dim f As New RegistryReportForm(ManProc.manproc_id, ManProc.registry_report_data, ManProc.p_shortname, ManProc)
        ' Only OK replaces the row's registry_report_data. Cancelling leaves it untouched.
        If f.ShowDialog = DialogResult.OK Then
            ManProc.registry_report_data = f.ReportContent
        End If
    End Sub

    Public Function GetMimelioOptions() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetMimelioOptions
        Dim token As String = String.Empty
        Dim available As Boolean = True
        ' If the current license cannot be read, search is reported as unavailable and the token
        ' stays empty, but the settings are still returned.
        Try
            token = LicenseManager2.CurrentLicense.license_id
        Catch
            available = False
        End Try
        Dim mimelioHost As String = OBVEVO.Common.Settings.Instance.ALinkAnalytics
        Dim version As String = OBVEVO.Common.Settings.Instance.PRODUCT_VERSION_FULL
        ' %QUERY is left in the URL literally, and the license token and full product version are
        ' embedded as query parameters.
        Dim mimelioUrl As String = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=10&offset=0&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=&options[okpo]=&options[bik]=&options[kpp]=&options[court]=&options[phone]=", mimelioHost, token, version)
        ' Support counts as active up to and including MaxSupportDate, compared against local
        ' time.
        Dim supportIsActive As Boolean = Now <= WorkspaceState.MaxSupportDate
        Dim searchSettings As New OBVEVO.Domain.Search.SearchSettings() With {.SearchUrl = mimelioUrl, .SupportIsActive = supportIsActive, .SearchAvailable = available, .Token = token, .Version = version}
        Return JsonConvert.SerializeObject(searchSettings)
    End Function

    Public Sub PrepareDataForPreview() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).PrepareDataForPreview
        Hashing.ManagerReportExporter.ExportReport(ManProc, True)
    End Sub

    Public Sub PrepareDataForPreviewNew() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).PrepareDataForPreviewNew
        Hashing.ManagerReportExporter.ExportPersonalReport(ManProc, True)
    End Sub

    Public Function OpenOwnerInfoForm(ByVal ownerInfoJson As String) As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenOwnerInfoForm
        Dim previousOwnerInfo As OBVEVO.Domain.Procedures.RegistryOwner = Nothing
        ' An empty input starts the form with no previous owner data.
        If Not String.IsNullOrEmpty(ownerInfoJson) Then
            previousOwnerInfo = JsonConvert.DeserializeObject(Of OBVEVO.Domain.Procedures.RegistryOwner)(ownerInfoJson)
        End If

        Dim frm = New FormOwnerInfo(previousOwnerInfo)
        ' OK with an empty owner returns Nothing, which clears the data. OK with data returns
        ' fresh JSON, and cancel returns the input JSON unchanged.
        If frm.ShowDialog(Parent) = DialogResult.OK Then
            If frm.RegistryOwner.IsEmpty Then
                Return Nothing
            End If
            Return JsonConvert.SerializeObject(frm.RegistryOwner)
        Else
            Return ownerInfoJson
        End If
    End Function

    Public Function ShowOwnerInfoWillClear(ByVal holderName As String) As Boolean Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).ShowOwnerInfoWillClear
        ' When the user has turned the warning off, the holder change is approved without asking.
        If Not Settings.Instance.DoNotShowOwnerInfoWillClear Then
            Dim chb = New FormMessageWithCheckBox($"Вы уверены, что хотите сменить реестродержателя?{vbNewLine}{vbNewLine}Сведения о реестродержателе {holderName} будут удалены.", Nothing, MessageBoxIcon.Asterisk, MessageBoxButtons.OKCancel, 450)

            ' Only an OK stores the "don't show again" choice; cancel returns False and leaves the
            ' setting as it was.
            If chb.ShowDialog() = DialogResult.OK Then
                Settings.Instance.DoNotShowOwnerInfoWillClear = chb.DontShowAgain
                Return True
            Else
                Return False
            End If
        End If
        Return True
    End Function
End Class
End Namespace
