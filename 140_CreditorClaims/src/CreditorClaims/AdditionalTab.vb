' Serves the "additional" tab of the procedure properties form: it turns fields of the current
' procedure row (ManProc) and its linked contacts into one JSON object, and it opens the dialogs
' that edit parts of that row. The tab's caller gets results as strings (JSON, a plain number or
' an empty string) and passes JSON back in. Dialog results are written back into ManProc columns
' such as info_about_deposit and registry_report_data, and this class never saves them itself.
' Deleting the procedure, recreating actions and marking the tab as ready are passed on to the
' Parent form.
Imports System.Runtime.InteropServices
Imports GARTARO.Data.CS.CustomMessageBox
Imports GARTARO.Data.CS.FA.Controllers
Imports GARTARO.Data.CS.ManagerProcedure.OwnerInfo
Imports App.ContractValidation
Imports Interop.Datamart
Imports log4net
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.FA
Imports OBVEVO.Domain.ManagerProcedure
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.Domain.Search
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports OBVEVO.WebForms.Model

Namespace CreditorClaims

    ''' <summary>
    ''' The class is COM-visible, so its public string-in/string-out members can be called through
    ''' COM interop. It reads and writes the ManProc row and uses the Parent form that it gets from
    ''' ManagerProcedureTabBase.
    ''' </summary>
    <ComVisible(True)>
    Public Class AdditionalTab
        Inherits ManagerProcedureTabBase
        Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab)

        Shared l As ILog = LogManager.GetLogger(GetType(AdditionalTab))

        Dim m_init As Boolean = False

        Public Sub New(form As Form, row As ManagerProcedureDS.ManagerProcedureRow, deptor As DeptorDS.DeptorRow, manager As ManagerDS.ManagerRow)
            MyBase.New(form, row, deptor, manager)
        End Sub

        Public Function GetTabName() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetTabName
            Return "additional"
        End Function

        ''' <summary>
        ''' Builds the whole tab model in one pass. Inner failures are logged and only leave their
        ''' part of the model partly filled. A failure outside them makes the method return "{}"
        ''' instead of throwing.
        ''' </summary>
        Public Function GetContentForTab() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetContentForTab
            Dim result As String
            Try


                Dim isDebug = False

                ' IsEnterprise is turned into a string and back into a Boolean with CBool, which
                ' accepts "True"/"False". Dates go through GetShortDateString and text through
                ' GetStringValue, both keyed by column name.
                Dim tabData = New ManProcAdditionalTab With {
                    .IsEnterprise = CBool(IsEnterprise.ToString),
                    .IsDebug = isDebug,
                    .CreditorRegistryCloseDate = GetShortDateString(ManProc, "registryclose_date"),
                    .InventoryInfo = GetStringValue(ManProc, "inventory_data"),
                    .EstimateInfo = GetStringValue(ManProc, "estimate_data"),
                    .ManagerFee = GetStringValue(ManProc, "managerfee"),
                    .ManagerFeeDate = GetShortDateString(ManProc, "managerfee_date"),
                    .MaskMailOut = GetStringValue(ManProc, "mask_mail_out"),
                    .MaskMailIn = GetStringValue(ManProc, "mask_mail_in"),
                    .InsuranceCompanyAdditional = GetStringValue(ManProc, "ensurence_dop_name"),
                    .InsuranceDateNumberAdditional = GetStringValue(ManProc, "ensurence_dop_number"),
                    .NewsPaperPublishDate = GetShortDateString(ManProc, "publication_date"),
                    .ShowPrepareDataForPreviewButton = Settings.Instance.ShowPrepareDataForPreviewButton
                }
                ' Only the TransferredToDeposit amount from the stored deposit JSON reaches the
                ' tab. With no JSON the field is an empty string, not "0".
                If String.IsNullOrEmpty(ManProc.info_about_deposit) Then
                    tabData.Deposit = String.Empty
                Else
                    Dim info = JsonConvert.DeserializeObject(Of InfoAboutDeposit)(ManProc.info_about_deposit)
                    tabData.Deposit = info.TransferredToDeposit.ToString
                End If
                tabData.ProcedureType.Title = ManProc.p_readablename
                tabData.ProcedureType.ShortTitle = ManProc.p_shortname
                ' ContactType "0" is how the model marks that no registry holder is set. When a
                ' holder is set, the title prefers the contact's short name and falls back to the
                ' full name.
                If ManProc.Isowner_contact_idNull Then
                    tabData.CreditorRegistryHolder.ContactType = "0"
                Else
                    Try
                        tabData.CreditorRegistryHolder.ContactId = ManProc.owner_contact_id
                        Dim contact = ContactBO.GetById(ManProc.owner_contact_id, Nothing).Contact.FirstOrDefault
                        tabData.CreditorRegistryHolder.Title = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)
                        ' The holder's extra details are deserialized only when owner_info is both
                        ' non-null and non-empty. Any exception here is logged, and the holder
                        ' keeps whatever was already filled in, such as ContactId.
                        If Not ManProc.Isowner_infoNull() AndAlso Not String.IsNullOrEmpty(ManProc.owner_info) Then
                            tabData.CreditorRegistryHolder.RegistryOwner = JsonConvert.DeserializeObject(Of RegistryOwner)(ManProc.owner_info)
                        End If
                    Catch ex As Exception
                        l.ErrorFormat("Ошибка при получении записи о реестродержателе: {0}", ex)
                    End Try
                End If

                ' Defaults are set before the lookup, so a missing id, an empty result set or an
                ' exception still leaves a blank Rosreestr entry (Guid.Empty, "").
                tabData.Rosreestr.ContactId = Guid.Empty
                tabData.Rosreestr.Title = String.Empty
                If ManProc.Isrosreestr_idNull Then
                    tabData.Rosreestr.ContactType = "0"
                Else
                    Try
                        Dim rosreestrDs = ContactBO.GetById(ManProc.rosreestr_id, Nothing)
                        If rosreestrDs.Contact.Count > 0 Then
                            Dim rosreestrContact = rosreestrDs.Contact.FirstOrDefault
                            If Not IsNothing(rosreestrContact) Then
                                tabData.Rosreestr.ContactId = ManProc.rosreestr_id
                                tabData.Rosreestr.Title = IIf(String.IsNullOrEmpty(rosreestrContact.shortname), rosreestrContact.ContactFullName, rosreestrContact.shortname)
                            End If
                        End If
                    Catch ex As Exception
                        l.ErrorFormat("Ошибка при получении записи о Росреестре: {0}", ex)
                    End Try
                End If

                result = JsonConvert.SerializeObject(tabData)
            Catch ex As Exception
                l.ErrorFormat("Ошибка при подготовке данных для формы 'Свойства процедуры', вкладка 'Общая информация': {0}", ex)
                result = "{}"
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Opens the lookup as a modal background form tagged with a fresh GUID and returns that
        ''' same GUID as text. This lets the caller match the lookup's later result to this request.
        ''' </summary>
        Public Function OpenCreditorRegistryHolderLookup() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenCreditorRegistryHolderLookup
            Dim dlgID = Guid.NewGuid()
            Dim args As New BwFormArgs(dlgID, "OpenCreditorRegistryHolderLookup", String.Empty, String.Empty)
            Parent.OpenModalBackgroundForm(args)
            Return dlgID.ToString()
        End Function

        Public Function FindRosReestr(name As String) As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).FindRosReestr
            ' Non-person contacts matching the name are returned as a JSON array of {ContactId,
            ' Title, ShortName}, where Title takes the contact's lastname column. No match gives
            ' "[]".
            Dim contactDs = ContactBO.FindContactByNameAndNotPerson(name, 5)
            Dim res As New List(Of Object)
            For Each item In contactDs.Contact
                res.Add(New ManProcContact With {
                        .ContactId = item.contact_id,
                        .Title = item.lastname,
                        .ShortName = item.shortname
                        })
            Next
            Return JsonConvert.SerializeObject(res)
        End Function

        Public Sub DeleteProcedure() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).DeleteProcedure
            Parent.DeleteProcedure()
        End Sub

        Public Sub RecreateActions() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).RecreateActions
            Parent.ReCreateActions()
        End Sub

        Public Sub TabReady() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).TabReady
            Parent.SetTabReady("additional")
        End Sub

        Public Sub OpenNumberingInstructions() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenNumberingInstructions
            Process.Start("https://help.example/ama.php?id=9")
        End Sub

        Public Function OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenInfoAboutTheAnalysisOfTheFinancialStatusOfDebtor
            ' Loads the saved analysis for this procedure, or a default model when none is saved.
            ' The form is opened against the parent procedure id resolved from procedure_id, and
            ' that form handles saving to the database.
            Dim model As InfoAboutTheAnalysisOfTheFinancialStatusOfDebtorModel = InfoAboutTheFAConditionController.GetInfoByManProcOrDefault(ManProc.manproc_id)
            Dim procId = ManagerProcedureBO.DefineParentId(ManProc.procedure_id)
            Dim modelResult = InfoAboutTheFAConditionController.OpenFormWithSavingInDB(ManProc.manproc_id, procId, model, Parent)
            ' A Nothing result from the form becomes an empty string, and anything else becomes
            ' its JSON.
            If modelResult IsNot Nothing Then
                Return JsonConvert.SerializeObject(modelResult)
            Else
                Return String.Empty
            End If
        End Function

        Public Function OpenInfoAboutDeposit() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenInfoAboutDeposit
            ' With no stored deposit JSON, the dialog starts from a new object with
            ' TransferInFavorOfAU set to True.
            Dim ctl As New InfoAboutDeposit
            If Not String.IsNullOrEmpty(ManProc.info_about_deposit) Then
                ctl = JsonConvert.DeserializeObject(Of InfoAboutDeposit)(ManProc.info_about_deposit)
            Else
                ctl.TransferInFavorOfAU = True
            End If

            ' The statistics record is sent every time the dialog is opened, before it is shown,
            ' whatever the user then chooses.
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenInvoiceFromDepositManagementForm, Nothing)
            Using frmDeposit As New DepositInfoForm(ctl, ManProc.manproc_id, ManProc.procedure_id, Parent)
            frmDeposit.ShowDialog()
            ' On OK, the dialog's deposit info replaces info_about_deposit on the row, which is
            ' not saved here, and its amount is returned.
            If frmDeposit.DialogResult = DialogResult.OK Then
                ManProc.info_about_deposit = JsonConvert.SerializeObject(frmDeposit._depositInfo)
                Return frmDeposit._depositInfo.TransferredToDeposit.ToString
            ElseIf frmDeposit.DialogResult = DialogResult.Cancel Then
                If ctl.TransferredToDeposit > 0 Then
                    Return ctl.TransferredToDeposit.ToString
                End If
            End If
            End Using
            Return String.Empty
        End Function

        Public Sub OpenFormFormationRegisterOfCreditorsClaims() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenFormFormationRegisterOfCreditorsClaims
            ' The form gets the current registry_report_data. Only an OK result writes its
            ' RegistryReportJson back to the row, so cancelling keeps the old JSON.
            Using frmCl As New RegistryReportForm(ManProc.manproc_id, ManProc.registry_report_data, ManProc.p_shortname, ManProc)
            If frmCl.ShowDialog = DialogResult.OK Then
                ManProc.registry_report_data = frmCl.RegistryReportJson
            End If
            End Using
        End Sub

        ''' <summary>
        ''' Packs the settings for the company search box into JSON.
        ''' </summary>
        Public Function GetMimelioOptions() As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).GetMimelioOptions
            Dim license_id As String = String.Empty
            Dim enabled = True
            Try
                license_id = LicenseManager2.CurrentLicense.license_id
            Catch ex As Exception
                enabled = False
            End Try

            Dim server As String = Settings.Instance.ALinkAnalytics
            Dim version As String = Settings.Instance.PRODUCT_VERSION_FULL
            ' The ALinkAnalytics server, the license id as auth_token and the full product version
            ' are put into a fixed query string. %QUERY is left in literally, and the options[...]
            ' filters are all left empty.
            Dim url As String = String.Format("{0}/rest/company?auth_token={1}&query=%QUERY&limit=10&offset=0" &
                                    "&ver={2}&options[category]=&options[region]=&options[city]=&options[street]=&options[ogrn]=&options[inn]=" &
                                    "&options[okpo]=&options[bik]=&options[kpp]=&options[court]=&options[phone]=", server, license_id, version)

            ' Support counts as active while MaxSupportDate is today or later, compared against
            ' the current local time.
            Dim isSupportActive = WorkspaceState.MaxSupportDate >= Date.Now

            Return JsonConvert.SerializeObject(New SearchSettings() With {
                                               .SearchUrl = url,
                                               .SupportIsActive = isSupportActive,
                                               .SearchAvailable = enabled,
                                               .Token = license_id,
                                               .Version = version})
        End Function

        Public Sub PrepareDataForPreview() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).PrepareDataForPreview
            ' Both preview exports pass True as the second argument. This one exports the row as a
            ' manager procedure, and PrepareDataForPreviewNew exports it as a personal procedure.
            ManagerReportExporter.ExportManagerProcedure(ManProc, True)
        End Sub

        Public Sub PrepareDataForPreviewNew() Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).PrepareDataForPreviewNew
            ManagerReportExporter.ExportPersonalProcedure(ManProc, True)
        End Sub

        ''' <summary>
        ''' An empty or null input opens the form with no owner (Nothing); otherwise the JSON is
        ''' deserialized first.
        ''' </summary>
        Public Function OpenOwnerInfoForm(ownerInfoJson As String) As String Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).OpenOwnerInfoForm
            Dim owner As RegistryOwner = Nothing
            If Not String.IsNullOrEmpty(ownerInfoJson) Then
                owner = JsonConvert.DeserializeObject(Of RegistryOwner)(ownerInfoJson)
            End If
            Using frmDecl As New FormOwnerInfo(owner)
            Dim dlgResult = frmDecl.ShowDialog(Parent)
            If dlgResult = DialogResult.OK Then
                ' Returns Nothing when OK leaves an empty owner, which lets the caller clear the
                ' details. Otherwise OK returns the edited owner as JSON, and any other result
                ' returns the input JSON unchanged.
                If frmDecl.RegistryOwner.IsEmpty Then
                    Return Nothing
                Else
                    Return JsonConvert.SerializeObject(frmDecl.RegistryOwner)
                End If
            Else
                Return ownerInfoJson
            End If
            End Using
        End Function

        Public Function ShowOwnerInfoWillClear(ownerName As String) As Boolean Implements IManagerProcedurePropsAdditionalTabExternal(Of ManProcAdditionalTab).ShowOwnerInfoWillClear
            ' Asks for confirmation only while the "don't show again" setting is off. The checkbox
            ' state is stored only when the user confirms with OK, and Cancel returns False
            ' without touching the setting.
            If Not Settings.Instance.DoNotShowOwnerInfoWillClear Then
                Using frmW As New FormMessageWithCheckBox("Вы уверены, что хотите сменить реестродержателя?" & vbNewLine & vbNewLine &
                                                        "Сведения о реестродержателе " & ownerName & " будут удалены.", Nothing, MessageBoxIcon.Information,
                                                        MessageBoxButtons.OKCancel, 450)
                Dim frmR = frmW.ShowDialog
                If frmR = DialogResult.OK Then
                    Settings.Instance.DoNotShowOwnerInfoWillClear = frmW.DontShowAgain
                    Return True
                Else
                    Return False
                End If
                End Using
            End If

            ' Reached only when the warning is suppressed, in which case the change is treated as
            ' confirmed.
            Return True
        End Function

    End Class

End Namespace
