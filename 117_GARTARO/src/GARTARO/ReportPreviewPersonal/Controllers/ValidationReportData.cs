/*
 * Checks a bankruptcy manager's report model for missing or inconsistent data and turns each gap
 * into a ReportValidationInfo whose DisplayText is shown to the user. GetValidationInfos is the
 * single entry point: it runs the group checks in a fixed order and merges their results with
 * AddValidationData. Each group method either returns null or fans out to single-field checks. A
 * single-field check returns null when there is nothing to report, so a null result means no
 * finding rather than an error. Checks read the model only and share no state between calls.
 */
namespace GARTARO.ReportPreviewPersonal.Controllers;
using GARTARO.ReportPreviewPersonal.Models.ValidationReport;
using GARTARO.ReportPreviewPersonal.Report;
using GARTARO.ReportPreviewPersonal.Report.Models;
using GARTARO.ReportPreviewPersonal.Report.Models.Settings;
using OBVEVO.Common;
using OBVEVO.Domain.ManagerReportPreview.RestructuringPlan;
using System;
using System.Collections.Generic;
using System.Linq;

public class ValidationReportData
{
    /// <summary>
    /// The order of calls here is the order of findings in the returned list. Debtor, manager,
    /// procedure, team, appeal, spouse and creditor-claim checks always run. The sold-objects and
    /// account-period checks run only when IsRIOrUD holds. The first-meeting and restructuring-plan
    /// checks run only when IsRD holds. reportSettings is used only by the spouse checks.
    /// </summary>
    public static List<ReportValidationInfo> GetValidationInfos(Информация_для_отчета_АУ reportModel, ManagerReportSettings reportSettings)
    {
        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        validationInfos.AddValidationData(DebtorValidations(reportModel));
        validationInfos.AddValidationData(ManagerValidations(reportModel));
        validationInfos.AddValidationData(ManagerProcedureValidations(reportModel));
        validationInfos.AddValidationData(ManagerProcedureTeamValidations(reportModel));
        validationInfos.AddValidationData(ManagerAppealValidations(reportModel));
        validationInfos.AddValidationData(SpouseValidations(reportModel, reportSettings));
        validationInfos.AddValidationData(CurrentCreditorClaimFirstQueueIsMissing(reportModel));
        validationInfos.AddValidationData(CreditorClaimMissing(reportModel));

        if (reportModel.IsRIOrUD())
        {
            validationInfos.AddValidationData(ThereIsNoInfoAboutReceiptFundsWithSoldObjectsKM(reportModel));
            validationInfos.AddValidationData(DebtorAccountPeriodOfReceiptOfFunds(reportModel));
        }

        if (reportModel.IsRD())
        {
            validationInfos.AddValidationData(ThereIsNoInfoAboutFirstMeetingCreditors(reportModel));
            validationInfos.AddValidationData(RestructuingPlanConfirmantionDateIsMissing(reportModel));
        }

        return validationInfos;
    }

    /// <summary>
    /// Returns null instead of an empty list when the model or its debtor is absent. Otherwise it
    /// collects the four debtor field checks, each of which reports only an empty or null field.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> DebtorValidations(Информация_для_отчета_АУ? reportModel)
    {
        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        if (reportModel == null || reportModel.Должник == null) { return null!; }

        validationInfos.AddValidationData(DebtorINN(reportModel.Должник));
        validationInfos.AddValidationData(DebtorSNILS(reportModel.Должник));
        validationInfos.AddValidationData(DebtorDateOfBirth(reportModel.Должник));
        validationInfos.AddValidationData(DebtorPlaceOfBirth(reportModel.Должник));

        return validationInfos;
    }

