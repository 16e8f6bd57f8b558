' Opens the program's property dialogs for a manager procedure's debtor, arbitration manager,
' procedure and court contact for the Fedresurs message preparation screen, and returns what the
' user confirmed as a JSON string. Each public Open method shows a modal dialog. Only when it
' closes with OK does the method read the resulting data rows, map them into message model objects
' through the private GetDataFromInfo overloads and Get helpers, and serialize them with Json.NET.
' Any exception is logged and, like a cancelled dialog, yields an empty string. Debtor and manager
' mapping branch on the short procedure code from DBCommon, and РД and РИ take the path that uses
' personal name, birth and sex fields.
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
''' Has no instance fields; each call gets its data from BO lookups or from the dialog it opens.
''' </summary>
Public Class PrepareBridge
    Implements IFedresursMessagePrepareBridge

    ''' <summary>
    ''' Shared log4net logger used by every Catch block here, and by OpenCourtContactProps when a
    ''' procedure has no court contact.
    ''' </summary>
    Public Shared Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(PrepareBridge))
    ''' <summary>
    ''' Opens the debtor dialog for the procedure. On OK it returns JSON shaped as {"debtor":
    ''' {...}}, built from the dialog's DebtorRow. On cancel or any exception it returns an empty
    ''' string.
    ''' </summary>
    Public Function OpenDebtorProps(ByVal manProcId As Guid) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            Dim propsForm As New DebtorForm(manProcId)
            ' The row mapped below is the dialog's DebtorRow, read only after the dialog reports
            ' OK, so the JSON reflects what the user confirmed.
            If (propsForm.ShowDialog() = DialogResult.OK) Then
                ' The procedure type is read from the stored procedure row after the dialog
                ' closes. ManagerProcedure(0) throws if no row exists for manProcId, and the Catch
                ' turns that into a logged error and an empty result.
                Dim procId As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).procedure_id, Nothing)
                ' GetDataFromInfo switches on this short code, such as РД, РИ, Н or КП; an
                ' unrecognised code falls to its Case Else branches.
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(procId)
                Dim data = New With {.debtor = GetDataFromInfo(propsForm.DebtorRow, procedureTypeLocal)}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        ' Reached on cancel, on any other dialog result, and after a logged exception.
        Return String.Empty
    End Function
    ''' <summary>
    ''' Same flow as the one-argument overload, except that the dialog is constructed with tabName.
    ''' The steps are repeated rather than shared, so a change to one overload's mapping needs the
    ''' same change in the other.
    ''' </summary>
    Public Function OpenDebtorProps(ByVal manProcId As Guid, ByVal tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
        Try
            Dim propsForm As New DebtorForm(manProcId, tabName)
            If (propsForm.ShowDialog() = DialogResult.OK) Then
                Dim procId As DBCommon.ManagerProcedureType = DBCommon.GetProcedureType(BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).procedure_id, Nothing)
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(procId)
                Dim data = New With {.debtor = GetDataFromInfo(propsForm.DebtorRow, procedureTypeLocal)}
                Return JsonConvert.SerializeObject(data)
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Maps a debtor row into the Debtor message model. Each nullable column is checked before
    ''' reading, because typed DataRow getters throw on DBNull, and fields that are not set keep the
    ''' Debtor defaults. The procedure code picks between two paths: РД and РИ use name parts, birth
    ''' data, previous names and sex, while other codes use the name column.
    ''' </summary>
    Private Function GetDataFromInfo(ByVal debtorRow As DeptorDS.DeptorRow, ByVal procedureType As String) As Debtor
        Dim debtorInfo As New Debtor()
        ' The declension info is computed for every procedure type, but it is read only in the РД
        ' branch below.
        Dim debtorFio As OBVEVO.Domain.Declension.DeclensionFIOInfo = BO.DebtorDeclension.GetNameDeclension(debtorRow, Nothing, Nothing)

        If (Not debtorRow.IsogrnNull) Then debtorInfo.Ogrn = debtorRow.ogrn
        If (Not debtorRow.IsinnNull) Then debtorInfo.Inn = debtorRow.inn
        If (Not debtorRow.IssnilsNull) Then debtorInfo.Snils = debtorRow.snils

        ' Address parts start as empty strings so the emptiness test and GetFullAddress never
        ' receive nulls.
        Dim post_index As String = String.Empty
        Dim region1 As String = String.Empty
        Dim city As String = String.Empty
        Dim a_address As String = String.Empty
        If (Not debtorRow.Ispost_indexNull) Then post_index = debtorRow.post_index
        If (Not debtorRow.Isregion1Null) Then region1 = debtorRow.region1
        If (Not debtorRow.IscityNull) Then city = debtorRow.city
        If (Not debtorRow.Isa_addressNull) Then a_address = debtorRow.a_address
        Select Case procedureType
            Case "РД", "РИ"
                ' All four parts must be empty to use the fallback. Example: index, region1, city
                ' and a_address all null with region2 set gives Address = region2 and
                ' IsAddressFact = True. If only city is set, Address comes from GetFullAddress and
                ' IsAddressFact is False.
                If String.IsNullOrEmpty(post_index) And String.IsNullOrEmpty(region1) And String.IsNullOrEmpty(city) And String.IsNullOrEmpty(a_address) Then
                    If (debtorRow.Isregion2Null) Then
                        debtorInfo.Address = String.Empty
                    Else
                        debtorInfo.Address = debtorRow.region2
                    End If
                    debtorInfo.IsAddressFact = True
                Else
                    debtorInfo.Address = StringUtils.GetFullAddress(post_index, region1, city, a_address)
                    debtorInfo.IsAddressFact = False
                End If
            ' For codes other than РД and РИ, IsAddressFact is left unset.
            Case Else
                debtorInfo.Address = StringUtils.GetFullAddress(post_index, region1, city, a_address)
        End Select

        Select Case procedureType
            Case "РД", "РИ"
                Dim final_lastname As String = String.Empty
                Dim final_firstname As String = String.Empty
                Dim final_middlename As String = String.Empty
                If (Not debtorRow.Islast_nameNull) Then final_lastname = debtorRow.last_name
                If (Not debtorRow.Isfirst_nameNull) Then final_firstname = debtorRow.first_name
                If (Not debtorRow.Ismiddle_nameNull) Then final_middlename = debtorRow.middle_name
                ' FullName takes first, middle and last name in that order, although the row
                ' fields are read last name first; missing parts are passed as empty strings.
                debtorInfo.Title = StringUtils.FullName(final_firstname, final_middlename, final_lastname)
            Case Else
                debtorInfo.Title = String.Empty
        End Select
        ' TitleRodPadezh depends on the code. РД declines the name to the genitive through the
        ' declension info, РИ copies Title unchanged, and other codes derive both fields from the
        ' name column. In the РД and РИ branches, an empty Title gives an empty TitleRodPadezh.
        Select Case procedureType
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
                    debtorInfo.TitleRodPadezh = debtorInfo.Title
                End If
            Case Else
                ' For other codes the Title set in the previous block is overwritten: Title and
                ' TitleRodPadezh both get the genitive of the name column, or empty strings when
                ' it is null.
                If (debtorRow.IsnameNull) Then
                    debtorInfo.Title = String.Empty
                    debtorInfo.TitleRodPadezh = String.Empty
                Else
                    debtorInfo.Title = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debtorRow.name, OBVEVO.Domain.Declension.Padezh.Genitive)
                    debtorInfo.TitleRodPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(debtorRow.name, OBVEVO.Domain.Declension.Padezh.Genitive)

                End If
        End Select

        ' PreviousNames defaults to empty. It is replaced only for РД and РИ, and only when the
        ' previous-names list is non-empty and the formulation built from it is non-empty too.
        debtorInfo.PreviousNames = String.Empty
        Select Case procedureType
            Case "РД", "РИ"
                If (Not debtorRow.Isprevious_fio_listNull() AndAlso Not String.IsNullOrEmpty(debtorRow.previous_fio_list)) Then
                    Dim fullFormulation As String = BO.Deptor.PreviousFIOFormulation.GetFullFormulation(debtorRow, True)
                    If (Not String.IsNullOrEmpty(fullFormulation)) Then debtorInfo.PreviousNames = fullFormulation
                End If
        End Select

        Select Case procedureType
            Case "РД", "РИ"
                ' ToShortDateString formats with the current culture. For РД and РИ, a null birth
                ' date or place leaves the field at its default instead of setting an empty
                ' string.
                If (Not debtorRow.Isdate_birthNull) Then debtorInfo.BirthDate = debtorRow.date_birth.ToShortDateString()
                If (Not debtorRow.Isplace_birthNull) Then debtorInfo.BirthPlace = debtorRow.place_birth
            Case Else
                debtorInfo.BirthDate = String.Empty
                debtorInfo.BirthPlace = String.Empty
        End Select

        ' Н and КП get a fixed sentence, and РД and РИ get a gendered phrase ending in a space.
        ' Any other code leaves ProcBeginText unset.
        Select Case procedureType
            Case "Н", "КП"
                debtorInfo.ProcBeginText = "признано несостоятельным (банкротом), открыто конкурсное производство."
            Case "РД", "РИ"
                debtorInfo.ProcBeginText = "признан несостоятельным "
                ' A sex value of False selects the feminine wording; True keeps the masculine
                ' wording set on the line above.
                If Not debtorRow.sex Then debtorInfo.ProcBeginText = "признана несостоятельной "
        End Select

        Return debtorInfo
    End Function
    ''' <summary>
    ''' Opens the arbitration manager dialog for the manager assigned to the procedure. On OK it
    ''' returns JSON with two objects, manager and managerSRO, both mapped from the dialog's
    ''' ManagerPropsRow. The procedure row is loaded before the dialog and supplies the procedure
    ''' code and the settings-driven contact text.
    ''' </summary>
    Public Function OpenManagerProps(ByVal manProcId As Guid) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            Dim manPropsRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Dim managerId As Guid = manPropsRow.manager_id
            ' This overload passes False as the second constructor argument, where the other
            ' overload passes a tab name.
            Dim ManagerPropsForm = New FormManagerProps(managerId, False)
            If (ManagerPropsForm.ShowDialog() = DialogResult.OK) Then
                Dim procedureTypeLocal As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manPropsRow.procedure_id, Nothing))
                ' The GetDataFromInfo overload is chosen by argument count and types: with the
                ' procedure row it yields the Manager, without it the ManagerSRO.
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
    ''' <summary>
    ''' Same as the one-argument overload, except that the dialog opens on tabName and may show an
    ''' e-mail warning first.
    ''' </summary>
    Public Function OpenManagerProps(ByVal manProcId As Guid, ByVal tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
        Try
            Dim manPropsRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            Dim managerId As Guid = manPropsRow.manager_id
            Dim ManagerPropsForm = New FormManagerProps(managerId, tabName)
            ' The warning is enabled only when the procedure row carries its own non-empty manager
            ' e-mail. Its text says that messages show the e-mail from the procedure properties,
            ' and BuildAdditionalInfo does pass procRow to the e-mail helper along with the
            ' manager row.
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
    ''' <summary>
    ''' Maps a manager row into the Manager model: full name, INN, formatted SNILS, a role phrase
    ''' chosen by procedure code and sex, a postal address, and the settings-driven contact line.
    ''' </summary>
    Private Function GetDataFromInfo(ByVal managerRow As ManagerDS.ManagerRow, ByVal procRow As ManagerProcedureDS.ManagerProcedureRow, ByVal procedureType As String) As Manager
        Dim managerInfo As New Manager()
        Dim final_lastname As String = String.Empty
        Dim final_firstname As String = String.Empty
        Dim final_middlename As String = String.Empty
        If (Not managerRow.IslastnameNull) Then final_lastname = managerRow.lastname
        If (Not managerRow.IsfirstnameNull) Then final_firstname = managerRow.firstname
        If (Not managerRow.IsmiddlenameNull) Then final_middlename = managerRow.middlename
        managerInfo.FullName = StringUtils.FullName(final_firstname, final_middlename, final_lastname)
        If (Not managerRow.IsinnNull) Then managerInfo.Inn = managerRow.inn

        ' A null SNILS gives an empty string; otherwise the value goes through FormatSnils.
        managerInfo.Snils = If(managerRow.IssnilsNull, String.Empty, StringUtils.FormatSnils(managerRow.snils))

        ' Н and ВУ map to the interim manager wording, and КП and ОД to the competition manager
        ' wording. РД and РИ map to the financial manager wording, and any other code falls back
        ' to the competition manager wording.
        Select Case procedureType
            Case "Н", "ВУ"
                managerInfo.Role = "Временным управляющим утвержден"
            Case "КП", "ОД"
                managerInfo.Role = "Конкурсным управляющим утвержден"
            Case "РД", "РИ"
                managerInfo.Role = "Финансовым управляющим утвержден"
            Case Else
                managerInfo.Role = "Конкурсным управляющим утвержден"
        End Select
        ' The participle is completed according to sex and always ends with a space. Example: РД
        ' with sex False gives "Финансовым управляющим утверждена ", and with sex True gives
        ' "Финансовым управляющим утвержден ".
        If (Not managerRow.sex) Then
            managerInfo.Role &= "а "
        Else
            managerInfo.Role &= " "
        End If
        ' A stored c_address takes precedence. Only when it is null is the address assembled from
        ' the a_index, a_region, a_city and a_address columns.
        If (managerRow.Isc_addressNull) Then
            managerInfo.PostAddress = StringUtils.GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
        Else
            managerInfo.PostAddress = managerRow.c_address
        End If
        managerInfo.AdditionalInfoBySettings = BuildAdditionalInfo(procRow, managerRow)
        Return managerInfo
    End Function

    ''' <summary>
    ''' Shared, so it can be called without a bridge instance. It reads the message settings for the
    ''' procedure, or the defaults, and appends each enabled text through AppendWithComma in a fixed
    ''' order: telephone, fax, mobile phone, e-mail. With every flag off the result is an empty
    ''' string.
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
            sb.AppendWithComma(Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, procRow))
        End If
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Maps the SRO data held on the manager row into ManagerSRO; INN, OGRN and address become
    ''' empty strings when null.
    ''' </summary>
    Private Function GetDataFromInfo(ByVal managerRow As ManagerDS.ManagerRow, ByVal procedureType As String) As ManagerSRO
        Dim sro As New ManagerSRO()
        If (Not managerRow.IsshortsroNull) Then
            ' When the short SRO name is present, it is declined to the genitive directly;
            ' otherwise the memberof column goes to GetSroNameToPadezh. Both are read through the
            ' untyped DataRow indexer and ToString, so a DBNull memberof would give an empty
            ' string rather than an exception.
            sro.Title = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(DirectCast(managerRow, System.Data.DataRow)("shortsro").ToString(), OBVEVO.Domain.Declension.Padezh.Genitive)
        Else
            sro.Title = BO.ManagerBO.GetSroNameToPadezh(DirectCast(managerRow, System.Data.DataRow)("memberof").ToString(), OBVEVO.Domain.Declension.Padezh.Genitive)
        End If
        If (Not managerRow.Issro_innNull) Then
            sro.Inn = managerRow.sro_inn
        Else
            sro.Inn = String.Empty
        End If
        If (Not managerRow.Issro_ogrnNull) Then
            sro.Ogrn = managerRow.sro_ogrn
        Else
            sro.Ogrn = String.Empty
        End If
        If (Not managerRow.Issro_addressNull) Then
            sro.Address = managerRow.sro_address
        Else
            sro.Address = String.Empty
        End If
        Return sro
    End Function
    ''' <summary>
    ''' Opens the procedure properties dialog with a flag marking that it was opened from the
    ''' message preparation screen. On OK it builds a MessageData from the row the dialog returns.
    ''' Each section comes from its own helper reading that same row, and GetCourt also loads the
    ''' court contact from the database.
    ''' </summary>
    Public Function OpenManagerProcedureProps(ByVal manProcId As Guid, ByVal tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProcedureProps
        Try
            Dim controllerCreditorClaim As New ManagerProcedureForm.SettingFlagsState()
            controllerCreditorClaim.AddSettingFlag(ManagerProcedureForm.FormOpenFlags.OpenFromFormFedresursMessagePrepare)
            Dim ManagerPropsForm = New ManagerProcedureForm(manProcId, tabName, controllerCreditorClaim)
            If (ManagerPropsForm.ShowDialog() = DialogResult.OK) Then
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

                ' Unlike the debtor and manager methods, the result is the MessageData object
                ' itself rather than an anonymous wrapper, so its property names sit at the top
                ' level of the JSON.
                Return JsonConvert.SerializeObject(data)

            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы свойств процедуры: {0}", ex)
        End Try
        Return String.Empty
    End Function
    ''' <summary>
    ''' Opens the court contact dialog for the contact linked to the procedure and, on OK, returns
    ''' JSON shaped as {"court": {...}}. If the procedure has no contact_id, the method logs an
    ''' error and returns an empty string without opening any dialog.
    ''' </summary>
    Public Function OpenCourtContactProps(ByVal manProcId As Guid, ByVal tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenCourtContactProps
        Try
            Dim procRow As ManagerProcedureDS.ManagerProcedureRow = BO.ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
            If (procRow.Iscontact_idNull) Then
                Logger.ErrorFormat("Не указан идентификатор контрагента суда в процедуре, идентификатор: {0}", manProcId)
                Return String.Empty
            Else
                Dim cp As New ContactEditForm(procRow.contact_id, tabName)
                If (cp.ShowDialog() = DialogResult.OK) Then
                    ' After the dialog closes, GetCourt reloads the contact by id from the
                    ' database instead of reading a row from the form. procRow itself was loaded
                    ' before the dialog.
                    Dim data = New With {.court = GetCourt(procRow)}
                    Return JsonConvert.SerializeObject(data)
                End If
            End If
        Catch ex As Exception
            Logger.ErrorFormat("Ошибка при открытии формы контрагента суда: {0}", ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the Message section: the number and publish date come from the procedure row, the
    ''' edited text is empty, the message type is fixed, and IsPublished is computed from whether
    ''' the number is empty.
    ''' </summary>
    Private Function GetDataFromInfo(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Message
        Dim messageInfo As New Message()
        messageInfo.MessageNumber = procedureRow.fedresurs_number
        messageInfo.EditedText = String.Empty
        messageInfo.IsPublished = String.IsNullOrEmpty(messageInfo.MessageNumber)
        ' This type is the same constant for every procedure.
        messageInfo.MessageType = "arbitralDecree"
        If (procedureRow.Isfedresurs_dateNull) Then
            messageInfo.PublishDate = String.Empty
        Else
            ' A null fedresurs_date gives an empty string; otherwise the short date uses the
            ' current culture.
            messageInfo.PublishDate = procedureRow.fedresurs_date.ToShortDateString()
        End If
        Return messageInfo
    End Function
    Private Function GetProcedure(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Procedure
        Dim procedureInfo As New Procedure()
        ' Uses the same code conversion as the Open methods, so the JSON carries the short code,
        ' for example КП.
        procedureInfo.ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureRow.procedure_id, Nothing))
        Return procedureInfo
    End Function

    Private Function GetCourtCaseNumber(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
        Return procedureRow.verdict_def_id
    End Function
    ''' <summary>
    ''' Reads the court contact by the procedure's contact_id and uses its lastname column as the
    ''' court title, both as is and declined to the genitive.
    ''' </summary>
    Private Function GetCourt(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Court
        Dim courtInfo As New Court
        Dim cd As ContactDS.ContactRow = BO.ContactBO.GetById(procedureRow.contact_id, Nothing, Nothing).Contact(0)
        If (Not cd.IslastnameNull) Then
            courtInfo.Title = cd.lastname
            courtInfo.TitleRodPadezh = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(cd.lastname, OBVEVO.Domain.Declension.Padezh.Genitive)
        Else
            courtInfo.Title = String.Empty
            courtInfo.TitleRodPadezh = String.Empty
        End If
        ' The index argument is empty and the WithoutIndex form is requested, so only the region,
        ' city and address-line parts are used.
        courtInfo.AddressWithoutIndex = StringUtils.Address(String.Empty, cd.region1, cd.city, cd.a_address, StringUtils.AddressForm.WithoutIndex)
        Return courtInfo
    End Function
    ''' <summary>
    ''' FoundationType is copied as stored. The document date and resolution date become short date
    ''' strings, or empty strings when null.
    ''' </summary>
    Private Function GetBeginFoundation(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As BeginFoundation
        Dim beginFoundationInfo As New BeginFoundation
        beginFoundationInfo.FoundationType = procedureRow.beginFoundation
        If (procedureRow.Isprocedure_startNull) Then
            beginFoundationInfo.DocDate = String.Empty
        Else
            beginFoundationInfo.DocDate = procedureRow.procedure_start.ToShortDateString()
        End If
        If (procedureRow.Isproc_start_resoluteNull) Then
            beginFoundationInfo.ResoluteDate = String.Empty
        Else
            beginFoundationInfo.ResoluteDate = procedureRow.proc_start_resolute.ToShortDateString()
        End If
        Return beginFoundationInfo
    End Function

    ''' <summary>
    ''' Mirrors GetBeginFoundation, using appointFoundation and the assigned_manager date columns.
    ''' </summary>
    Private Function GetAssignFoundation(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As AssignFoundation
        Dim assignFoundationInfo As New AssignFoundation()
        assignFoundationInfo.FoundationType = procedureRow.appointFoundation
        If (procedureRow.Isassigned_manager_dateNull) Then
            assignFoundationInfo.DocDate = String.Empty
        Else
            assignFoundationInfo.DocDate = procedureRow.assigned_manager_date.ToShortDateString()
        End If
        If (procedureRow.Isassigned_manager_resoluteNull) Then
            assignFoundationInfo.ResoluteDate = String.Empty
        Else
            assignFoundationInfo.ResoluteDate = procedureRow.assigned_manager_resolute.ToShortDateString()
        End If
        Return assignFoundationInfo
    End Function
    ''' <summary>
    ''' Holds only the registry close date, as a short date string or an empty string.
    ''' </summary>
    Private Function GetRegistryClose(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As RegistryClose
        Dim registryCloseInfo As New RegistryClose
        If (Not procedureRow.Isregistryclose_dateNull) Then
            registryCloseInfo.Date = procedureRow.registryclose_date.ToShortDateString()
        Else
            registryCloseInfo.Date = String.Empty
        End If
        Return registryCloseInfo
    End Function

    ''' <summary>
    ''' Date, hours and minutes are filled only when a next session date is stored; otherwise they
    ''' keep the NextSession defaults, while FullText is still computed.
    ''' </summary>
    Private Function GetNextSession(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As NextSession
        Dim nextSessionInfo As New NextSession
        If (Not procedureRow.Isnext_session_dateNull()) Then
            nextSessionInfo.Date = procedureRow.next_session_date.ToShortDateString()
            nextSessionInfo.Hours = procedureRow.next_session_date.Hour.ToString()
            nextSessionInfo.Min = procedureRow.next_session_date.Minute.ToString()
            ' Hour and Minute give unpadded numbers, so single digits get a leading zero. Example:
            ' 9:05 gives Hours "09" and Min "05", while 14:30 stays "14" and "30".
            If nextSessionInfo.Hours.Length = 1 Then
                nextSessionInfo.Hours = "0" & nextSessionInfo.Hours
            End If
            If nextSessionInfo.Min.Length = 1 Then
                nextSessionInfo.Min = "0" & nextSessionInfo.Min
            End If
        End If
        nextSessionInfo.FullText = GetNextSessionText(procedureRow)
        Return nextSessionInfo
    End Function

    ''' <summary>
    ''' Shared. It returns the helper's next hearing text only when the message settings for the
    ''' procedure enable it, and an empty string otherwise.
    ''' </summary>
    Public Shared Function GetNextSessionText(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
        Dim settings As EfrsbMessageSettingsInfo = OBVEVO.Interop.Controllers.EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(procedureRow)
        If (settings.ShowDateNextCourtHearing) Then
            Return Interop.Elrolor.Controller.EfrsbMessageTextHelper.GetNextCourtHearingText(procedureRow, Nothing)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Forwards the statistics section to the main controller. CType throws InvalidCastException if
    ''' the shared controller instance is not a MainController, and since this method has no Catch,
    ''' that exception reaches the caller.
    ''' </summary>
    Public Sub SendDatamartStatistic(section As Interop.Datamart.DMStatisticSections) Implements IFedresursMessagePrepareBridge.SendDatamartStatistic
        Dim controller = CType(OBVEVO.UIBase.AMABaseController.Instance, MainController)
        controller.DoSendStatisticToDatamart(section, Nothing)
    End Sub
End Class
End Namespace
