' Connects a message-preparation component to the desktop property dialogs. Each public Open
' method takes a manager procedure id and shows a modal form for the debtor, the arbitration
' manager, the procedure or the court contact. When the user confirms with OK, the method turns
' the form's data row into model objects and returns them serialized as a JSON string. Cancelling,
' or any exception (which is logged), gives an empty string instead. A short procedure code,
' derived from procedure_id, is passed to the private converters and picks the wording, names and
' addresses for each code. A separate method forwards a statistics section to the application's
' main controller.
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Domain
Imports OBVEVO.Domain.Declension
Imports OBVEVO.Common
Imports OBVEVO.Common.StringUtils
Imports Interop.Datamart
Imports OBVEVO.UIBase
Imports log4net
Imports GARTARO.Data.CS.FedresursMessages.Model
Imports GARTARO.Data.CS.FedresursMessages.Interfaces
Imports GARTARO.NameDeclension.Core

Namespace CreditorClaims

    ''' <summary>
    ''' Holds no state except the shared logger, so the public methods can be called independently
    ''' and in any order; each one reloads what it needs from the procedure id.
    ''' </summary>
    Public Class FedresursMessagePrepareBridge
        Implements IFedresursMessagePrepareBridge

        ''' <summary>
        ''' Shared by all instances. Every Catch block in this class writes the full exception here
        ''' with a Russian-language message, and the method then returns an empty string.
        ''' </summary>
        Public Shared Log As ILog = LogManager.GetLogger(GetType(FedresursMessagePrepareBridge))

        ''' <summary>
        ''' Returns JSON with a single "debtor" root after OK, otherwise an empty string. The
        ''' procedure is looked up only after the dialog closes, and only its first row is used. A
        ''' failed lookup throws inside the Try and is logged like any other error.
        ''' </summary>
        Public Function OpenDebtorProps(manProcId As Guid) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
            Try
                Dim frmDebtorProps As DebtorForm = New DebtorForm(manProcId)
                If (frmDebtorProps.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    ' The short code computed here is compared later against values such as "РД"
                    ' and "РИ", and it drives every Select Case in ConvertDebtorInfoTexttoDebtor.
                    Dim id As String = DBCommon.GetShortCurrentProcedureName(GetProcedureType(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).procedure_id, Nothing))
                    ' The anonymous wrapper gives the JSON a root with one property, debtor, which
                    ' holds the converted model.
                    Dim debtorJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.debtor = ConvertDebtorInfoTexttoDebtor(frmDebtorProps.DebtorRow, id)})
                    Return debtorJson
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Follows the same flow as the single-argument overload, except that the form opens on the
        ''' requested tab.
        ''' </summary>
        Public Function OpenDebtorProps(manProcId As Guid, tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenDebtorProps
            Try
                Dim frmDebtorProps As DebtorForm = New DebtorForm(manProcId, tabName)
                If (frmDebtorProps.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim id As String = DBCommon.GetShortCurrentProcedureName(GetProcedureType(ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0).procedure_id, Nothing))
                    Dim debtorJson As String = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.debtor = ConvertDebtorInfoTexttoDebtor(frmDebtorProps.DebtorRow, id)})
                    Return debtorJson
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы свойств должника: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Builds the debtor model in stages, one Select Case per group of properties, all keyed on
        ''' procedureCode. "РД" and "РИ" are treated as a person (name, birth data, previous names).
        ''' Every other code uses the name column. Several properties are assigned only for some
        ''' codes and otherwise keep the Debtor defaults.
        ''' </summary>
        Private Function ConvertDebtorInfoTexttoDebtor(deptorRow As DeptorDS.DeptorRow, procedureCode As String) As Debtor
            Dim debtorModel = New Debtor()
            ' Computed for every code, but read only by the "РД" branch of the genitive-title
            ' step.
            Dim fioDeclension = BO.DebtorDeclension.GetNameDeclension(deptorRow)

            ' OGRN, INN and SNILS are copied only when the column is not null; a null column
            ' leaves the model property at its default.
            If (Not deptorRow.IsogrnNull) Then
                debtorModel.Ogrn = deptorRow.ogrn
            End If
            If (Not deptorRow.IsinnNull()) Then
                debtorModel.Inn = deptorRow.inn
            End If
            If (Not deptorRow.IssnilsNull()) Then
                debtorModel.Snils = deptorRow.snils
            End If

            ' The four address parts start as empty strings. A null column therefore adds nothing,
            ' and the emptiness test below treats null and blank alike.
            Dim postIndex As String = String.Empty
            Dim region As String = String.Empty
            Dim city As String = String.Empty
            Dim streetAddress As String = String.Empty
            If (Not deptorRow.Ispost_indexNull()) Then
                postIndex = deptorRow.post_index
            End If
            If (Not deptorRow.Isregion1Null) Then
                region = deptorRow.region1
            End If
            If (Not deptorRow.IscityNull) Then
                city = deptorRow.city
            End If
            If (Not deptorRow.Isa_addressNull) Then
                streetAddress = deptorRow.a_address
            End If

            Select Case procedureCode
                Case "РД", "РИ"
                    ' For these two codes, an address whose four parts are all empty falls back to
                    ' the region2 column and is flagged IsAddressFact = True. For example, region2
                    ' "X" with no index, region, city or street gives Address "X". If any part is
                    ' present, the address is assembled from the parts and the flag is False.
                    If (String.IsNullOrEmpty(postIndex) And String.IsNullOrEmpty(region) And String.IsNullOrEmpty(city) And String.IsNullOrEmpty(streetAddress)) Then
                        If (deptorRow.Isregion2Null()) Then
                            debtorModel.Address = String.Empty
                        Else
                            debtorModel.Address = deptorRow.region2
                        End If
                        debtorModel.IsAddressFact = True
                    Else
                        debtorModel.Address = GetFullAddress(postIndex, region, city, streetAddress)
                        debtorModel.IsAddressFact = False
                    End If

                ' For other codes, IsAddressFact is left untouched and the address is always
                ' assembled from the parts, even when every part is empty.
                Case Else
                    debtorModel.Address = GetFullAddress(postIndex, region, city, streetAddress)
            End Select

            ' Only "РД" and "РИ" get a personal full name here, passed to FullName as first,
            ' middle, last. For the rest, Title is emptied and then refilled from the name column
            ' in the next step.
            Select Case procedureCode
                Case "РД", "РИ"
                    Dim lastName = String.Empty
                    Dim firstName = String.Empty
                    Dim middleName = String.Empty
                    If (Not deptorRow.Islast_nameNull()) Then
                        lastName = deptorRow.last_name
                    End If
                    If (Not deptorRow.Isfirst_nameNull()) Then
                        firstName = deptorRow.first_name
                    End If
                    If (Not deptorRow.Ismiddle_nameNull()) Then
                        middleName = deptorRow.middle_name
                    End If
                    debtorModel.Title = FullName(firstName, middleName, lastName)
                Case Else
                    debtorModel.Title = String.Empty
            End Select


            'Название(в родительном Падеже)
            Select Case procedureCode
                ' "РД" declines the person's name into the genitive through the declension object
                ' built at the top. An empty Title gives an empty genitive.
                Case "РД"
                    If (String.IsNullOrEmpty(debtorModel.Title)) Then
                        debtorModel.TitleRodPadezh = String.Empty
                    Else
                        debtorModel.TitleRodPadezh = DeclensionUtils.GetFullName(fioDeclension, Padezh.Genitive)
                    End If
                ' "РИ" copies Title as it is into TitleRodPadezh, without declension.
                Case "РИ"
                    If (String.IsNullOrEmpty(debtorModel.Title)) Then
                        debtorModel.TitleRodPadezh = String.Empty
                    Else
                        debtorModel.TitleRodPadezh = debtorModel.Title
                    End If
                ' Other codes set both Title and TitleRodPadezh to the genitive form of the name
                ' column, so the two are identical. A null name blanks both.
                Case Else
                    If (deptorRow.IsnameNull()) Then
                        debtorModel.Title = String.Empty
                        debtorModel.TitleRodPadezh = String.Empty
                    Else
                        debtorModel.Title = DeclensionUtils.GetTextToPadezh(deptorRow.name, Padezh.Genitive)
                        debtorModel.TitleRodPadezh = DeclensionUtils.GetTextToPadezh(deptorRow.name, Padezh.Genitive)
                    End If
            End Select

            'Прежние наименования или ФИО
            debtorModel.PreviousNames = String.Empty
            ' Previous names stay empty unless the code is "РД" or "РИ", previous_fio_list is
            ' non-null and non-empty, and the formulation built from the whole row is itself
            ' non-empty.
            Select Case procedureCode
                Case "РД", "РИ"
                    If (Not deptorRow.Isprevious_fio_listNull) Then
                        If (Not String.IsNullOrEmpty(deptorRow.previous_fio_list)) Then
                            Dim prevFioListText = Deptor.PreviousFIOFormulation.GetFullFormulation(deptorRow, True)
                            If (Not String.IsNullOrEmpty(prevFioListText)) Then
                                debtorModel.PreviousNames = prevFioListText
                            End If
                        End If
                    End If
            End Select

            'Дата и место рождения
            Select Case procedureCode
                ' For the two person codes, a null birth date or place leaves that property at its
                ' default rather than an empty string. The date uses the current culture's short
                ' date format. Other codes get empty strings for both.
                Case "РД", "РИ"
                    If (Not deptorRow.Isdate_birthNull()) Then
                        debtorModel.BirthDate = deptorRow.date_birth.ToShortDateString
                    End If
                    If (Not deptorRow.Isplace_birthNull) Then
                        debtorModel.BirthPlace = deptorRow.place_birth
                    End If
                Case Else
                    debtorModel.BirthDate = String.Empty
                    debtorModel.BirthPlace = String.Empty
            End Select

            'Текст начала процедуры
            Select Case procedureCode
                ' Procedure-start wording. "Н" and "КП" share one fixed phrase. For "РД" and "РИ",
                ' the masculine phrase is replaced by the feminine one when sex is False. Any
                ' other code leaves ProcBeginText unassigned.
                Case "Н", "КП"
                    debtorModel.ProcBeginText = "признано несостоятельным (банкротом), открыто конкурсное производство."
                Case "РД", "РИ"
                    debtorModel.ProcBeginText = "признан несостоятельным "
                    If (Not deptorRow.sex) Then
                        debtorModel.ProcBeginText = "признана несостоятельной "
                    End If
            End Select

            Return debtorModel
        End Function

        ''' <summary>
        ''' Returns JSON with "manager" and "managerSRO" roots after OK. The procedure row is read
        ''' before the dialog to find manager_id, and the same row's procedure_id gives the short
        ''' code afterwards. Both converters read the form's ManagerPropsRow.
        ''' </summary>
        Public Function OpenManagerProps(manProcId As Guid) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
            Try
                Dim manProc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
                Dim manId As Guid = manProc.manager_id
                ' This overload passes False instead of a tab name and shows no e-mail warning.
                Dim frmManagerProps As FormManagerProps = New FormManagerProps(manId, False)
                If (frmManagerProps.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim id As String = DBCommon.GetShortCurrentProcedureName(GetProcedureType(manProc.procedure_id, Nothing))
                    Dim managerModel = ConvertManagerInfoTexttoManager(frmManagerProps.ManagerPropsRow, id)
                    Dim manSRO = ConvertManagerTextToManagerSRO(frmManagerProps.ManagerPropsRow, id)
                    Dim jdoc As String = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.manager = managerModel, .managerSRO = manSRO})
                    Return jdoc
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Differs from the overload above in two ways: it opens the requested tab, and it warns
        ''' when the procedure row carries its own manager e-mail.
        ''' </summary>
        Public Function OpenManagerProps(manProcId As Guid, tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProps
            Try
                Dim manProc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
                Dim manId As Guid = manProc.manager_id
                Dim frmManagerProps As FormManagerProps = New FormManagerProps(manId, tabName)
                ' The flag is set on the form before the dialog is shown. A null e-mail and an
                ' empty e-mail both keep the warning hidden.
                frmManagerProps.ShowEmailWarningText = (Not manProc.Ismanager_emailNull() AndAlso Not String.IsNullOrEmpty(manProc.manager_email))
                If (frmManagerProps.ShowEmailWarningText) Then
                    frmManagerProps.ShowEmailWarning("В сообщениях ЕФРСБ отображается эл. почта из свойств процедуры!")
                End If
                If (frmManagerProps.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim id As String = DBCommon.GetShortCurrentProcedureName(GetProcedureType(manProc.procedure_id, Nothing))
                    Dim managerModel = ConvertManagerInfoTexttoManager(frmManagerProps.ManagerPropsRow, id)
                    Dim manSRO = ConvertManagerTextToManagerSRO(frmManagerProps.ManagerPropsRow, id)
                    Dim jdoc As String = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.manager = managerModel, .managerSRO = manSRO})
                    Return jdoc
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы свойств арбитражного управляющего: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Converts the manager row into the display model. Null name parts become empty strings
        ''' before FullName joins them. The role phrase depends on the procedure code and the sex
        ''' column.
        ''' </summary>
        Private Function ConvertManagerInfoTexttoManager(managerRow As ManagerDS.ManagerRow, procedureCode As String) As Manager
            Dim managerModel = New Manager()
            Dim lastName = String.Empty
            Dim firstName = String.Empty
            Dim middleName = String.Empty

            If (Not managerRow.IslastnameNull()) Then
                lastName = managerRow.lastname
            End If
            If (Not managerRow.IsfirstnameNull()) Then
                firstName = managerRow.firstname
            End If
            If (Not managerRow.IsmiddlenameNull()) Then
                middleName = managerRow.middlename
            End If
            managerModel.FullName = FullName(firstName, middleName, lastName)
            If (Not managerRow.IsinnNull()) Then
                managerModel.Inn = managerRow.inn
            End If
            ' SNILS is passed through FormatSnils when present and becomes an empty string when
            ' null. INN, by contrast, keeps its default when null.
            managerModel.Snils = If(managerRow.IssnilsNull(), String.Empty, FormatSnils(managerRow.snils))
            'Должность
            Select Case procedureCode
                ' The role phrase is picked by short code. "Н" and "ВУ" share one phrase; "КП",
                ' "ОД" and any unlisted code share a second; "РД" and "РИ" share a third.
                Case "Н"
                    managerModel.Role = "Временным управляющим утвержден"
                Case "ВУ"
                    managerModel.Role = "Временным управляющим утвержден"
                Case "КП"
                    managerModel.Role = "Конкурсным управляющим утвержден"
                Case "ОД"
                    managerModel.Role = "Конкурсным управляющим утвержден"
                Case "РД"
                    managerModel.Role = "Финансовым управляющим утвержден"
                Case "РИ"
                    managerModel.Role = "Финансовым управляющим утвержден"
                Case Else
                    managerModel.Role = "Конкурсным управляющим утвержден"
            End Select
            ' Gender suffix: sex False appends "а " to make the feminine participle, and True
            ' appends just a space. For example, code "КП" with sex False gives "Конкурсным
            ' управляющим утверждена ".
            If (Not managerRow.sex) Then
                managerModel.Role += "а "
            Else
                managerModel.Role += " "
            End If

            'Адрес для почтовой корреспонденции
            If (managerRow.Isc_addressNull()) Then
                ' With no separate correspondence address, the postal address is assembled from
                ' the a_index, a_region, a_city and a_address columns. A non-null c_address is
                ' used verbatim.
                managerModel.PostAddress = GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
            Else
                managerModel.PostAddress = managerRow.c_address
            End If

            Return managerModel
        End Function

        Private Function ConvertManagerTextToManagerSRO(managerRow As ManagerDS.ManagerRow, procedureCode As String) As ManagerSRO
            Dim manSRO = New ManagerSRO()
            'cокращенное наименование организации саморегулируемой организации арбитражных управляющих,
            'членом которой является арбитражный управляющий (в именительном падеже).
            If (Not managerRow.IsshortsroNull()) Then
                ' Both branches give a genitive title. The short SRO name is declined when
                ' present; otherwise the memberof column goes through ManagerBO's SRO-name
                ' declension. Both columns are read through the untyped indexer and ToString.
                manSRO.Title = DeclensionUtils.GetTextToPadezh(managerRow("shortsro").ToString(), Padezh.Genitive)
            Else
                manSRO.Title = ManagerBO.GetSroNameToPadezh(managerRow("memberof").ToString(), Padezh.Genitive)
            End If

            'ИНН СРО
            If (Not managerRow.Issro_innNull()) Then
                ' INN, OGRN and address each fall back to an empty string, so the SRO model never
                ' holds nulls for these three properties.
                manSRO.Inn = managerRow.sro_inn
            Else
                manSRO.Inn = String.Empty
            End If
            'ОГРН СРО
            If (Not managerRow.Issro_ogrnNull()) Then
                manSRO.Ogrn = managerRow.sro_ogrn
            Else
                manSRO.Ogrn = String.Empty
            End If
            'Адрес СРО
            If (Not managerRow.Issro_addressNull()) Then
                manSRO.Address = managerRow.sro_address
            Else
                manSRO.Address = String.Empty
            End If
            Return manSRO
        End Function


        ''' <summary>
        ''' The procedure dialog has only this tab-taking overload. The flag set tells the form it
        ''' was opened from message preparation. After OK, the procedure data comes from the form's
        ''' own row rather than being reloaded; only the court converter goes back to the database,
        ''' for the contact.
        ''' </summary>
        Public Function OpenManagerProcedureProps(manProcId As Guid, tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenManagerProcedureProps
            Try
                Dim fedresursMessagesOpenLoginSettings = New ManagerProcedureForm.SettingFlagsState()
                fedresursMessagesOpenLoginSettings.AddSettingFlag(ManagerProcedureForm.FormOpenFlags.OpenFromFormFedresursMessagePrepare)

                Dim frmProcedure = New ManagerProcedureForm(manProcId, tabName, fedresursMessagesOpenLoginSettings)
                If (frmProcedure.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim manProc As ManagerProcedureDS.ManagerProcedureRow = frmProcedure.ManagerProcedurePropsRow
                    ' The converters only read the row and run in a fixed order. Each fills one
                    ' part of the message payload.
                    Dim messageModel As Message = ConvertMessageTexttoMassege(manProc)
                    Dim manProcedure As Procedure = ConvertProcicedureTextToProcedure(manProc)
                    Dim courtCaseNumber As String = ConvertCourtCaseNumberToProsidureData(manProc)
                    Dim courtModel = ConvertCourtInfoTextToCourt(manProc)
                    Dim beginFoundationModel As BeginFoundation = ConvertBeginFoundationTextToBeginFoundation(manProc)
                    Dim assignFoundationModel As AssignFoundation = ConvertAssignFoundationTextToAssignFoundation(manProc)
                    Dim registryCloseModel As RegistryClose = ConvertRegistryCloseTextToRegistryClose(manProc)
                    Dim nextSessionModel As NextSession = ConvertNextSessionTextToNextSession(manProc)
                    ' Unlike the other Open methods, this payload uses the named MessageData type,
                    ' so the JSON property names follow that type's members.
                    Dim jdoc As String = Newtonsoft.Json.JsonConvert.SerializeObject(New MessageData With {
                        .Message = messageModel,
                        .Procedure = manProcedure,
                        .CourtCaseNumber = courtCaseNumber,
                        .Court = courtModel,
                        .BeginFoundation = beginFoundationModel,
                        .AssignFoundation = assignFoundationModel,
                        .RegistryClose = registryCloseModel,
                        .NextSession = nextSessionModel
                    })
                    Return jdoc
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы свойств процедуры: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' The message number and publication date come from the procedure's fedresurs columns.
        ''' MessageType is always "arbitralDecree" and EditedText starts empty.
        ''' </summary>
        Private Function ConvertMessageTexttoMassege(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Message
            Dim messageModel As Message = New Message

            messageModel.MessageNumber = procedureRow.fedresurs_number
            messageModel.EditedText = String.Empty
            messageModel.IsPublished = String.IsNullOrEmpty(messageModel.MessageNumber)
            messageModel.MessageType = "arbitralDecree"
            ' A null fedresurs_date gives an empty PublishDate; otherwise the current culture's
            ' short date is used.
            If (procedureRow.Isfedresurs_dateNull) Then
                messageModel.PublishDate = String.Empty
            Else
                messageModel.PublishDate = procedureRow.fedresurs_date.ToShortDateString
            End If
            Return messageModel
        End Function

        ''' <summary>
        ''' Only ProcedureType is filled, with the same kind of short code that the other Open
        ''' methods compute from procedure_id.
        ''' </summary>
        Private Function ConvertProcicedureTextToProcedure(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Procedure
            Dim manProcedure As Procedure = New Procedure

            Dim procedureCode As String = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(procedureRow.procedure_id, Nothing))
            manProcedure.ProcedureType = procedureCode
            Return manProcedure
        End Function

        ''' <summary>
        ''' The court case number is the verdict_def_id column as it is.
        ''' </summary>
        Private Function ConvertCourtCaseNumberToProsidureData(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As String
            Return procedureRow.verdict_def_id
        End Function

        ''' <summary>
        ''' The court is the contact referenced by contact_id, fetched from the database on each
        ''' call, and its first row is used. The contact's lastname column holds the court name,
        ''' which is also declined into the genitive. The address is built in the short form with an
        ''' empty index, matching AddressWithoutIndex.
        ''' </summary>
        Private Function ConvertCourtInfoTextToCourt(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As Court
            Dim courtModel As Court = New Court
            Dim contact = ContactBO.GetById(procedureRow.contact_id, Nothing).Contact(0)

            If (Not contact.IslastnameNull) Then
                courtModel.Title = contact.lastname
                courtModel.TitleRodPadezh = DeclensionUtils.GetTextToPadezh(contact.lastname, Padezh.Genitive)
            Else
                courtModel.Title = String.Empty
                courtModel.TitleRodPadezh = String.Empty
            End If

            courtModel.AddressWithoutIndex = OBVEVO.Common.StringUtils.Address(String.Empty, contact.region1, contact.city, contact.a_address, StringUtils.AddressForm.Short)
            Return courtModel
        End Function

        ''' <summary>
        ''' Copies the foundation type. The document date comes from procedure_start and the
        ''' resolution date from proc_start_resolute; each is an empty string when null.
        ''' </summary>
        Private Function ConvertBeginFoundationTextToBeginFoundation(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As BeginFoundation
            Dim beginFoundationModel As BeginFoundation = New BeginFoundation With {.FoundationType = procedureRow.beginFoundation}
            If (procedureRow.Isprocedure_startNull) Then
                beginFoundationModel.DocDate = String.Empty
            Else
                beginFoundationModel.DocDate = procedureRow.procedure_start.ToShortDateString
            End If
            If (procedureRow.Isproc_start_resoluteNull) Then
                beginFoundationModel.ResoluteDate = String.Empty
            Else
                beginFoundationModel.ResoluteDate = procedureRow.proc_start_resolute.ToShortDateString
            End If
            Return beginFoundationModel
        End Function

        ''' <summary>
        ''' Built the same way as the begin foundation, from appointFoundation and the
        ''' assigned_manager_date and assigned_manager_resolute columns.
        ''' </summary>
        Private Function ConvertAssignFoundationTextToAssignFoundation(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As AssignFoundation
            Dim assignFoundationModel As AssignFoundation = New AssignFoundation With {.FoundationType = procedureRow.appointFoundation}
            If (procedureRow.Isassigned_manager_dateNull) Then
                assignFoundationModel.DocDate = String.Empty
            Else
                assignFoundationModel.DocDate = procedureRow.assigned_manager_date.ToShortDateString
            End If
            If (procedureRow.Isassigned_manager_resoluteNull) Then
                assignFoundationModel.ResoluteDate = String.Empty
            Else
                assignFoundationModel.ResoluteDate = procedureRow.assigned_manager_resolute.ToShortDateString
            End If
            Return assignFoundationModel
        End Function

        ''' <summary>
        ''' Date is the short-date form of registryclose_date, or an empty string when the column is
        ''' null.
        ''' </summary>
        Private Function ConvertRegistryCloseTextToRegistryClose(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As RegistryClose
            Dim registryCloseModel As RegistryClose = New RegistryClose

            If (Not procedureRow.Isregistryclose_dateNull) Then
                registryCloseModel.Date = procedureRow.registryclose_date.ToShortDateString
            Else
                registryCloseModel.Date = String.Empty
            End If

            Return registryCloseModel
        End Function

        ''' <summary>
        ''' When next_session_date is null, nothing is assigned, so Date, Hours and Min keep the
        ''' NextSession defaults.
        ''' </summary>
        Private Function ConvertNextSessionTextToNextSession(procedureRow As ManagerProcedureDS.ManagerProcedureRow) As NextSession
            Dim nextSessionModel As NextSession = New NextSession

            If (Not procedureRow.Isnext_session_dateNull) Then
                nextSessionModel.Date = procedureRow.next_session_date.ToShortDateString
                nextSessionModel.Hours = procedureRow.next_session_date.Hour.ToString
                nextSessionModel.Min = procedureRow.next_session_date.Minute.ToString
                ' Hours and minutes are padded to two digits by hand. For example, a session at
                ' 9:05 gives Hours "09" and Min "05", while 14:30 stays "14" and "30".
                If (nextSessionModel.Hours.Length = 1) Then
                    nextSessionModel.Hours = "0" & nextSessionModel.Hours
                End If
                If (nextSessionModel.Min.Length = 1) Then
                    nextSessionModel.Min = "0" & nextSessionModel.Min
                End If
            End If

            Return nextSessionModel
        End Function

        ''' <summary>
        ''' Returns JSON with a single "court" root after OK. A procedure without contact_id is
        ''' logged and returns empty without opening any form. After OK, the court model comes from
        ''' the contact that ConvertCourtInfoTextToCourt reads again, not from the form.
        ''' </summary>
        Public Function OpenCourtContactProps(manProcId As Guid, tabName As String) As String Implements IFedresursMessagePrepareBridge.OpenCourtContactProps
            Try
                Dim manProc = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
                If (manProc.Iscontact_idNull) Then
                    Log.ErrorFormat("Не указан идентификатор контрагента суда в процедуре, идентификатор: {0}", manProcId)
                    Return String.Empty
                End If
                Dim frmContact = New ContactEditForm(manProc.contact_id, tabName)
                If (frmContact.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                    Dim jdoc As String = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.court = ConvertCourtInfoTextToCourt(manProc)})
                    Return jdoc
                End If
            Catch ex As Exception
                Log.ErrorFormat("Ошибка при открытии формы контрагента суда: {0}", ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Forwards the section to the main controller's statistics sender, with Nothing as the
        ''' second argument.
        ''' </summary>
        Public Sub SendDatamartStatistic(section As DMStatisticSections) Implements IFedresursMessagePrepareBridge.SendDatamartStatistic
            ' This call is outside any Try, so an InvalidCastException from DirectCast reaches the
            ' caller. That happens when the controller instance is not a MainController.
            DirectCast(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(section, Nothing)
        End Sub
    End Class


End Namespace
