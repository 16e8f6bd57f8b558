Imports GARTARO.Data.CS.FedresursMessages
Imports GARTARO.Data.CS.FedresursMessages.Interfaces
Imports GARTARO.Data.CS.FedresursMessages.Model
Imports Interop.Datamart
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Domain.Efrsb

Namespace ManagerProcedureForms

''' <summary>
''' Opens the property dialogs used while preparing a registry message and returns the confirmed
''' data as JSON. Every public Open* method returns String.Empty when the dialog is cancelled or
''' anything throws, so the caller cannot tell a cancel from a failure.
''' </summary>
Public Class PrepareBridge
    Implements IFedresursMessagePrepareBridge

    Public Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(PrepareBridge))
    Public Function OpenDebtorProps(ByVal sonDoc As Guid) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            Dim propsForm As New DebtorForm(sonDoc)
            If (propsForm.ShowDialog() = DialogResult.OK) Then
                ' The procedure type is read from the stored procedure row after the dialog
                ' closes. ManagerProcedure(0) throws if no row exists for sonDoc, and the Catch
                ' turns that into a logged error and an empty result.
                Dim procId As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(BO.ManagerProcedureBO.GetByManProcId(sonDoc).ManagerProcedure(0).procedure_id, Nothing)
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(procId)
                ' The second argument is the short procedure name (such as "РД" or "РИ"), despite
                ' the parameter's name, and every Select Case in the debtor mapping branches on
                ' it.
                Dim data = New With {.debtor = GetDataFromInfo(propsForm.DebtorRow, procedureTypeLocal)}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        Return String.Empty
    End Function
    Public Function OpenDebtorProps(ByVal sonDoc As Guid, ByVal ManagerProcedureListDataTable As String) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            Dim propsForm As New DebtorForm(sonDoc, ManagerProcedureListDataTable)
            If (propsForm.ShowDialog() = DialogResult.OK) Then
                Dim procId As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(BO.ManagerProcedureBO.GetByManProcId(sonDoc).ManagerProcedure(0).procedure_id, Nothing)
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(procId)
                Dim data = New With {.debtor = GetDataFromInfo(propsForm.DebtorRow, procedureTypeLocal)}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        Return String.Empty
    End Function

    Private Function GetDataFromInfo(ByVal assport As DeptorDS.DeptorRow, ByVal ManagerProcedureListDataTable As String) As Debtor
        Dim debtorInfo As New Debtor()
        Dim debtorFio As OBVEVO.Domain.Declension.DeclensionFIOInfo = BO.DebtorDeclension.GetNameDeclension(assport, Nothing, Nothing)

        If (Not assport.IsogrnNull) Then debtorInfo.Ogrn = assport.ogrn
        If (Not assport.IsinnNull) Then debtorInfo.Inn = assport.inn
        If (Not assport.IssnilsNull) Then debtorInfo.Snils = assport.snils

        Dim post_index As String = String.Empty
        Dim region1 As String = String.Empty
        Dim city As String = String.Empty
        Dim a_address As String = String.Empty
        If (Not assport.Ispost_indexNull) Then post_index = assport.post_index
        If (Not assport.Isregion1Null) Then region1 = assport.region1
        If (Not assport.IscityNull) Then city = assport.city
        If (Not assport.Isa_addressNull) Then a_address = assport.a_address
        Select Case ManagerProcedureListDataTable
            Case "РД", "РИ"
                ' The fallback to region2 applies only when all four address parts are empty.
                ' IsAddressFact is True only in that case.
                If String.IsNullOrEmpty(post_index) And String.IsNullOrEmpty(region1) And String.IsNullOrEmpty(city) And String.IsNullOrEmpty(a_address) Then
                    If (assport.Isregion2Null) Then
                        debtorInfo.Address = String.Empty
                    Else
                        debtorInfo.Address = assport.region2
                    End If
                    debtorInfo.IsAddressFact = True
                Else
                    debtorInfo.Address = StringUtils.GetFullAddress(post_index, region1, city, a_address)
                    debtorInfo.IsAddressFact = False
                End If
            ' For other procedure types IsAddressFact is never assigned here and keeps whatever
            ' the Debtor object starts with.
            Case Else
                debtorInfo.Address = StringUtils.GetFullAddress(post_index, region1, city, a_address)
        End Select

        Select Case ManagerProcedureListDataTable
            Case "РД", "РИ"
                Dim final_lastname As String = String.Empty
                Dim final_firstname As String = String.Empty
                Dim final_middlename As String = String.Empty
                If (Not assport.Islast_nameNull) Then final_lastname = assport.last_name
                If (Not assport.Isfirst_nameNull) Then final_firstname = assport.first_name
                If (Not assport.Ismiddle_nameNull) Then final_middlename = assport.middle_name
                debtorInfo.Title = StringUtils.FullName(final_firstname, final_middlename, final_lastname)
            Case Else
                debtorInfo.Title = String.Empty
        End Select
        Select Case ManagerProcedureListDataTable
            Case "РД"
                If (String.IsNullOrEmpty(debtorInfo.Title)) Then
                    debtorInfo.TitleRodPadezh = String.Empty
                Else
                    debtorInfo.TitleRodPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetFullName(debtorFio, OBVEVO.Domain.Declension.Padezh.Genitive)
                End If
            Case "РИ"
                If (String.IsNullOrEmpty(debtorInfo.Title)) Then
                    debtorInfo.TitleRodPadezh = String.Empty
                Else
                    ' For "РИ" the genitive title is the nominative full name unchanged, with no
                    ' declension. Only "РД" declines it.
                    debtorInfo.TitleRodPadezh = debtorInfo.Title
                End If
            Case Else
                If (assport.IsnameNull) Then
                    debtorInfo.Title = String.Empty
                    debtorInfo.TitleRodPadezh = String.Empty
                Else
                    debtorInfo.Title = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(assport.name, OBVEVO.Domain.Declension.Padezh.Genitive)
                    debtorInfo.TitleRodPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(assport.name, OBVEVO.Domain.Declension.Padezh.Genitive)

                End If
        End Select

        debtorInfo.PreviousNames = String.Empty
        Select Case ManagerProcedureListDataTable
            Case "РД", "РИ"
                ' The formulation is built only when a non-empty previous_fio_list exists. An
                ' empty formulation leaves PreviousNames as String.Empty.
                If (Not assport.Isprevious_fio_listNull() AndAlso Not String.IsNullOrEmpty(assport.previous_fio_list)) Then
                    Dim fullFormulation As String = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(assport, True)
                    If (Not String.IsNullOrEmpty(fullFormulation)) Then debtorInfo.PreviousNames = fullFormulation
                End If
        End Select

        Select Case ManagerProcedureListDataTable
            Case "РД", "РИ"
                ' ToShortDateString formats with the current culture, so the JSON date follows the
                ' workstation's regional settings. The same holds for every date in this class.
                If (Not assport.Isdate_birthNull) Then debtorInfo.BirthDate = assport.date_birth.ToShortDateString()
                If (Not assport.Isplace_birthNull) Then debtorInfo.BirthPlace = assport.place_birth
            Case Else
                debtorInfo.BirthDate = String.Empty
                debtorInfo.BirthPlace = String.Empty
        End Select

        Select Case ManagerProcedureListDataTable
            ' Only "Н" and "КП" get an opening text. For any other type ProcBeginText is left
            ' unassigned.
            Case "Н", "КП"
                debtorInfo.ProcBeginText = "признано несостоятельным (банкротом), открыто конкурсное производство."
            Case "РД", "РИ"
                debtorInfo.ProcBeginText = "признан несостоятельным "
                ' sex False selects the feminine wording. Both variants end with a space because
                ' more text follows in the message.
                If Not assport.sex Then debtorInfo.ProcBeginText = "признана несостоятельной "
        End Select

        Return debtorInfo
    End Function
    Public Function OpenManagerProps(ByVal sonDoc As Guid) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            Dim manPropsRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(sonDoc).ManagerProcedure(0)
            Dim managerId As Guid = manPropsRow.manager_id
            Dim ManagerPropsForm = New FormManagerProps(managerId, False)
            If (ManagerPropsForm.ShowDialog() = DialogResult.OK) Then
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manPropsRow.procedure_id, Nothing))
                Dim managerInfo As Manager = GetDataFromInfo(ManagerPropsForm.ManagerPropsRow, manPropsRow, procedureTypeLocal)
                Dim managerSroInfo As ManagerSRO = GetDataFromInfo(ManagerPropsForm.ManagerPropsRow, procedureTypeLocal)
                Dim data = New With {.manager = managerInfo, .managerSRO = managerSroInfo}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
        End Try
        Return String.Empty
    End Function
    Public Function OpenManagerProps(ByVal sonDoc As Guid, ByVal ManagerProcedureListDataTable As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            Dim manPropsRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(sonDoc).ManagerProcedure(0)
            Dim managerId As Guid = manPropsRow.manager_id
            Dim ManagerPropsForm = New FormManagerProps(managerId, ManagerProcedureListDataTable)
            ' The warning is shown only when the procedure has its own e-mail, because the warning
            ' text says messages show the e-mail from the procedure properties rather than from
            ' the manager's card.
            ManagerPropsForm.ShowEmailWarningText = Not manPropsRow.Ismanager_emailNull AndAlso Not String.IsNullOrEmpty(manPropsRow.manager_email)
            If (ManagerPropsForm.ShowEmailWarningText) Then
                ManagerPropsForm.ShowEmailWarning("В сообщениях ЕФРСБ отображается эл. почта из свойств процедуры!")
            End If
            If (ManagerPropsForm.ShowDialog() = DialogResult.OK) Then
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manPropsRow.procedure_id, Nothing))
                Dim managerInfo As Manager = GetDataFromInfo(ManagerPropsForm.ManagerPropsRow, manPropsRow, procedureTypeLocal)
                Dim managerSroInfo As ManagerSRO = GetDataFromInfo(ManagerPropsForm.ManagerPropsRow, procedureTypeLocal)
                Dim data = New With {.manager = managerInfo, .managerSRO = managerSroInfo}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
        End Try
        Return String.Empty
    End Function
    Private Function GetDataFromInfo(ByVal assport As ManagerDS.ManagerRow, ByVal procRow As ManagerProcedureDS.ManagerProcedureRow, ByVal ManagerProcedureListDataTable As String) As Manager
        Dim managerInfo As New Manager()
        Dim final_lastname As String = String.Empty
        Dim final_firstname As String = String.Empty
        Dim final_middlename As String = String.Empty
        If (Not assport.IslastnameNull) Then final_lastname = assport.lastname
        If (Not assport.IsfirstnameNull) Then final_firstname = assport.firstname
        If (Not assport.IsmiddlenameNull) Then final_middlename = assport.middlename
        managerInfo.FullName = StringUtils.FullName(final_firstname, final_middlename, final_lastname)
        If (Not assport.IsinnNull) Then managerInfo.Inn = assport.inn

        managerInfo.Snils = If(assport.IssnilsNull, String.Empty, StringUtils.FormatSnils(assport.snils))

        Select Case ManagerProcedureListDataTable
            Case "Н", "ВУ"
                managerInfo.Role = "Временным управляющим утвержден"
            Case "КП", "ОД"
                managerInfo.Role = "Конкурсным управляющим утвержден"
            Case "РД", "РИ"
                managerInfo.Role = "Финансовым управляющим утвержден"
            ' Unknown procedure types get the same role text as "КП" and "ОД".
            Case Else
                managerInfo.Role = "Конкурсным управляющим утвержден"
        End Select
        ' sex False appends "а ", so "Финансовым управляющим утвержден" becomes "Финансовым
        ' управляющим утверждена ". Otherwise only the trailing space is added.
        If (Not assport.sex) Then
            managerInfo.Role &= "а "
        Else
            managerInfo.Role &= " "
        End If
        ' A non-null c_address replaces the composed postal address entirely.
        If (assport.Isc_addressNull) Then
            managerInfo.PostAddress = StringUtils.GetFullAddress(assport.a_index, assport.a_region, assport.a_city, assport.a_address)
        Else
            managerInfo.PostAddress = assport.c_address
        End If
        managerInfo.AdditionalInfoBySettings = BuildAdditionalInfo(procRow, assport)
        Return managerInfo
    End Function

    ''' <summary>
    ''' Builds the manager's contact line from the procedure's message settings, in a fixed order:
    ''' telephone, fax, mobile, e-mail. The result is empty when all four flags are off.
    ''' </summary>
    Public Shared Function BuildAdditionalInfo(procRow As ManagerProcedureDS.ManagerProcedureRow, managerRow As ManagerDS.ManagerRow) As String
        Dim settings As EfrsbMessageSettingsInfo = OBVEVO.Interop.Controllers.EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(procRow)
        Dim sb As New System.Text.StringBuilder()
        If (settings.ShowTelephoneAU) Then
            sb.AppendWithComma(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow))
        End If
        If (settings.ShowFaxAU) Then
            sb.AppendWithComma(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow))
        End If
        If (settings.ShowMobilePhoneAU) Then
            sb.AppendWithComma(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow))
        End If
        If (settings.ShowEMailAU) Then
            ' The e-mail helper also takes the procedure row, unlike the others, so the
            ' procedure's e-mail can take part.
            sb.AppendWithComma(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, procRow))
        End If
        Return sb.ToString()
    End Function
    Private Function GetDataFromInfo(ByVal assport As ManagerDS.ManagerRow, ByVal ManagerProcedureListDataTable As String) As ManagerSRO
        Dim sro As New ManagerSRO()
        If (Not assport.IsshortsroNull) Then
            ' shortsro is read through the untyped DataRow indexer. When it is null, the SRO name
            ' is built from memberof instead.
            sro.Title = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DirectCast(assport, System.Data.DataRow)("shortsro").ToString(), OBVEVO.Domain.Declension.Padezh.Genitive)
        Else
            sro.Title = BO.ManagerBO.GetSroNameToPadezh(DirectCast(assport, System.Data.DataRow)("memberof").ToString(), OBVEVO.Domain.Declension.Padezh.Genitive)
        End If
        If (Not assport.Issro_innNull) Then
            sro.Inn = assport.sro_inn
        Else
            sro.Inn = String.Empty
        End If
        If (Not assport.Issro_ogrnNull) Then
            sro.Ogrn = assport.sro_ogrn
        Else
            sro.Ogrn = String.Empty
        End If
        If (Not assport.Issro_addressNull) Then
            sro.Address = assport.sro_address
        Else
            sro.Address = String.Empty
        End If
        Return sro
    End Function
    Public Function OpenManagerProcedureProps(ByVal sonDoc As Guid, ByVal ManagerProcedureListDataTable As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProcedureProps
        Try
            ' This flag tells the procedure form that it was opened from message preparation.
            Dim controllerCreditorClaim As New ManagerProcedureForm.SettingFlagsState()
            controllerCreditorClaim.AddSettingFlag(ManagerProcedureForm.FormOpenFlags.OpenFromFormFedresursMessagePrepare)
            Dim ManagerPropsForm = New ManagerProcedureForm(sonDoc, ManagerProcedureListDataTable, controllerCreditorClaim)
            If (ManagerPropsForm.ShowDialog() = DialogResult.OK) Then
                ' The result is mapped from the form's own row, so values edited in the dialog are
                ' used without reloading.
                Dim procRow As ManagerProcedureDS.ManagerProcedureRow = ManagerPropsForm.ManagerProcedurePropsRow
                Dim messageInfo As Message = GetDataFromInfo(procRow)
                Dim procedureInfo As Procedure = GetProcedure(procRow)
                Dim CourtCaseNumber As String = GetCourtCaseNumber(procRow)
                Dim courtInfo As Court = GetCourt(procRow)
                Dim beginFoundationInfo As BeginFoundation = GetBeginFoundation(procRow)
                Dim assignFoundationInfo As AssignFoundation = GetAssignFoundation(procRow)
                Dim registryCloseInfo As RegistryClose = GetRegistryClose(procRow)
                Dim nextSessionInfo As NextSession = GetNextSession(procRow)

                Dim data As New MessageData With {
                    .Message = messageInfo,
                    .Procedure = procedureInfo,
                    .CourtCaseNumber = CourtCaseNumber,
                    .Court = courtInfo,
                    .BeginFoundation = beginFoundationInfo,
                    .AssignFoundation = assignFoundationInfo,
                    .RegistryClose = registryCloseInfo,
                    .NextSession = nextSessionInfo}

                Return JsonConvert.SerializeObject(data)

            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств процедуры: {0}", ex)
        End Try
        Return String.Empty
    End Function
    Public Function OpenCourtContactProps(ByVal sonDoc As Guid, ByVal ManagerProcedureListDataTable As String) As String Implements IFedresursMessagePrepareBridge.OpenCourtContactProps
        Try
            Dim procRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(sonDoc).ManagerProcedure(0)
            ' Without a court contact there is nothing to open. The error is logged and an empty
            ' result is returned, as on cancel.
            If (procRow.Iscontact_idNull) Then
                Logger.ErrorFormat("Не указан идентификатор контрагента суда в процедуре, идентификатор: {0}", sonDoc)
                Return String.Empty
            Else
                Dim cp As New ContactEditForm(procRow.contact_id, ManagerProcedureListDataTable)
                If (cp.ShowDialog() = DialogResult.OK) Then
                    ' The court data is read again by contact_id, not taken from the dialog.
                    Dim data = New With {.court = GetCourt(procRow)}
                    Return JsonConvert.SerializeObject(data)
                End If
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы контрагента суда: {0}", ex)
        End Try
        Return String.Empty
    End Function

    Private Function GetDataFromInfo(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As Message
        Dim messageInfo As New Message()
        messageInfo.MessageNumber = assport.fedresurs_number
        messageInfo.EditedText = String.Empty
        ' Keep this order: MessageNumber must be assigned first, because IsPublished is derived
        ' from it.
        messageInfo.IsPublished = String.IsNullOrEmpty(messageInfo.MessageNumber)
        ' The message type is fixed for every message produced here.
        messageInfo.MessageType = "arbitralDecree"
        If (assport.Isfedresurs_dateNull) Then
            messageInfo.PublishDate = String.Empty
        Else
            messageInfo.PublishDate = assport.fedresurs_date.ToShortDateString()
        End If
        Return messageInfo
    End Function
    Private Function GetProcedure(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As Procedure
        Dim procedureInfo As New Procedure()
        procedureInfo.ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(assport.procedure_id, Nothing))
        Return procedureInfo
    End Function

    Private Function GetCourtCaseNumber(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As String
        Return assport.verdict_def_id
    End Function
    Private Function GetCourt(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As Court
        Dim courtInfo As New Court
        ' Contact(0) throws when no contact exists for contact_id. The callers' Catch then returns
        ' an empty result.
        Dim cd As ContactDS.ContactRow = BO.ContactBO.GetById(assport.contact_id, Nothing, Nothing).Contact(0)
        If (Not cd.IslastnameNull) Then
            courtInfo.Title = cd.lastname
            courtInfo.TitleRodPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(cd.lastname, OBVEVO.Domain.Declension.Padezh.Genitive)
        Else
            courtInfo.Title = String.Empty
            courtInfo.TitleRodPadezh = String.Empty
        End If
        ' Passing String.Empty as the index and the WithoutIndex form yields an address without a
        ' postal code.
        courtInfo.AddressWithoutIndex = StringUtils.Address(String.Empty, cd.region1, cd.city, cd.a_address, StringUtils.AddressForm.WithoutIndex)
        Return courtInfo
    End Function
    Private Function GetBeginFoundation(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As BeginFoundation
        Dim beginFoundationInfo As New BeginFoundation
        beginFoundationInfo.FoundationType = assport.beginFoundation
        If (assport.Isprocedure_startNull) Then
            beginFoundationInfo.DocDate = String.Empty
        Else
            beginFoundationInfo.DocDate = assport.procedure_start.ToShortDateString()
        End If
        If (assport.Isproc_start_resoluteNull) Then
            beginFoundationInfo.ResoluteDate = String.Empty
        Else
            beginFoundationInfo.ResoluteDate = assport.proc_start_resolute.ToShortDateString()
        End If
        Return beginFoundationInfo
    End Function

    Private Function GetAssignFoundation(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As AssignFoundation
        Dim assignFoundationInfo As New AssignFoundation()
        assignFoundationInfo.FoundationType = assport.appointFoundation
        If (assport.Isassigned_manager_dateNull) Then
            assignFoundationInfo.DocDate = String.Empty
        Else
            assignFoundationInfo.DocDate = assport.assigned_manager_date.ToShortDateString()
        End If
        If (assport.Isassigned_manager_resoluteNull) Then
            assignFoundationInfo.ResoluteDate = String.Empty
        Else
            assignFoundationInfo.ResoluteDate = assport.assigned_manager_resolute.ToShortDateString()
        End If
        Return assignFoundationInfo
    End Function
    Private Function GetRegistryClose(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As RegistryClose
        Dim registryCloseInfo As New RegistryClose
        If (Not assport.Isregistryclose_dateNull) Then
            registryCloseInfo.Date = assport.registryclose_date.ToShortDateString()
        Else
            registryCloseInfo.Date = String.Empty
        End If
        Return registryCloseInfo
    End Function

    Private Function GetNextSession(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As NextSession
        Dim nextSessionInfo As New NextSession
        ' With no session date, Date, Hours and Min stay unassigned, but FullText below is still
        ' computed.
        If (Not assport.Isnext_session_dateNull()) Then
            nextSessionInfo.Date = assport.next_session_date.ToShortDateString()
            ' Hour and Minute are zero-padded to two digits below, so 9:05 gives Hours "09" and
            ' Min "05".
            nextSessionInfo.Hours = assport.next_session_date.Hour.ToString()
            nextSessionInfo.Min = assport.next_session_date.Minute.ToString()
            If nextSessionInfo.Hours.Length = 1 Then
                nextSessionInfo.Hours = "0" & nextSessionInfo.Hours
            End If
            If nextSessionInfo.Min.Length = 1 Then
                nextSessionInfo.Min = "0" & nextSessionInfo.Min
            End If
        End If
        ' FullText depends only on the ShowDateNextCourtHearing setting, not on whether a date is
        ' stored.
        nextSessionInfo.FullText = GetNextSessionText(assport)
        Return nextSessionInfo
    End Function

    Public Shared Function GetNextSessionText(ByVal assport As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim settings As EfrsbMessageSettingsInfo = OBVEVO.Interop.Controllers.EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(assport)
        If (settings.ShowDateNextCourtHearing) Then
            Return Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(assport, Nothing)
        End If
        Return String.Empty
    End Function

    Public Sub SendDatamartStatistic(reditorClaim As Interop.Datamart.DMStatisticSections) Implements IFedresursMessagePrepareBridge.SendDatamartStatistic
        ' CType throws InvalidCastException unless the base controller instance is a
        ' MainController. This method has no Try, so the exception reaches the caller.
        Dim controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        controller.DoSendStatisticToDatamart(reditorClaim, Nothing)
    End Sub
End Class
End Namespace