    /// <summary>
    /// The debtor INN, SNILS, birth date and birth place checks share one shape: null for a missing
    /// debtor or a filled field, otherwise a fixed message. A whitespace-only value counts as
    /// filled here, because string.IsNullOrEmpty is used.
    /// </summary>
    public static ReportValidationInfo DebtorINN(Должник? debtor)
    {
        if (debtor == null || !string.IsNullOrEmpty(debtor.ИНН)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указан ИНН должника" };
    }

    public static ReportValidationInfo DebtorSNILS(Должник? debtor)
    {
        if (debtor == null || !string.IsNullOrEmpty(debtor.СНИЛС)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указан СНИЛС должника" };
    }

    public static ReportValidationInfo DebtorDateOfBirth(Должник? debtor)
    {
        if (debtor == null || !string.IsNullOrEmpty(debtor.Дата_рождения)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указана дата рождения должника" };
    }

    public static ReportValidationInfo DebtorPlaceOfBirth(Должник? debtor)
    {
        if (debtor == null || !string.IsNullOrEmpty(debtor.Место_рождения)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указано место рождения должника" };
    }

    /// <summary>
    /// The guard tests the debtor, not the manager. The manager-specific null handling is left to
    /// each called check.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> ManagerValidations(Информация_для_отчета_АУ? reportModel)
    {
        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        if (reportModel == null || reportModel.Должник == null) { return null!; }

        validationInfos.AddValidationData(ManagerInsuranceMissing(reportModel));
        validationInfos.AddValidationData(ManagerEmailAddress(reportModel.Арбитражный_управляющий));
        validationInfos.AddValidationData(ManagerCorrespondenceAddress(reportModel.Арбитражный_управляющий));

        return validationInfos;
    }

    /// <summary>
    /// The finding is built first and returned on every failure path. Null is returned only when
    /// some insurance ends on or after the report date. An absent or empty insurance string, an
    /// empty parsed list, or any exception from parsing or date conversion all produce the finding.
    /// If dateReport is null, every lifted &gt;= comparison is false, so the finding is returned as
    /// well.
    /// </summary>
    public static ReportValidationInfo ManagerInsuranceMissing(Информация_для_отчета_АУ? reportModel)
    {
        ReportValidationInfo validationInfo = new ReportValidationInfo { DisplayText = "не указан действующий договор страхования ответственности АУ" };

        if (reportModel == null || reportModel.Арбитражный_управляющий == null || string.IsNullOrEmpty(reportModel.Арбитражный_управляющий.Страховки))
        { return validationInfo; }

        try
        {
            var insurances = OBVEVO.Domain.Manager.DataInsurance.GetList(reportModel.Арбитражный_управляющий.Страховки);

            if (!insurances.Any()) { return validationInfo; }

            DateTime? dateReport = reportModel.Дата_отчета.GetDateTimeOrDateNow();

            if (!insurances.Any(insurance => insurance.EndDate >= dateReport)) { return validationInfo; }
        }
        catch { return validationInfo; }

        return null!;
    }

    public static ReportValidationInfo ManagerEmailAddress(Управляющий? manager)
    {
        if (manager == null || !string.IsNullOrEmpty(manager.Электронная_почта)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указана электронная почта АУ" };
    }

    public static ReportValidationInfo ManagerCorrespondenceAddress(Управляющий? manager)
    {
        if (manager == null || !string.IsNullOrEmpty(manager.Адрес_корреспонденции)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указан адрес для направления корреспонденции АУ" };
    }

    /// <summary>
    /// Returns null only for a null model. The publication check always runs for a non-null model.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> ManagerProcedureValidations(Информация_для_отчета_АУ? reportModel)
    {
        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        if (reportModel == null) { return null!; }


        // && binds tighter than ||, so the duration check runs when either setting is on together
        // with its matching procedure type string.
        if (OBVEVO.Common.Settings.Instance.ManReportRIShowProcedureDuration && reportModel.Тип_процедуры == "Реализация имущества" ||
            OBVEVO.Common.Settings.Instance.ManReportUDShowProcedureDuration && reportModel.Тип_процедуры == "Умерший должник")
        {
            validationInfos.AddValidationData(ManagerProcedureWasCompletedOrNotExtended(reportModel));
        }

        validationInfos.AddValidationData(ManagerProcedureIntroductionPublication(reportModel));

        return validationInfos;
    }

    /// <summary>
    /// A missing case or dates block yields no finding. The extension date, when present, replaces
    /// the planned end date. For example, an end of 01.06 extended to 01.09 with a report dated
    /// 15.07 gives no finding, while a report dated 15.10 gives one. If endDate ends up null, the
    /// lifted &lt;= comparison is false and the finding is produced.
    /// </summary>
    public static ReportValidationInfo ManagerProcedureWasCompletedOrNotExtended(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel == null || reportModel.Судебное_дело == null || reportModel.Судебное_дело.Даты == null) { return null!; }

        DateTime? endDate = reportModel.Судебное_дело.Даты.Конец.GetDateTimeNullable();

        if (!string.IsNullOrEmpty(reportModel.Судебное_дело.Даты.Продлена_до))
        {
            endDate = reportModel.Судебное_дело.Даты.Продлена_до.GetDateTimeNullable();
        }

        DateTime? dateReport = reportModel.Дата_отчета.GetDateTimeOrDateNow();

        if (dateReport <= endDate) { return null!; }

        return new ReportValidationInfo { DisplayText = "отсутствует информация о продлении процедуры" };
    }

    /// <summary>
    /// All five publication fields must be non-empty for null to be returned. Because of the
    /// null-conditional chain, a null model or a missing publication also produces the finding. Any
    /// number of missing fields yields one message.
    /// </summary>
    public static ReportValidationInfo ManagerProcedureIntroductionPublication(Информация_для_отчета_АУ? reportModel)
    {
        if (!string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Дата_объявлениея))
        {
            if (!string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Номер_газеты))
            {
                if (!string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Номер_объявления))
                {
                    if (!string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Дата_объявления_ЕФРСБ))
                    {
                        if (!string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Номер_публикации_ЕФРСБ))
                        {
                            return null!;
                        }
                    }
                }
            }
        }

        return new ReportValidationInfo { DisplayText = "отсутствует информация о публикации сведений о введении процедуры" };
    }

