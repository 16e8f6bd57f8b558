' Implements the host side of the subsidiary-liability bridge. The subsidiary module calls these
' methods to open the host's document, subsidiary-person, court-request and date dialogs, to read
' license and support state, and to start a data exchange. Most dialog methods first load the
' manager procedure row by its id and pick document or action ids from the procedure type. They
' then show a modal form owned by the caller's window. License checks read
' LicenseManager2.CurrentLicense or WorkspaceState, and HasMimelioSubscription also sets the
' LoadControlPersons flag of the exchange settings.
Imports GARTARO.Subsidiary.Forms.Models
Imports Interop.Datamart
Imports OBVEVO.CaseBook
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase

Namespace CreditorClaims
Public Class SubsidiaryBridge : Implements ISubsidiaryBridge

    Private ReadOnly minDate As New DateTime(1900, 1, 1)
    ''' <summary>
    ''' Document id used by OpenSubsidiaryLiabilityStatementByFormActionProps; OpenDocumentForm
    ''' builds the same id in a local variable.
    ''' </summary>
    Public ReadOnly StatementDocumentId As New Guid("{00002961-0000-0000-0000-000000000000}")

    ''' <summary>
    ''' Открытие формы создания документа
    ''' </summary>
    Public Sub OpenDocumentForm(formID As Guid, owner As Form) Implements ISubsidiaryBridge.OpenDocumentForm
        Dim type As Guid
        Dim strStatAction As String = "Исковое заявление КДЛ"
        Dim strStatEvent As String = "Click"
        Dim strStatObject As String = "Исковое заявление КДЛ"

        Dim googleAnalytics As New OBVEVO.Analytics.GoogleAnalytics
        Dim documentId As New Guid("{00002961-0000-0000-0000-000000000000}")

        ' Row 0 is read without a count check, so formID must name an existing manager procedure.
        Dim manProcDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(formID)
        Dim procedure_id As Guid = manProcDS.ManagerProcedure(0).procedure_id
        Dim procedure_parent_id As Guid = Guid.Empty
        If Not manProcDS.ManagerProcedure(0).Isp_parent_idNull Then
            procedure_parent_id = manProcDS.ManagerProcedure(0).p_parent_id
        End If

        ' The action type is picked from the procedure's own type or its parent's type, tested in
        ' this order: competitive proceedings, observation, absent debtor, external management.
        ' The first match wins, and if none matches, type stays Guid.Empty.
        If procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) _
                                Or procedure_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew)) Then
            type = New Guid("{00000537-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) _
                                Or procedure_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)) Then
            type = New Guid("{000003F2-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) _
                                Or procedure_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew)) Then
            type = New Guid("{00000520-0000-0000-0000-000000000000}")
        ElseIf procedure_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) _
                                Or procedure_parent_id.Equals(DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew)) Then
            type = New Guid("{000004C0-0000-0000-0000-000000000000}")
        End If

        Dim stf As New ActionDocumentForm(formID, type, documentId, owner, True, Nothing, Nothing, "")

        ' The analytics event is sent before the dialog opens, so it is recorded even if the user
        ' cancels.
        googleAnalytics.SendAction(strStatAction, strStatEvent, strStatObject)

        stf.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Вызов модального окна выбора субсидиарки
    ''' </summary>
    Public Function OpenOldSubsidiaryForm(manProcId As Guid, subsInfo As SubsidiaryInfo, owner As Form) As SubsidiaryInfo Implements ISubsidiaryBridge.OpenOldSubsidiaryForm
        ' An empty procedure id or a missing subsInfo returns Nothing without showing any form.
        If manProcId = Guid.Empty Then Return Nothing
        If subsInfo Is Nothing Then Return Nothing

        Dim selectedSubsidiary As SubsidiaryInfo = Nothing

        Dim ds As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        ' With no procedure row or no debtor row, no form is shown and Nothing is returned.
        If ds.ManagerProcedure.Count > 0 Then
            Dim deptorDS As DeptorDS = BO.DeptorBO.GetById(ds.ManagerProcedure(0).deptor_id)
            If deptorDS.Deptor.Count > 0 Then 'ищем ФИО арбитра
                Dim deptor As DeptorDS.DeptorRow = deptorDS.Deptor(0)
                ' Null name parts become empty strings, so FullName always gets first, middle and
                ' last name even when some are absent.
                Dim ln As String = String.Empty
                Dim fn As String = String.Empty
                Dim mn As String = String.Empty
                If Not deptor.Ismanager_lastnameNull Then
                    ln = deptor.manager_lastname
                End If
                If Not deptor.Ismanager_firstnameNull Then
                    fn = deptor.manager_firstname
                End If
                If Not deptor.Ismanager_middlenameNull Then
                    mn = deptor.manager_middlename
                End If

                Dim arbFullName As String = StringUtils.FullName(fn, mn, ln)

                ' The form receives the caller's subsInfo object itself. On OK that same instance
                ' is returned, otherwise Nothing.
                Using newSubsidiaryForm As New SubsidiaryPersonsForm(False, arbFullName, False, subsInfo)
                    Dim res As DialogResult = newSubsidiaryForm.ShowDialog(owner)
                    If res = DialogResult.OK Then
                        selectedSubsidiary = subsInfo
                    End If
                End Using
            End If
        End If

        Return selectedSubsidiary
    End Function

    ''' <summary>
    ''' Получение лицензии Auth
    ''' </summary>
    Public Function GetLicenseToken() As String Implements ISubsidiaryBridge.GetLicenseToken
        ' Returns the current license's id as the token; StartLoadControlPersons reads the same
        ' field but falls back to an empty string when there is no license.
        Return LicenseManager2.CurrentLicense.license_id
    End Function

    ''' <summary>
    ''' Проверка активности Поддержки
    ''' </summary>
    Public Function GetSupportIsActive() As Boolean Implements ISubsidiaryBridge.GetSupportIsActive
        WorkspaceState.InitializeLicense()
        ' License state is reloaded on each call. Dates are compared without their time part, so
        ' support ending today still counts as active.
        Return WorkspaceState.MaxSupportDate.Date >= DateTime.Now.Date
    End Function

    ''' <summary>
    ''' Покупка Поддержки
    ''' </summary>
    Public Sub ShowActivateSupportForm() Implements ISubsidiaryBridge.ShowActivateSupportForm
        LicenseManager.OpenDordadorSite()
        ' License state is reloaded after the site call returns, so later checks read the
        ' refreshed values.
        WorkspaceState.InitializeLicense()
    End Sub

    ''' <summary>
    ''' Пробная Текущая версия?
    ''' </summary>
    Public Function GetIsTrial() As Boolean Implements ISubsidiaryBridge.GetIsTrial
        Return Launcher.Host.IsTrial
    End Function

    ''' <summary>
    ''' Открытие Заявки в суд
    ''' </summary>
    Public Sub OpenPacketRequest(manProcId As Guid, owner As Form) Implements ISubsidiaryBridge.OpenPacketRequest
        ' Statistics go to the datamart before the request form opens, so cancelling the form
        ' still records the visit.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SubsidiaryPacketRequest, Nothing)
        Dim requestForm As New PacketRequestForm(manProcId, PartyKind.Subsidiary, Nothing)
        requestForm.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' установить дату вынесения решения.  Вызов, если она нет.
    ''' </summary>
    Public Sub SetProcedureDeclarationDateByDialog(formID As Guid, owner As Form) Implements ISubsidiaryBridge.SetProcedureDeclarationDateByDialog
        Dim dsMP As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(formID)
        ' If the procedure id finds no row, nothing happens.
        If dsMP.ManagerProcedure.Count > 0 Then
            Dim mp = dsMP.ManagerProcedure(0)

            ' The dialog appears only while the declaration date is empty; an existing date is
            ' left untouched.
            If (mp.Isdeclaration_dateNull) Then
                ' запросить дату вынесения решения
                Dim sDate As String = String.Empty
                If (Not mp.Isprocedure_startNull) Then
                    ' The procedure start date, formatted dd.MM.yyyy, prefills the dialog; without
                    ' a start date the field starts empty.
                    sDate = mp.procedure_start.ToString("dd.MM.yyyy")
                End If

                Using dialog As New DeclarationDateDialog(mp.verdict_def_id, sDate, String.Empty, True)
                    If dialog.ShowDialog(owner) = DialogResult.OK Then
                        ' In the enterprise edition the user needs Update rights on the
                        ' procedure's project group. Lacking them shows a warning and returns
                        ' without saving. An exception during the check is swallowed, and the date
                        ' is saved anyway.
                        If (Common.g_IsEnterprise) Then
                            Try
                                Dim CurentProjectGroup As GARTARO.Domain.ProjectGroup = GARTARO.Data.CS.UserPermission.ProjectGroupController.Instance.GetByManProcId(formID)

                                If Not GARTARO.UserPermission.PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser,
                                                                                                 CurentProjectGroup,
                                                                                                 GARTARO.Common.CS.AppCommands.CommonEmployer.Update) Then
                                    Alert.Warning(Nothing, GARTARO.UserPermission.PermissionChecker.NotEnoughAccessLevel)
                                    Return
                                End If
                            Catch ex As Exception
                            End Try
                        End If


                        ' The dialog's text is written as a DateTime column value and then
                        ' persisted through the procedure business object.
                        DBCommon.SetDbValue(mp, "declaration_date", dialog.txtDate.Text, DBCommon.DBTypeEnum.DateTime)

                        BO.ManagerProcedureBO.Update(dsMP, Nothing)
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Проверка лицензии Mimelio
    ''' </summary>
    Public Function HasMimelioSubscription() As Boolean Implements ISubsidiaryBridge.HasMimelioSubscription
        ' No license, an empty end date or an unparseable end date all yield False, and TryParse
        ' uses the current culture. An end date equal to today still counts as an active
        ' subscription.
        If LicenseManager2.CurrentLicense IsNot Nothing AndAlso Not String.IsNullOrEmpty(LicenseManager2.CurrentLicense.mimelio_date_end) Then
            Dim pdate As DateTime = DateTime.MinValue
            If DateTime.TryParse(LicenseManager2.CurrentLicense.mimelio_date_end, pdate) Then
                Return pdate.Date >= DateTime.Now.Date
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Загрузка между этой версией АМА и Case Book лиц, контролирующих  должника
    ''' </summary>
    Public Sub StartLoadControlPersons(formID As Guid, owner As IWin32Window) Implements ISubsidiaryBridge.StartLoadControlPersons
        ' Without a current license the exchange token stays an empty string.
        Dim licToken As String = String.Empty
        If LicenseManager2.CurrentLicense IsNot Nothing Then
            licToken = LicenseManager2.CurrentLicense.license_id
        End If

        Dim tfp As New List(Of OBVEVO.DataExchange.DataTransferProcedureInfoShort)
        ' A single procedure entry with every sending option off, so the exchange concerns only
        ' this procedure.
        Dim res As New OBVEVO.DataExchange.DataTransferProcedureInfoShort
        res.AllowCTB = False
        res.AllowSendKmToDatamart = False
        res.AllowSendRegistryToDatamart = False
        res.AllowSendReportToDatamart = False
        res.AllowSendRttToDatamart = False
        res.IsDeptorPayer = False
        res.ManProcID = formID
        res.SendKmForBidding = False
        tfp.Add(res)

        Dim s As New OBVEVO.DataExchange.DataTransferSettings()
        s.Procedures = tfp
        s.AMAVersion = Settings.Instance.PRODUCT_VERSION_FULL.ToString()
        s.ManagerId = WorkspaceState.CurrentManagerId
        s.UserId = WorkspaceState.CurrentUser.Id
        ' All other exchange features are switched off here, so loading control persons is the
        ' only work the exchange is asked to do.
        s.SaveCourtDocs = False
        s.GetCourtDates = False
        s.AddElrolorOutcomes = False
        s.DownloadEfrsbMessage = False
        s.AutomationEfrsbMessageInManagerProcedureProps = False
        s.AutomationEfrsbMessageInMeetingProps = False
        s.ShouldSyncWithGoogleCalendar = False
        s.ShouldSaveClaims = False
        s.SkipClaimsWithoutContactData = False
        s.DeleteContentAfterSync = False
        s.ContentSyncPath = Nothing
        s.Procedures = tfp
        s.Token = licToken
        s.ContractNumber = LicenseManager2.DefaultContractNumber
        s.ProductEdition = WorkspaceState.ProductEdition
        s.SendKmForBidding = False
        s.IsSendDebtorsDebt = False
        ' LoadControlPersons is true only while the subscription end date parses and is today or
        ' later.
        s.LoadControlPersons = HasMimelioSubscription()

        ' Подсказку при запуске кейсбук
        Dim needShowTooltip As Boolean = True ' Always


        Dim df As New OBVEVO.DataExchange.DataTransferForm.DataTransferForm(s, needShowTooltip)

        ' The exchange runs in a modal form owned by the caller's window.
        df.ShowDialog(owner)
    End Sub

    ''' <summary>
    ''' Статистика
    ''' </summary>
    Public Sub SendDatamartStatistic(StatisticSection As DMStatisticSections) Implements ISubsidiaryBridge.SendDatamartStatistic
        ' Forwards the given section to the main controller's datamart statistics with no extra
        ' data.
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(StatisticSection, Nothing)
    End Sub

    ''' <summary>
    ''' Получить справочник Регионов
    ''' </summary>
    Public Function GetRegions() As Dictionary(Of String, String) Implements ISubsidiaryBridge.GetRegions
        Return RegionAddressDictionary.AllAddressRegionDictionary
    End Function

    ''' <summary>
    ''' Получение пути папки Хранилища файлов
    ''' </summary>
    Public Function GetFSManProcDir(manProcId As Guid) As String Implements ISubsidiaryBridge.GetFSManProcDir
        Return BO.FileStorageBO.GetFolderByManProcId(manProcId, Nothing)
    End Function

    ''' <summary>
    ''' Формируем заявку о субсидиарной ответственности
    ''' </summary>
    Public Sub GenerateSubsidiaryLiabilityStatement(createdFormGuid As System.Guid, prosecution As GARTARO.Subsidiary.Data.ProsecutionFull, isTrustMngr As Boolean, owner As IWin32Window) Implements ISubsidiaryBridge.GenerateSubsidiaryLiabilityStatement

        ' Generation is delegated to ControlDocumentBuilder with the caller's arguments passed on
        ' unchanged.
        Dim slReportGenerator As New ControlDocumentBuilder()
        slReportGenerator.GenerateControlDocument(createdFormGuid, prosecution, isTrustMngr, owner)
    End Sub

    ''' <summary>
    ''' Открытие формы документа
    ''' Открывается из недвижимости для формирования заявления в привлечении к субсидиарной ответственности
    ''' </summary>
    ''' <param name="manProcId">ИД процедуры</param> 
    ''' <param name="owner">Родительская форма</param>
    ''' <remarks></remarks>
    Public Sub OpenSubsidiaryLiabilityStatementByFormActionProps(manProcId As Guid, owner As Form) Implements ISubsidiaryBridge.OpenSubsidiaryLiabilityStatementByFormActionProps

        ' Определяемся с документом
        Dim docId As Guid = StatementDocumentId ' заявление о привлечении к субсидиарной ответственности

        Dim eventId As Guid

        Dim manProcDS As ManagerProcedureDS = BO.ManagerProcedureBO.GetByManProcId(manProcId)
        ' Unlike OpenDocumentForm, this method checks for a missing procedure row and warns the
        ' user.
        If manProcDS.ManagerProcedure.Count = 0 Then
            Alert.Warning(owner, "Заданная процедура не найдена.")
            Return
        End If

        ' The procedure id is turned into its type and back into DBCommon's id for that type, so
        ' the action lookup below matches on the type's id.
        Dim procType As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(manProcDS.ManagerProcedure(0).procedure_id, Nothing)
        Dim procId As Guid = DBCommon.GetGuid(procType)

        ' Among the action-document rows for the statement document, the first whose procedure_id
        ' equals that id supplies the action. With no match a warning is shown and the form is not
        ' opened.
        Dim actionDSR = BO.ActionDocumentBO.GetByDocumentId(docId, Nothing).ActionDocument.FirstOrDefault(Function(ad) ad.procedure_id = procId) ' мероприятия, связнные с этим доком
        If (actionDSR Is Nothing) Then
            Alert.Warning(owner, "Мероприятие соответствующее документу ""Заявление о привлечении к субсидиарной ответственности"" не найдено.")
            Return
        End If
        eventId = actionDSR.action_id


        ' Инициализируем форму с этим документом...
        Dim docForm As New ActionDocumentForm(manProcId, eventId, docId, owner, True, Nothing, Nothing, "")


        docForm.ShowDialog(owner)

    End Sub
End Class
End Namespace
