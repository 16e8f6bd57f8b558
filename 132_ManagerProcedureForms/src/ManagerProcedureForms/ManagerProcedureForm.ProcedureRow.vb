' Builds a manager procedure data row from the form's tabs, and after a save it seeds the
' procedure's accounts and creates monthly fee claims. FillProcedureRow copies values from
' _generalTab2, _additionalTab and _publishInfoTab2 into the typed row, mostly through
' DBCommon.SetDbValue with column names given as strings. It turns several nested objects into
' strings, and it calls NotifyFirstMeeting once a publication date is present. InitializeAccounts
' and the three Create*Account helpers share one AccountDS. SyncCurrentRequirements picks a fee
' period from the tab dates and the form fields _continueDate and _feeCleared, then creates one
' claim per month, prorating the partial first and last months.
Imports ActionLog.ImportAPI
Imports Newtonsoft.Json
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.ManagerProcedureSerialization
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms.Interfaces
Imports log4net

Namespace ManagerProcedureForms
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The row is changed in place and also returned. The column names passed to SetDbValue are
    ''' plain strings, so they must match the ManagerProcedureDS schema exactly.
    ''' </summary>
    Private Function FillProcedureRow(ByRef row As ManagerProcedureDS.ManagerProcedureRow) As ManagerProcedureDS.ManagerProcedureRow

        DBCommon.SetDbValue(row, "manager_id", Util.FormatGuid(_managerId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(row, "procedure_id", Util.FormatGuid(_procedureTypeId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(row, "deptor_id", Util.FormatGuid(_deptorId), DBCommon.DBTypeEnum.Guid)
        DBCommon.SetDbValue(row, "declaration_date", _generalTab2.DeclarationDate, DBCommon.DBTypeEnum.DateTime)

        DBCommon.SetDbValue(row, "description", txtDescription.Text, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "notes", txtNote.Text, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(row, "is_iomanager", _generalTab2.Manager.IsIOManager, DBCommon.DBTypeEnum.Boolean)

        ' Both verdict columns get the same CourtCaseNumber value.
        row.verdict_def_id = _generalTab2.CourtCaseNumber
        row.verdict_id = _generalTab2.CourtCaseNumber

        DBCommon.SetDbValue(row, "procedure_start", _generalTab2.BeginFoundation.DocDate, DBCommon.DBTypeEnum.DateTime)
        DBCommon.SetDbValue(row, "proc_start_resolute", _generalTab2.BeginFoundation.ResoluteDate, DBCommon.DBTypeEnum.DateTime)

        DBCommon.SetDbValue(row, "assigned_manager_date", _generalTab2.ManagerAssingFoundation.DocDate, DBCommon.DBTypeEnum.DateTime)
        DBCommon.SetDbValue(row, "assigned_manager_resolute", _generalTab2.ManagerAssingFoundation.ResoluteDate, DBCommon.DBTypeEnum.DateTime)

        DBCommon.SetDbValue(row, "beginFoundation", _generalTab2.BeginFoundation.FoundationType, DBCommon.DBTypeEnum.Integer)
        ' The check reads back the foundation type that was just stored, so the court follows the
        ' written type. Only type 2 keeps an appeal court. Any other type nulls the court column
        ' so a court left over from an earlier type choice is not kept.
        If row.beginFoundation = 2 Then
            row.begin_foundation_court = _generalTab2.BeginFoundation.AppealCourt
        Else
            row.Setbegin_foundation_courtNull()
        End If

        DBCommon.SetDbValue(row, "appointFoundation", _generalTab2.ManagerAssingFoundation.FoundationType, DBCommon.DBTypeEnum.Integer)
        If row.appointFoundation = 2 Then
            row.appoint_foundation_court = _generalTab2.ManagerAssingFoundation.AppealCourt
        Else
            row.Setappoint_foundation_courtNull()
        End If

        DBCommon.SetDbValue(row, "procedure_finish", _generalTab2.FinishDate, DBCommon.DBTypeEnum.DateTime)

        DBCommon.SetDbValue(row, "assigned_manager_date", _generalTab2.ManagerAssingFoundation.DocDate, DBCommon.DBTypeEnum.DateTime)

        ' The deceased foundation columns are filled only for the DeceasedDebtor procedure type.
        ' For every other type the foundation is set to -1 and its dates and court are nulled.
        If row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.DeceasedDebtor) Then
            DBCommon.SetDbValue(row, "deceased_foundation", _generalTab2.DeceasedFoundation.FoundationType, DBCommon.DBTypeEnum.Integer)
            DBCommon.SetDbValue(row, "deceased_resolution_date", _generalTab2.DeceasedFoundation.ResoluteDate, DBCommon.DBTypeEnum.DateTime)
            DBCommon.SetDbValue(row, "deceased_foundation_date", _generalTab2.DeceasedFoundation.DocDate, DBCommon.DBTypeEnum.DateTime)
            If row.deceased_foundation = 2 Then
                row.deceased_foundation_court = _generalTab2.DeceasedFoundation.AppealCourt
            Else
                row.Setdeceased_foundation_courtNull()
            End If
        Else
            DBCommon.SetDbValue(row, "deceased_foundation", -1, DBCommon.DBTypeEnum.Integer)
            row.Setdeceased_foundation_dateNull()
            row.Setdeceased_resolution_dateNull()
            row.Setdeceased_foundation_courtNull()
        End If

        ' The meeting date and time strings are joined with a space and parsed with the de-DE
        ' culture, which reads the day first. For example, "dd.MM.yyyy" plus " HH:mm" becomes one
        ' DateTime. An empty date nulls the column, even if a time was entered.
        If Not String.IsNullOrEmpty(_generalTab2.CourtMeetingDate) Then
            row.next_session_date = Convert.ToDateTime((_generalTab2.CourtMeetingDate & " ") + _generalTab2.CourtMeetingTime, System.Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
        Else
            row.Setnext_session_dateNull()
        End If

        DBCommon.SetDbValue(row, "procedure_continue", _generalTab2.ContinueDate, DBCommon.DBTypeEnum.DateTime)

        DBCommon.SetDbValue(row, "registryclose_date", _additionalTab.CreditorRegistryCloseDate, DBCommon.DBTypeEnum.DateTime)

        ' An empty contact id means no registry holder was chosen, so both owner columns are
        ' nulled. With a holder, owner_info is stored as Json.NET text only when RegistryOwner
        ' exists and is not IsEmpty.
        If _additionalTab.CreditorRegistryHolder.ContactId = Guid.Empty Then
            row.Setowner_contact_idNull()
            row.Setowner_infoNull()
        Else
            DBCommon.SetDbValue(row, "owner_contact_id", Util.FormatGuid(_additionalTab.CreditorRegistryHolder.ContactId), DBCommon.DBTypeEnum.Guid)
            If _additionalTab.CreditorRegistryHolder.RegistryOwner Is Nothing OrElse _additionalTab.CreditorRegistryHolder.RegistryOwner.IsEmpty Then
                row.Setowner_infoNull()
            Else
                DBCommon.SetDbValue(row, "owner_info", JsonConvert.SerializeObject(_additionalTab.CreditorRegistryHolder.RegistryOwner), DBCommon.DBTypeEnum.String)
            End If
        End If

        DBCommon.SetDbValue(row, "contact_id", Util.FormatGuid(_generalTab2.Court.ContactId), DBCommon.DBTypeEnum.Guid)
        ' rosreestr_id follows the same rule: it is null when no contact is chosen.
        If _additionalTab.Rosreestr.ContactId = Guid.Empty Then
            row.Setrosreestr_idNull()
        Else
            DBCommon.SetDbValue(row, "rosreestr_id", Util.FormatGuid(_additionalTab.Rosreestr.ContactId), DBCommon.DBTypeEnum.Guid)
        End If

        DBCommon.SetDbValue(row, "judge_name", _generalTab2.Judge.Title, DBCommon.DBTypeEnum.String)

        ' When the declarant type is the debtor itself ("Должник"), the declarant id and name are
        ' both blanked. Otherwise the name always comes from Title, and the id is blank only when
        ' no contact is chosen.
        If _generalTab2.Declarant.ContactType = "Должник" Then
            DBCommon.SetDbValue(row, "declarant_id", "", DBCommon.DBTypeEnum.Guid)
            DBCommon.SetDbValue(row, "declarant_name", String.Empty, DBCommon.DBTypeEnum.String)
        Else
            If _generalTab2.Declarant.ContactId = Guid.Empty Then
                DBCommon.SetDbValue(row, "declarant_id", "", DBCommon.DBTypeEnum.Guid)
            Else
                DBCommon.SetDbValue(row, "declarant_id", _generalTab2.Declarant.ContactId.ToString, DBCommon.DBTypeEnum.Guid)
            End If
            DBCommon.SetDbValue(row, "declarant_name", _generalTab2.Declarant.Title, DBCommon.DBTypeEnum.String)
        End If

        DBCommon.SetDbValue(row, "newspaper_no", _publishInfoTab2.NewsPaperNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "poster_no", _publishInfoTab2.NewsPaperMessageNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "publication_date", _publishInfoTab2.NewsPaperPublishDate, DBCommon.DBTypeEnum.DateTime)
        'Если нашу функцию вызываем только если есть что перезаписать
        If Not String.IsNullOrEmpty(_publishInfoTab2.NewsPaperPublishDate) Then NotifyFirstMeeting(row)
        ' This must come after publication_date is set above, because NotifyFirstMeeting checks
        ' Ispublication_dateNull on this same row.
        DBCommon.SetDbValue(row, "newspaper_contact_id", _publishInfoTab2.NewsPaper.ContactId.ToString, DBCommon.DBTypeEnum.Guid)

        DBCommon.SetDbValue(row, "ensurence_dop_name", _additionalTab.InsuranceCompanyAdditional, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "ensurence_dop_number", _additionalTab.InsuranceDateNumberAdditional, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(row, "managerfee", _additionalTab.ManagerFee, DBCommon.DBTypeEnum.Decimal)
        DBCommon.SetDbValue(row, "managerfee_date", _additionalTab.ManagerFeeDate, DBCommon.DBTypeEnum.DateTime)


        DBCommon.SetDbValue(row, "mask_mail_in", _additionalTab.MaskMailIn, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "mask_mail_out", _additionalTab.MaskMailOut, DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(row, "fedresurs_date", _publishInfoTab2.FedresursPublishDate, DBCommon.DBTypeEnum.DateTime)
        DBCommon.SetDbValue(row, "fedresurs_number", _publishInfoTab2.FedresursMessageNumber, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "inventory_data", _additionalTab.InventoryInfo, DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "estimate_data", _additionalTab.EstimateInfo, DBCommon.DBTypeEnum.String)


        ' appeals and measure are stored with JavaScriptSerializer, while owner_info uses
        ' Json.NET. Measure items are first converted by ToDataMeasureInfos.
        DBCommon.SetDbValue(row, "appeals", (New Web.Script.Serialization.JavaScriptSerializer).Serialize(_appeals), DBCommon.DBTypeEnum.String)
        DBCommon.SetDbValue(row, "measure", (New Web.Script.Serialization.JavaScriptSerializer).Serialize(ToDataMeasureInfos(_measureItems)), DBCommon.DBTypeEnum.String)

        DBCommon.SetDbValue(row, "manager_email", _publishInfoTab2.ManagerEmail, DBCommon.DBTypeEnum.String)
        ' These two columns are not taken from the tabs. They are copied from the first row of the
        ' loaded _procedureDataSet, so they carry over unchanged, and that dataset must hold at
        ' least one row.
        DBCommon.SetDbValue(row, "project_group_id", _procedureDataSet.ManagerProcedure(0).project_group_id, DBCommon.DBTypeEnum.Number)
        DBCommon.SetDbValue(row, "info_about_deposit", _procedureDataSet.ManagerProcedure(0).info_about_deposit, DBCommon.DBTypeEnum.String)

        Return row
    End Function

    ''' <summary>
    ''' Does nothing unless the row is an ObservationNew procedure with a publication date. It opens
    ''' its own connection from config and passes the row, _deptorRow and the current user id to
    ''' MessageBO.CheckFirstMeetingForRi.
    ''' </summary>
    Private Sub NotifyFirstMeeting(row As ManagerProcedureDS.ManagerProcedureRow)
        Try
            If row.procedure_id <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew) Then
                Return
            End If
            If row.Ispublication_dateNull Then
                Return
            End If
            Dim conn As IDbConnection = DB.GetConnectionByConfig()
            DB.OpenDbConnection(conn)

            MessageBO.CheckFirstMeetingForRi(row, _deptorRow, WorkspaceState.CurrentUser.Id, conn)
            conn.Close()
        Catch ex As Exception
            ' Any failure is logged and swallowed, so filling the row goes on even when the
            ' meeting notice cannot be updated.
            _log.Error("Произошла ошибка при обновлении уведомления о собрании", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Reads the target procedure row by manProcId and the existing accounts of sourceManProcId.
    ''' When the source has no accounts, or _formMode is 1, three fresh accounts are created.
    ''' Otherwise each source account is copied with its start balance into _manProcId.
    ''' </summary>
    Private Sub InitializeAccounts(sourceManProcId As Guid, manProcId As Guid)
        Dim procedureRow = ManagerProcedureBO.GetByManProcId(manProcId).ManagerProcedure(0)
        Dim accounts As OBVEVO.Data.AccountDS = OBVEVO.Data.BO.AccountBO.GetAll(sourceManProcId, Nothing, Nothing)
        If accounts.Account.Count = 0 OrElse _formMode = 1 Then
            CreateMainAccount(procedureRow, accounts)
            CreateCashAccount(procedureRow, accounts)
            CreateOwnFundsAccount(procedureRow, accounts)
        Else
            For Each accountRow In accounts.Account
                AccountBO.CopyAccountWithStartBalance(accountRow, _manProcId)
            Next
            ' These checks look at the source accounts, so a standard account is added only when
            ' the source had no account of that kind. The kinds are main (is_main), cash (group 2,
            ' not main) and own funds (group 0, not main).
            If accounts.Account.FirstOrDefault(Function(u) u.is_main = True) Is Nothing Then
                CreateMainAccount(procedureRow, accounts)
            End If
            If accounts.Account.FirstOrDefault(Function(u) u.is_main = False AndAlso u.account_group = 2) Is Nothing Then
                CreateCashAccount(procedureRow, accounts)
            End If
            If accounts.Account.FirstOrDefault(Function(u) u.is_main = False AndAlso u.account_group = 0) Is Nothing Then
                CreateOwnFundsAccount(procedureRow, accounts)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Creates the main account: group 1, in reports, flagged is_main. The new row is added to the
    ''' shared dataset before AccountBO.Create runs on the whole dataset with a zero amount.
    ''' </summary>
    Private Sub CreateMainAccount(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal accounts As OBVEVO.Data.AccountDS)
        Dim res = AccountBO.NewAccountRow(accounts)
        res.manproc_id = procedureRow.manproc_id
        res.inreport = True
        res.account_name = "Основной"
        res.account_group = 1
        res.is_main = True
        res.is_show_in_accounting_summary = True
        accounts.Account.AddAccountRow(res)
        AccountBO.Create(accounts, Decimal.Zero, Nothing)
    End Sub


    ''' <summary>
    ''' Creates the cash account: group 2, in reports, not main. It is added to the same shared
    ''' dataset before Create runs.
    ''' </summary>
    Private Sub CreateCashAccount(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal accounts As OBVEVO.Data.AccountDS)
        Dim res = AccountBO.NewAccountRow(accounts)
        res.manproc_id = procedureRow.manproc_id
        res.inreport = True
        res.account_name = "Касса"
        res.account_group = 2
        res.is_main = False
        res.is_show_in_accounting_summary = True
        accounts.Account.AddAccountRow(res)
        AccountBO.Create(accounts, Decimal.Zero, Nothing)
    End Sub


    ''' <summary>
    ''' Creates the account for the manager's own funds: group 0, not main. inreport is False, so it
    ''' is kept out of reports, but it still shows in the accounting summary.
    ''' </summary>
    Private Sub CreateOwnFundsAccount(ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal accounts As OBVEVO.Data.AccountDS)
        Dim res = AccountBO.NewAccountRow(accounts)
        res.manproc_id = procedureRow.manproc_id
        res.inreport = False
        res.account_name = "Собственные средства АУ"
        res.account_group = 0
        res.is_main = False
        res.is_show_in_accounting_summary = True
        accounts.Account.AddAccountRow(res)
        AccountBO.Create(accounts, Decimal.Zero, Nothing)
    End Sub

    ''' <summary>
    ''' Absent-debtor procedures, old and new types, get no fee claims. For all others, the claim
    ''' contact is found by the manager's INN.
    ''' </summary>
    Private Sub SyncCurrentRequirements(ByVal row As ManagerProcedureDS.ManagerProcedureRow)
        If row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew) OrElse row.procedure_id = DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtor) Then Return
        ' Создание текущего требования на вознаграждение АУ
        Dim ds = ManagerBO.GetById(_managerId)
        Dim contactDt = ContactBO.GetContactByInn(ds.Manager(0).inn).Contact
        Dim claimContact As ContactDS.ContactRow
        If contactDt.Rows.Count = 0 Then
            ' With no contact for that INN, one is built from the manager record inside a
            ' ReadCommitted transaction on the shared DB.g_Connection. The new record is logged
            ' against _manProcId.
            Dim trans = DB.g_Connection.BeginTransaction(IsolationLevel.ReadCommitted)
            Dim contactData = ContactBO.GetById(ContactBO.CreateContactOnBasisManager(ds.Manager(0), trans), trans, Nothing)
            ContactController.AddLogsForDataSet(contactData, "Создана запись ", _manProcId, Nothing)
            claimContact = contactData.Contact(0)
        Else
            claimContact = contactDt(0)
        End If

        Dim managerFeeDate = _additionalTab.ManagerFeeDate
        Dim beginAssignresdateFoundation = _generalTab2.ManagerAssingFoundation.ResoluteDate
        Dim beginAssignDateFoundation = _generalTab2.ManagerAssingFoundation.DocDate
        Dim beginResdateFoundation = _generalTab2.BeginFoundation.ResoluteDate
        Dim beginDateFoundation = _generalTab2.BeginFoundation.DocDate
        Dim continueDate = _generalTab2.ContinueDate
        Dim finishDate = _generalTab2.FinishDate

        ' The period start uses the first date that is not empty, in this order: fee date,
        ' assignment resolution, assignment document, begin resolution, begin document. If all are
        ' empty, dateFrom keeps its default DateTime value.
        Dim dateFrom As DateTime
        If Not String.IsNullOrEmpty(managerFeeDate) Then
            dateFrom = Util.ParseDate(managerFeeDate)
        ElseIf Not String.IsNullOrEmpty(beginAssignresdateFoundation) Then
            dateFrom = Util.ParseDate(beginAssignresdateFoundation)
        ElseIf Not String.IsNullOrEmpty(beginAssignDateFoundation) Then
            dateFrom = Util.ParseDate(beginAssignDateFoundation)
        ElseIf Not String.IsNullOrEmpty(beginResdateFoundation) Then
            dateFrom = Util.ParseDate(beginResdateFoundation)
        ElseIf Not String.IsNullOrEmpty(beginDateFoundation) Then
            dateFrom = Util.ParseDate(beginDateFoundation)
        End If

        ' The period end prefers the continuation date over the finish date.
        Dim dateTo As DateTime
        If Not String.IsNullOrEmpty(continueDate) Then
            dateTo = Util.ParseDate(continueDate)
        ElseIf Not String.IsNullOrEmpty(finishDate) Then
            dateTo = Util.ParseDate(finishDate)
        End If

        ' Приводим сумму вознаграждения к Decimal
        Dim amount As Decimal
        ' A fee that cannot be parsed counts as zero. TryParse uses the current culture, so the
        ' decimal separator depends on the machine.
        If Decimal.TryParse(_additionalTab.ManagerFee, amount) = False Then
            amount = Decimal.Zero
        End If

        ' Continuation branch: a zero or negative fee stops with a notice, so no claims are
        ' created.
        If Not String.IsNullOrEmpty(continueDate) Then


            If amount <= Decimal.Zero Then
                Alert.Info(Me, "Вознаграждение АУ составляет 0,00, поэтому записи о вознаграждении АУ в разделе Текущие требования не будут создаваться автоматически.")
                Exit Sub
            End If

            ' Если в процессе редактирования изменилась дата продления
            If _continueDate = Nothing AndAlso Not Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?") Then
                ' A _continueDate of Nothing means no continuation date was stored before; the
                ' user must confirm before claims are created.
                Exit Sub
            End If

            ' Если в процессе редактирования изменилась дата продления
            If _continueDate <> Nothing Then
                ' If the stored continuation date is later than the new one, the procedure was
                ' shortened, so the user is told and nothing is created. If it is earlier, only
                ' the added span is billed, starting from the old continuation date.
                If _continueDate > Util.ParseDate(continueDate) Then
                    Alert.Info(Me, "Дата продления процедуры изменилась, но записи о вознаграждениях АУ не были созданы. Проверьте корректность данных в разделе Текущие требования")
                    Exit Sub
                ElseIf _continueDate < Util.ParseDate(continueDate) Then

                    If Not Alert.YesNo(Me, "Дата продления процедуры изменилась. Создать дополнительные записи о вознаграждении АУ в разделе Текущие требования?") Then
                        Exit Sub
                    End If
                    dateFrom = _continueDate
                End If
            ElseIf Not String.IsNullOrEmpty(managerFeeDate) AndAlso Util.ParseDate(managerFeeDate) > Util.ParseDate(finishDate) Then ''Если даты отличаются
                ' With no stored continuation date, billing starts at the fee date or the
                ' assignment date when either is later than finishDate. Otherwise it starts at
                ' finishDate, unless _feeCleared is set, in which case the earlier dateFrom stays.
                dateFrom = Util.ParseDate(managerFeeDate)
            ElseIf Not String.IsNullOrEmpty(beginAssignDateFoundation) AndAlso Util.ParseDate(beginAssignDateFoundation) > Util.ParseDate(finishDate) Then ''Если даты отличаются
                dateFrom = Util.ParseDate(beginAssignDateFoundation)
            ElseIf Not _feeCleared Then
                dateFrom = Util.ParseDate(finishDate)
            End If

            ' In the continuation branch, the end is always the continuation date.
            dateTo = Util.ParseDate(continueDate)
        ElseIf Not String.IsNullOrEmpty(finishDate) Then
            dateTo = Util.ParseDate(finishDate)
        End If

        ' Claims are created only when start and end fall in different months. A period inside one
        ' month creates nothing and skips the refresh.
        If dateFrom.Year <> dateTo.Year OrElse dateFrom.Month <> dateTo.Month Then
            Try
                ' The first month is prorated by the days from dateFrom.Day through the month end,
                ' inclusive. For example, a fee of 30000 starting on the 11th of a 30-day month
                ' gives 30000/30*20 = 20000. The last month counts dateTo.Day - 1 days, so the end
                ' day is excluded. For example, dateTo on the 16th of a 31-day month with a fee of
                ' 31000 gives 31000/31*15 = 15000.
                For Each date_from In Util.GetMonthsBetweenTwoDate(dateFrom, dateTo)
                    If date_from.Year <> dateFrom.Year OrElse date_from.Month <> dateFrom.Month Then
                        If date_from.Year <> dateTo.Year OrElse date_from.Month <> dateTo.Month Then
                            ' Months strictly between the first and last month get the full fee.
                            CreateCreditorClaim(claimContact, 0, 11, row, date_from, Convert.ToDouble(amount), dateTo)
                            Continue For
                        End If
                    End If

                    Dim sumAmount As Decimal
                    If date_from.Year = dateFrom.Year AndAlso date_from.Month = dateFrom.Month Then
                        sumAmount = amount / DateTime.DaysInMonth(date_from.Year, date_from.Month) * (DateTime.DaysInMonth(dateFrom.Year, dateFrom.Month) - dateFrom.Day + 1)
                    Else
                        sumAmount = amount / DateTime.DaysInMonth(date_from.Year, date_from.Month) * (dateTo.Day - 1)
                    End If

                    ' Для случая, когда дата окончания равна 1го числу мы не должны учитывать этот день и не создавать новую запись
                    If date_from.Year = dateTo.Year AndAlso date_from.Month = dateTo.Month AndAlso dateTo.Day = 1 Then
                        ' An end date on the 1st leaves no billable days in the last month, so no
                        ' claim is made for it.
                        Continue For
                    End If

                    CreateCreditorClaim(claimContact, 0, 11, row, date_from, Convert.ToDouble(sumAmount), dateTo)
                Next
            Catch ex As Exception
                ' An error stops the loop, but claims already created stay in place; the error is
                ' only shown to the user.
                Alert.Error("Ошибка при создании текущего требования", ex, Nothing)
            End Try

            ' The refresh runs after the loop, even if claim creation failed partway.
            AMABaseController.Instance.DoCommand("Refresh")
        End If
    End Sub
End Class
End Namespace