    /// <summary>
    /// Null is returned for a null model or an empty specialist list. Otherwise there is one
    /// possible finding per specialist, in list order.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> ManagerProcedureTeamValidations(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Привлеченные_специалисты?.Специалисты?.Any() != true) { return null!; }

        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        foreach (Специалист managerProcedureTeam in reportModel.Привлеченные_специалисты.Специалисты)
        {
            validationInfos.AddValidationData(ManagerProcedureTeam(managerProcedureTeam));
        }

        return validationInfos;
    }

    /// <summary>
    /// Builds one message listing every missing item for this specialist, appending each through
    /// GetTextSeparatedByCommas, and returns null when nothing is missing.
    /// </summary>
    public static ReportValidationInfo ManagerProcedureTeam(Специалист managerProcedureTeam)
    {
        if (managerProcedureTeam == null) { return null!; }

        string missingData = "";

        // INN is required only when the specialist is not flagged as an individual.
        if (!managerProcedureTeam.Признак_физического_лица && string.IsNullOrEmpty(managerProcedureTeam.ИНН))
        { missingData = missingData.GetTextSeparatedByCommas("ИНН"); }

        if (string.IsNullOrEmpty(managerProcedureTeam.Характер_услуг))
        { missingData = missingData.GetTextSeparatedByCommas("вид услуг"); }

        if (string.IsNullOrEmpty(managerProcedureTeam?.Договор?.Дата))
        { missingData = missingData.GetTextSeparatedByCommas("дата заключения договора"); }

        // The contract term counts as missing only when start date, end date and end event are all
        // empty. Any one of them satisfies the check.
        if (string.IsNullOrEmpty(managerProcedureTeam?.Договор?.Срок?.Начало) &&
            string.IsNullOrEmpty(managerProcedureTeam?.Договор?.Срок?.Конец?.Дата) &&
            string.IsNullOrEmpty(managerProcedureTeam?.Договор?.Срок?.Конец?.Событие))
        { missingData = missingData.GetTextSeparatedByCommas("срок действия договора"); }

        if (string.IsNullOrEmpty(managerProcedureTeam?.Оплата?.Сведения_об_оплате))
        { missingData = missingData.GetTextSeparatedByCommas("размер вознаграждения"); }

        if (string.IsNullOrEmpty(missingData)) { return null!; }

        // The specialist's Наименование is inserted as is, so a null name leaves that part of the
        // text empty.
        string displayText = $"отсутствует информация о привлеченном специалисте ({managerProcedureTeam.Наименование!} не указаны следующие сведения: {missingData})";

        return new ReportValidationInfo { DisplayText = displayText };
    }

    /// <summary>
    /// Mirrors the team validations: null when there are no appeals, otherwise one possible finding
    /// per appeal.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> ManagerAppealValidations(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Жалобы_На_Действия_АУ?.Any() != true) { return null!; }

        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        foreach (Report.Models.Жалоба managerAppeal in reportModel.Жалобы_На_Действия_АУ)
        {
            validationInfos.AddValidationData(ManagerAppeal(managerAppeal));
        }

        return validationInfos;
    }

    /// <summary>
    /// Only the applicant, receipt date and content fields are checked. The accumulated names are
    /// written in a grammatical form that follows the "не указаны сведения о" prefix in the
    /// message.
    /// </summary>
    public static ReportValidationInfo ManagerAppeal(Report.Models.Жалоба managerAppeal)
    {
        if (managerAppeal == null) { return null!; }

        string missingData = "";

        if (string.IsNullOrEmpty(managerAppeal.Заявитель))
        { missingData = missingData.GetTextSeparatedByCommas("заявителе"); }

        if (string.IsNullOrEmpty(managerAppeal.Дата_поступления_жалобы))
        { missingData = missingData.GetTextSeparatedByCommas("дате поступления жалобы"); }

        if (string.IsNullOrEmpty(managerAppeal.Содержание))
        { missingData = missingData.GetTextSeparatedByCommas("сути жалобы"); }

        if (string.IsNullOrEmpty(missingData)) { return null!; }

        string displayText = $"отсутствует информация о поданной жалобе (не указаны сведения о {missingData})";

        return new ReportValidationInfo { DisplayText = displayText };
    }

    /// <summary>
    /// A contract-date check runs for every spouse. The marriage-date check runs once for all
    /// spouses, and only when the settings object is OtherDataRI or OtherDataUD with
    /// ShowMaritalStatusDebtor on. Null settings or any other type hit the default case and skip
    /// it.
    /// </summary>
    public static IEnumerable<ReportValidationInfo> SpouseValidations(Информация_для_отчета_АУ? reportModel, ManagerReportSettings? reportSettings)
    {
        if (reportModel?.Должник?.Супруги?.Any() != true) { return null!; }

        List<ReportValidationInfo> validationInfos = new List<ReportValidationInfo>();

        foreach (Report.Models.Супруг spouse in reportModel.Должник.Супруги)
        {
            validationInfos.AddValidationData(SpouseMarriageContractDate(spouse));
        }

        switch (reportSettings?.OtherDataSettings)
        {
            case OtherDataRI _ri:
                if (_ri.ShowMaritalStatusDebtor)
                {
                    // The earlier Any() guard ensures the model, debtor and spouse array are
                    // non-null here, which is what the null-forgiving operator relies on.
                    validationInfos.AddValidationData(SpouseMarriageDate(reportModel!.Должник.Супруги));
                }
                break;
            case OtherDataUD _ud:
                if (_ud.ShowMaritalStatusDebtor)
                {
                    validationInfos.AddValidationData(SpouseMarriageDate(reportModel!.Должник.Супруги));
                }
                break;
            default: break;
        }

        return validationInfos;
    }

    /// <summary>
    /// A finding is produced only when contract wording is present but its date has no value. With
    /// no wording the contract is treated as absent and nothing is reported.
    /// </summary>
    public static ReportValidationInfo SpouseMarriageContractDate(Report.Models.Супруг? spouse)
    {
        if (string.IsNullOrEmpty(spouse?.Брачный_договор_формулировка) || spouse.Брачный_договор_дата.HasValue) { return null!; }

        string displayText = $"отсутствует информация о дате брачного договора, заключенного с {spouse.ФИО_творительный_падеж}";

        return new ReportValidationInfo { DisplayText = displayText };
    }

    /// <summary>
    /// Collects every spouse whose marriage date is null into one combined message, so three
    /// spouses with two missing dates give a single finding naming both.
    /// </summary>
    public static ReportValidationInfo SpouseMarriageDate(Report.Models.Супруг[] spouses)
    {
        if (!spouses.Any()) { return null!; }

        string missingData = "";

        foreach (Report.Models.Супруг spouse in spouses)
        {
            if (spouse.Брак_заключен_дата == null)
            {
                missingData = missingData.GetTextSeparatedByCommas(spouse.ФИО_творительный_падеж!);
            }
        }

        if (string.IsNullOrEmpty(missingData)) { return null!; }

        string displayText = $"отсутствует информация о дате заключения брака с {missingData}";

        return new ReportValidationInfo { DisplayText = displayText };
    }

    /// <summary>
    /// Looks up the queue whose Номер_очереди is 11 and is satisfied only if that queue has at
    /// least one claim. A null model, missing queues or an empty list all produce the finding.
    /// </summary>
    public static ReportValidationInfo CurrentCreditorClaimFirstQueueIsMissing(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Сведения_о_текущих_требованиях?.Текущие_требования_очереди?.
            FirstOrDefault(queue => queue.Номер_очереди == 11)?.Список_требований?.Any() == true) { return null!; }

        return new ReportValidationInfo { DisplayText = "отсутствует информация о текущих обязательствах первой очереди" };
    }

    /// <summary>
    /// The != false guard returns null when the flag is true or null. The check continues only when
    /// the flag is explicitly false. The finding then requires the creditor claim list to be null
    /// or empty.
    /// </summary>
    public static ReportValidationInfo CreditorClaimMissing(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Судебное_дело?.Признак_заявитель_должник != false) { return null!; }

        if (reportModel?.Сведения_о_требованиях_кредиторов?.Список_требований_кредиторов?.Any() == true) { return null!; }

        return new ReportValidationInfo { DisplayText = "отсутствует информация о реестровых требованиях" };
    }

    /// <summary>
    /// Which procedure block is read depends only on whether Процедура_РИ is present; otherwise
    /// Процедура_УД is used. A finding needs at least one sold object together with no receipts on
    /// the main account. If neither block has sold objects, the result is null.
    /// </summary>
    public static ReportValidationInfo ThereIsNoInfoAboutReceiptFundsWithSoldObjectsKM(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Сведения_о_процедуре?.Процедура_РИ != null)
        {
            if (reportModel?.Сведения_о_процедуре?.Процедура_РИ?.Сведения_о_продаже_имущества?.Проданные_объекты_КМ?.Any() != true) { return null!; }

            if (reportModel?.Сведения_о_процедуре?.Процедура_РИ?.Поступления_на_основной_счет?.Any() == true) { return null!; }
        }
        else
        {
            if (reportModel?.Сведения_о_процедуре?.Процедура_УД?.Сведения_о_продаже_имущества?.Проданные_объекты_КМ?.Any() != true) { return null!; }

            if (reportModel?.Сведения_о_процедуре?.Процедура_УД?.Поступления_на_основной_счет?.Any() == true) { return null!; }
        }

        return new ReportValidationInfo
        { DisplayText = "отсутствует информация о поступлении денежных средств (некоторые объекты конкурсной массы были реализованы, предположительно должны быть зарегистрированы поступления денежных средств)" };
    }

    /// <summary>
    /// Only the first debtor account is examined. Later accounts with an empty reporting period are
    /// not reported.
    /// </summary>
    public static ReportValidationInfo DebtorAccountPeriodOfReceiptOfFunds(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Должник?.Счета_должника?.Any() != true ||
            !string.IsNullOrEmpty(reportModel.Должник.Счета_должника[0].Отчётный_период)) { return null!; }

        return new ReportValidationInfo { DisplayText = "не указан отчетный период, за который поступили денежные средства (раздел 4.1 отчета)" };
    }

    /// <summary>
    /// An empty or unparseable publication date means no finding. DateTime.TryParse follows the
    /// current culture. The deadline adds two months and then 60 days to the publication date, so a
    /// publication on 10 March gives 10 May and then 9 July. A finding appears only when the report
    /// date is after that deadline and no creditor meetings are recorded.
    /// </summary>
    public static ReportValidationInfo ThereIsNoInfoAboutFirstMeetingCreditors(Информация_для_отчета_АУ? reportModel)
    {
        if (string.IsNullOrEmpty(reportModel?.Формирование_реестра?.Публикация_о_введении?.Дата_объявлениея)) { return null!; }

        DateTime? datePublication;

        if (DateTime.TryParse(reportModel.Формирование_реестра.Публикация_о_введении.Дата_объявлениея, out DateTime result))
        {
            datePublication = result;
        }
        else { return null!; }

        DateTime firstMonthAfterPublicationDate = datePublication.Value.AddMonths(2);
        DateTime deadlineForFirstMeetingCreditors = firstMonthAfterPublicationDate.AddDays(60);
        DateTime? dateReport = reportModel.Дата_отчета.GetDateTimeOrDateNow();

        if (dateReport <= deadlineForFirstMeetingCreditors) { return null!; }

        if (reportModel.Собрания?.Собрания_кредиторов?.Any() == true) { return null!; }

        return new ReportValidationInfo { DisplayText = "отсутствует информация о проведении первого собрания кредиторов (срок для его проведения истек)" };
    }

    /// <summary>
    /// A parseable approval date, or a missing plan, means no finding. TryParse also returns false
    /// for a null date string, so that case continues. Without a date, the finding is produced only
    /// when the plan has some content: non-blank other information or at least one measure. An
    /// entirely empty plan is not reported.
    /// </summary>
    public static ReportValidationInfo RestructuingPlanConfirmantionDateIsMissing(Информация_для_отчета_АУ? reportModel)
    {
        if (reportModel?.Сведения_о_процедуре?.Процедура_РД?.План_реструктуризации == null) { return null!; }

        if (DateTime.TryParse(
            reportModel.Сведения_о_процедуре.Процедура_РД.План_реструктуризации.Дата_утверждения,
            out DateTime resultDate))
        {
            return null!;
        }

        string otherInformation = reportModel.Сведения_о_процедуре.Процедура_РД.План_реструктуризации.Иная_информация;

        Measure[] measures = reportModel.Сведения_о_процедуре.Процедура_РД.План_реструктуризации.Список_мер;

        if (string.IsNullOrWhiteSpace(otherInformation))
        {
            if (measures == null || measures.Length == 0)
            {
                return null!;
            }
        }

        return new ReportValidationInfo { DisplayText = "отсутствует дата утверждения плана реструктуризации" };
    }
}
