' Copies the procedure editor's tab values into a ManagerProcedure data row and prepares the
' records that go with a saved procedure. FillManagerProcedureRow writes each column through
' DBCommon.SetDbValue and nulls the columns whose source is blank or does not apply. Several of
' its checks read back a column written a few lines earlier, so its order of steps matters.
' EnsureAccounts gives the new procedure its accounts: it copies the source procedure's accounts
' or creates default ones, then adds any missing group. CreateCurrentRequirements turns the
' manager fee and the procedure dates into monthly fee claims, with partial amounts for the first
' and last months.
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces

Namespace ManagerProcedureForms

Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements IManagerProcedurePropsExternal, IManagerProcedureForm

#Region "Fields"

    'copy of tabs

#End Region

    ''' <summary>
    ''' The row is filled in place and also returned, so callers can use either one. Values go to
    ''' SetDbValue as strings together with a DBTypeEnum that gives the column type. This is why
    ''' numbers and booleans are passed through CStr first.
    ''' </summary>
    Private Function FillManagerProcedureRow(ByRef procedureRow As ManagerProcedureDS.ManagerProcedureRow) As ManagerProcedureDS.ManagerProcedureRow
        DBCommon.SetDbValue(procedureRow, "manager_id", Util.FormatGuid(_managerId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(procedureRow, "procedure_id", Util.FormatGuid(_procedureId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(procedureRow, "deptor_id", Util.FormatGuid(_deptorId), DBCommon.DBTypeEnum.Guid)

        DBCommon.SetDbValue(procedureRow, "declaration_date", _generalTab.DeclarationDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "description", txtDescription.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "notes", txtNote.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "is_iomanager", CStr(_generalTab.Manager.IsIOManager), DBCommon.DBTypeEnum.Boolean)

        ' Both verdict columns get the same court case number.
        procedureRow.verdict_def_id = _generalTab.CourtCaseNumber
        procedureRow.verdict_id = _generalTab.CourtCaseNumber

        'Основание
        DBCommon.SetDbValue(procedureRow, "procedure_start", _generalTab.BeginFoundation.DocDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "proc_start_resolute", _generalTab.BeginFoundation.ResoluteDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "assigned_manager_date", _generalTab.ManagerAssingFoundation.DocDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "assigned_manager_resolute", _generalTab.ManagerAssingFoundation.ResoluteDate, DBCommon.DBTypeEnum.Date)
        ' The foundation enum is stored as its integer value. The next line reads it back from the
        ' row, so this write must come before that check.
        DBCommon.SetDbValue(procedureRow, "beginFoundation", CStr(CInt(_generalTab.BeginFoundation.FoundationType)), DBCommon.DBTypeEnum.SmallInt)
        ' A court is kept only for the FIRST_AC foundation type. For any other type the court
        ' column is set to null, so a court left over from an earlier choice does not stay in the
        ' row.
        If procedureRow.beginFoundation = DBCommon.FoundationType.FIRST_AC Then
            procedureRow.begin_foundation_court = _generalTab.BeginFoundation.AppealCourt
        Else
            procedureRow.Setbegin_foundation_courtNull()
        End If

        DBCommon.SetDbValue(procedureRow, "appointFoundation", CStr(CInt(_generalTab.ManagerAssingFoundation.FoundationType)), DBCommon.DBTypeEnum.SmallInt)
        If procedureRow.appointFoundation = DBCommon.FoundationType.FIRST_AC Then
            procedureRow.appoint_foundation_court = _generalTab.ManagerAssingFoundation.AppealCourt
        Else
            procedureRow.Setappoint_foundation_courtNull()
        End If


        DBCommon.SetDbValue(procedureRow, "procedure_finish", _generalTab.FinishDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "assigned_manager_date", _generalTab.ManagerAssingFoundation.DocDate, DBCommon.DBTypeEnum.Date)

        'Если выбрана процедура БФЛ, то сохраняем информацию по ПРИЗНАНИЮ ФИЗ ЛИЦА УМЕРШИМ
        If procedureRow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
            DBCommon.SetDbValue(procedureRow, "deceased_foundation", CStr(CInt(_generalTab.DeceasedFoundation.FoundationType)), DBCommon.DBTypeEnum.SmallInt)
            DBCommon.SetDbValue(procedureRow, "deceased_resolution_date", _generalTab.DeceasedFoundation.ResoluteDate, DBCommon.DBTypeEnum.Date)
            DBCommon.SetDbValue(procedureRow, "deceased_foundation_date", _generalTab.DeceasedFoundation.DocDate, DBCommon.DBTypeEnum.Date)
            If procedureRow.deceased_foundation = DBCommon.FoundationType.FIRST_AC Then
                procedureRow.deceased_foundation_court = _generalTab.DeceasedFoundation.AppealCourt
            Else
                procedureRow.Setdeceased_foundation_courtNull()
            End If
        Else
            ' For other procedure types, deceased_foundation is set to -1 and its date and court
            ' columns are set to null.
            DBCommon.SetDbValue(procedureRow, "deceased_foundation", CStr(-1), DBCommon.DBTypeEnum.SmallInt)
            procedureRow.Setdeceased_foundation_dateNull()
            procedureRow.Setdeceased_resolution_dateNull()
            procedureRow.Setdeceased_foundation_courtNull()
        End If
        'Если дата ТЕКУЩЕГО собрания кредиторов задана
        If Not String.IsNullOrEmpty(_generalTab.CourtMeetingDate) Then
            ' The meeting date and time are joined with a space and parsed under the de-DE
            ' culture. This means the date part is expected in day.month.year order, for example
            ' "20.03.yyyy 10:00". A text that cannot be parsed throws here.
            procedureRow.next_session_date = _
                Convert.ToDateTime(_generalTab.CourtMeetingDate & " " & _generalTab.CourtMeetingTime, _
                                   System.Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
        Else
            'дата СЛЕДУЮЩЕГО собрания кредикоров не задана
            procedureRow.Setnext_session_dateNull()
        End If
        DBCommon.SetDbValue(procedureRow, "procedure_continue", _generalTab.ContinueDate, DBCommon.DBTypeEnum.Date)

        'Обработка вкладки "Дополнительно"
        DBCommon.SetDbValue(procedureRow, "registryclose_date", _additionalTab.CreditorRegistryCloseDate, DBCommon.DBTypeEnum.Date)
        ' An empty registry-holder ContactId clears both the owner id and owner_info. When there
        ' is a holder, owner_info is written as Json.NET JSON only if RegistryOwner is present and
        ' not empty.
        If _additionalTab.CreditorRegistryHolder.ContactId = Guid.Empty Then
            procedureRow.Setowner_contact_idNull()
            procedureRow.Setowner_infoNull()
        Else
            DBCommon.SetDbValue(procedureRow, "owner_contact_id", Util.FormatGuid(_additionalTab.CreditorRegistryHolder.ContactId), DBCommon.DBTypeEnum.Guid)
            If _additionalTab.CreditorRegistryHolder.RegistryOwner Is Nothing OrElse _additionalTab.CreditorRegistryHolder.RegistryOwner.IsEmpty Then
                procedureRow.Setowner_infoNull()
            Else
                DBCommon.SetDbValue(procedureRow, "owner_info", JsonConvert.SerializeObject(_additionalTab.CreditorRegistryHolder.RegistryOwner), DBCommon.DBTypeEnum.String)
            End If
        End If
        DBCommon.SetDbValue(procedureRow, "contact_id", Util.FormatGuid(_generalTab.Court.ContactId), DBCommon.DBTypeEnum.Guid)

        ' Rosreestr is optional. An empty ContactId stores null instead of an empty GUID.
        If _additionalTab.Rosreestr.ContactId = Guid.Empty Then
            procedureRow.Setrosreestr_idNull()
        Else
            DBCommon.SetDbValue(procedureRow, "rosreestr_id", Util.FormatGuid(_additionalTab.Rosreestr.ContactId), DBCommon.DBTypeEnum.Guid)
        End If

        DBCommon.SetDbValue(procedureRow, "judge_name", _generalTab.Judge.Title, DBCommon.DBTypeEnum.String)

        'Если заявитель - Должник
        If _generalTab.Declarant.ContactType = "Должник" Then
            DBCommon.SetDbValue(procedureRow, "declarant_id", "", DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(procedureRow, "declarant_name", String.Empty, DBCommon.DBTypeEnum.String)
        Else
            If _generalTab.Declarant.ContactId = System.Guid.Empty Then
                DBCommon.SetDbValue(procedureRow, "declarant_id", "", DBCommon.DBTypeEnum.Guid)
            Else
                DBCommon.SetDbValue(procedureRow, "declarant_id", _generalTab.Declarant.ContactId.ToString, DBCommon.DBTypeEnum.Guid)
            End If

            DBCommon.SetDbValue(procedureRow, "declarant_name", _generalTab.Declarant.Title, DBCommon.DBTypeEnum.String)
        End If

        DBCommon.SetDbValue(procedureRow, "newspaper_no", _publishInfoTab2.NewsPaperNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "poster_no", _publishInfoTab2.NewsPaperMessageNumber, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(procedureRow, "publication_date", _publishInfoTab2.NewsPaperPublishDate, DBCommon.DBTypeEnum.Date)
        ' NotifyFirstMeeting runs only when a newspaper publication date is given. It gets the row
        ' after publication_date has already been written to it.
        If Not String.IsNullOrEmpty(_publishInfoTab2.NewsPaperPublishDate) Then
            NotifyFirstMeeting(procedureRow)
        End If

        DBCommon.SetDbValue(procedureRow, "newspaper_contact_id", _publishInfoTab2.NewsPaper.ContactId.ToString, DBCommon.DBTypeEnum.Guid)
        'отчет
        DBCommon.SetDbValue(procedureRow, "ensurence_dop_name", _additionalTab.InsuranceCompanyAdditional, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "ensurence_dop_number", _additionalTab.InsuranceDateNumberAdditional, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "managerfee", _additionalTab.ManagerFee, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(procedureRow, "managerfee_date", _additionalTab.ManagerFeeDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "mask_mail_in", _additionalTab.MaskMailIn, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "mask_mail_out", _additionalTab.MaskMailOut, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "fedresurs_date", _publishInfoTab2.FedresursPublishDate, DBCommon.DBTypeEnum.Date)
        DBCommon.SetDbValue(procedureRow, "fedresurs_number", _publishInfoTab2.FedresursMessageNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "inventory_data", _additionalTab.InventoryInfo, DBCommon.DBTypeEnum.String) 'написать коряво для совместимости со старым форматом
        DBCommon.SetDbValue(procedureRow, "estimate_data", _additionalTab.EstimateInfo, DBCommon.DBTypeEnum.String) 'написать коряво для совместимости со старым форматом
        ' Appeals and measures are stored as JavaScriptSerializer JSON, while owner_info uses
        ' Json.NET. Measures pass through ConvertMeasures before they are serialized.
        DBCommon.SetDbValue(procedureRow, "appeals", (New JavaScriptSerializer).Serialize(_appeals), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "measure", (New JavaScriptSerializer).Serialize(ConvertMeasures(_measures)), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(procedureRow, "manager_email", _publishInfoTab2.ManagerEmail, DBCommon.DBTypeEnum.String)
        ' project_group_id and info_about_deposit come from the first loaded ManagerProcedure row,
        ' not from any tab. That data must hold at least one row.
        DBCommon.SetDbValue(procedureRow, "project_group_id", CStr(_managerProcedureData.ManagerProcedure(0).project_group_id), DBCommon.DBTypeEnum.Integer)

        DBCommon.SetDbValue(procedureRow, "info_about_deposit", _managerProcedureData.ManagerProcedure(0).info_about_deposit, DBCommon.DBTypeEnum.String)

        Return procedureRow
    End Function


    ''' <summary>
    ''' The accounts are read for manPRocId, and the default rows are bound to the procedure loaded
    ''' by manProcIdNew. When there are no source accounts, or when _procedureState is 1, three
    ''' fresh accounts are created: main (group 1), cash (group 2) and own funds (group 0).
    ''' </summary>
    Private Sub EnsureAccounts(manPRocId As Guid, manProcIdNew As Guid)
        Dim manProcNew = ManagerProcedureBO.GetByManProcId(manProcIdNew)
        Dim manProcRow = manProcNew.ManagerProcedure(0)
        Dim accs = AccountBO.GetAll(manPRocId, Nothing)
        If accs.Account.Count = 0 OrElse _procedureState = 1 Then
            AddMainAccount(manProcRow, accs)
            AddCashAccount(manProcRow, accs)
            AddOwnFundsAccount(manProcRow, accs)
        Else
            ' Otherwise each source account is copied together with its start balance. After that,
            ' a default account is added for each of groups 1, 2 and 0 that has no row among the
            ' source accounts.
            For Each a As AccountDS.AccountRow In accs.Account
                AccountBO.CopyAccountWithStartBalance(a, _manProcId)
            Next

            If accs.Account.FirstOrDefault(
                Function(r) r.account_group = 1) Is Nothing Then _
                AddMainAccount(manProcRow, accs)

            If accs.Account.FirstOrDefault(
                Function(r) r.account_group = 2) Is Nothing Then _
                AddCashAccount(manProcRow, accs)

            If accs.Account.FirstOrDefault(
                Function(r) r.account_group = 0) Is Nothing Then _
                AddOwnFundsAccount(manProcRow, accs)
        End If
    End Sub

    ''' <summary>
    ''' Appends a row to ds and passes the whole dataset to AccountBO.Create. The main account is
    ''' the only one with is_main True, and it is included in the report.
    ''' </summary>
    Private Sub AddMainAccount(manProcRow As ManagerProcedureDS.ManagerProcedureRow, ds As AccountDS)
        Dim acc = AccountBO.NewAccountRow(ds)
        acc.manproc_id = manProcRow.manproc_id
        acc.inreport = True
        acc.account_name = "Основной"
        acc.account_group = 1
        acc.is_main = True
        acc.is_show_in_accounting_summary = True
        ds.Account.AddAccountRow(acc)
        AccountBO.Create(ds, 0D, Nothing)
    End Sub

    ''' <summary>
    ''' Same pattern as the main account, but with group 2, the name "Cash", and is_main False.
    ''' </summary>
    Private Sub AddCashAccount(manProcRow As ManagerProcedureDS.ManagerProcedureRow, ds As AccountDS)
        Dim acc = AccountBO.NewAccountRow(ds)
        acc.manproc_id = manProcRow.manproc_id
        acc.inreport = True
        acc.account_name = "Касса"
        acc.account_group = 2
        acc.is_main = False
        acc.is_show_in_accounting_summary = True
        ds.Account.AddAccountRow(acc)
        AccountBO.Create(ds, 0D, Nothing)
    End Sub

    ''' <summary>
    ''' The own-funds account is group 0. It is the only default account with inreport False, so it
    ''' stays out of the report but still appears in the accounting summary.
    ''' </summary>
    Private Sub AddOwnFundsAccount(manProcRow As ManagerProcedureDS.ManagerProcedureRow, ds As AccountDS)
        Dim acc = AccountBO.NewAccountRow(ds)
        acc.manproc_id = manProcRow.manproc_id
        acc.inreport = False
        acc.account_name = "Собственные средства АУ"
        acc.account_group = 0
        acc.is_main = False
        acc.is_show_in_accounting_summary = True
        ds.Account.AddAccountRow(acc)
        AccountBO.Create(ds, 0D, Nothing)
    End Sub

    ''' <summary>
    ''' Creates monthly manager-fee claims against the manager's own contact. Procedure types for an
    ''' absent debtor (old and new) get no claims.
    ''' </summary>
    Private Sub CreateCurrentRequirements(manprocrow As ManagerProcedureDS.ManagerProcedureRow)
        If manprocrow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) _
            OrElse manprocrow.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor) Then
            Return
        End If

        Dim mngrs = ManagerBO.GetById(_managerId)
        ' The manager's contact is looked up by INN. If none exists, one is created from the
        ' manager record on a ReadCommitted transaction from the shared connection, and the
        ' creation is logged against _manProcId.
        Dim cnts = ContactBO.GetContactByInn(mngrs.Manager(0).inn)

        Dim cnt As ContactDS.ContactRow
        If cnts.Contact.Rows.Count = 0 Then 'создаем новый контакт если его нету
            Dim trans = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Dim ds As ContactDS = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(mngrs.Manager(0), trans), trans)
            ContactController.AddLogsForDataSet(ds, "Создана запись ", _manProcId, Nothing)
            cnt = ds.Contact(0)
        Else
            cnt = cnts.Contact(0)
        End If

        Dim createDate As DateTime
        Dim paymentCurFeeDateStr As String = _additionalTab.ManagerFeeDate
        Dim recDateStr As String = _generalTab.ManagerAssingFoundation.ResoluteDate
        Dim docDateStr As String = _generalTab.ManagerAssingFoundation.DocDate
        Dim etpResoluteDateStr As String = _generalTab.BeginFoundation.ResoluteDate
        Dim etpDocDateStr As String = _generalTab.BeginFoundation.DocDate
        Dim continueDateStr As String = _generalTab.ContinueDate
        Dim finishDateStr As String = _generalTab.FinishDate

        ' The claim start date is the first non-empty date in this order: fee payment date,
        ' manager assignment resolution, assignment document, procedure start resolution, start
        ' document. All of them are parsed in EFRSB format.
        If Not String.IsNullOrEmpty(paymentCurFeeDateStr) Then
            createDate = Util.ParseDate(paymentCurFeeDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(recDateStr) Then
            createDate = Util.ParseDate(recDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(docDateStr) Then
            createDate = Util.ParseDate(docDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(etpResoluteDateStr) Then
            createDate = Util.ParseDate(etpResoluteDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(etpDocDateStr) Then
            createDate = Util.ParseDate(etpDocDateStr, Util.DateFormat.EFRSBFORMAT)
        End If

        Dim expressionDate As DateTime
        ' The claim end date is the continuation date if there is one, and otherwise the finish
        ' date.
        If Not String.IsNullOrEmpty(continueDateStr) Then
            expressionDate = Util.ParseDate(continueDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(finishDateStr) Then
            expressionDate = Util.ParseDate(finishDateStr, Util.DateFormat.EFRSBFORMAT)
        End If

        Dim managerFee As Decimal
        ' A fee that cannot be parsed leaves managerFee at 0.
        Decimal.TryParse(_additionalTab.ManagerFee, managerFee)

        ' This branch applies only when a continuation date is given. With a zero or negative fee,
        ' no claims are made. ContinueDate is the earlier continuation date: if it is later than
        ' the new one, nothing is created. If it is earlier and the user agrees, claims start from
        ' ContinueDate, so only the added months are charged.
        If Not String.IsNullOrEmpty(continueDateStr) Then
            If managerFee <= 0 Then
                Alert.Info(Me, "Вознаграждение АУ составляет 0,00, поэтому записи о вознаграждении АУ в разделе Текущие требования не будут создаваться автоматически.")
                Return
            ElseIf ContinueDate = Nothing AndAlso
                Not (Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?")) Then
                Return
            ElseIf ContinueDate <> Nothing Then
                If ContinueDate > Util.ParseDate(continueDateStr, Util.DateFormat.EFRSBFORMAT) Then
                    Alert.Info(Me, "Дата продления процедуры изменилась, но записи о вознаграждениях АУ не были созданы. Проверьте корректность данных в разделе Текущие требования")
                    Return
                ElseIf ContinueDate < Util.ParseDate(continueDateStr, Util.DateFormat.EFRSBFORMAT) Then
                    If Not (Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?")) Then
                        Return
                    Else
                        createDate = ContinueDate
                    End If
                End If
            ElseIf Not String.IsNullOrEmpty(paymentCurFeeDateStr) AndAlso Util.ParseDate(paymentCurFeeDateStr, Util.DateFormat.EFRSBFORMAT) > Util.ParseDate(finishDateStr, Util.DateFormat.EFRSBFORMAT) Then
                createDate = Util.ParseDate(paymentCurFeeDateStr, Util.DateFormat.EFRSBFORMAT)
            ElseIf Not String.IsNullOrEmpty(docDateStr) AndAlso Util.ParseDate(docDateStr, Util.DateFormat.EFRSBFORMAT) > Util.ParseDate(finishDateStr, Util.DateFormat.EFRSBFORMAT) Then
                createDate = Util.ParseDate(docDateStr, Util.DateFormat.EFRSBFORMAT)
            ElseIf Not HasFee Then
                createDate = Util.ParseDate(finishDateStr, Util.DateFormat.EFRSBFORMAT)
            End If

            expressionDate = Util.ParseDate(continueDateStr, Util.DateFormat.EFRSBFORMAT)
        ElseIf Not String.IsNullOrEmpty(finishDateStr) Then
            expressionDate = Util.ParseDate(finishDateStr, Util.DateFormat.EFRSBFORMAT)
        End If

        ' A start and end date in the same calendar month produce no claims.
        If createDate.Year = expressionDate.Year AndAlso createDate.Month = expressionDate.Month Then
            Return
        End If
        Try
            For Each month As DateTime In Util.GetMonthsBetweenTwoDate(createDate, expressionDate)
                ' Because AndAlso binds tighter than OrElse, this test matches either the start
                ' month or the end month. Every other month gets the full fee.
                If month.Year = createDate.Year AndAlso month.Month = createDate.Month OrElse
                    month.Year = expressionDate.Year AndAlso month.Month = expressionDate.Month Then
                    Dim summ As Decimal
                    If month.Year = createDate.Year AndAlso month.Month = createDate.Month Then
                        ' First month, charged from the start day through the end of the month.
                        ' Example: a fee of 30000 starting on the 20th of a 31-day month gives
                        ' 30000 / 31 × 12, about 11612.90.
                        summ = managerFee / DateTime.DaysInMonth(month.Year, month.Month) * (DateTime.DaysInMonth(createDate.Year, createDate.Month) - createDate.Day + 1)
                    Else
                        ' Last month, charged up to the day before the end date. Example: an end
                        ' date on the 10th of a 30-day month gives 30000 / 30 × 9 = 9000.
                        summ = managerFee / DateTime.DaysInMonth(month.Year, month.Month) * (expressionDate.Day - 1)
                    End If

                    ' An end date on the 1st would give a zero amount for the last month, so no
                    ' claim is made for it.
                    If month.Year = expressionDate.Year AndAlso month.Month = expressionDate.Month AndAlso expressionDate.Day = 1 Then
                        Continue For
                    End If

                    CreateContactClaim(cnt, 0, 11, manprocrow, month, CDbl(summ), expressionDate)
                Else
                    CreateContactClaim(cnt, 0, 11, manprocrow, month, CDbl(managerFee), expressionDate)
                End If
            Next
        Catch ex As Exception
            ' Any failure while creating claims stops the loop and shows an error. Claims made
            ' before the failure remain.
            Alert.[Error]("Ошибка при создании текущего требования", ex)
        End Try

        ' The refresh runs after the loop whether or not an error occurred.
        AMABaseController.Instance.DoCommand("Refresh")
    End Sub

End Class
End Namespace
