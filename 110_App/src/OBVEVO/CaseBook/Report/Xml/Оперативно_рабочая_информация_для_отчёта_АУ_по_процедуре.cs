/*
 * Defines a tree of plain data classes that carries a report on a bankruptcy procedure, rooted at
 * a class that XmlSerializer maps to one root element in the "myNamespace" namespace. Nested
 * classes become nested elements, and arrays become repeated child elements. Most values are kept
 * as strings, so dates and sums arrive already formatted. The only behaviour lives in two places:
 * the root's date property, which converts through XMLModelDateHelper, and
 * DebtorBankAccount.SetMeasureAndResult, which builds report text from a dataset row. The flat
 * "Json" classes and the Debt* classes are further shapes with the same kinds of values.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using OBVEVO.CaseBook.Xml;

namespace OBVEVO.CaseBook.Report.Xml
{
    /// <summary>
    /// Serializable plus XmlRoot fix the root element name and namespace. The child element names
    /// come from the property names, so renaming a property changes the XML that readers of this
    /// report expect.
    /// </summary>
    [Serializable]
    [XmlRoot("Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре", Namespace = "myNamespace")]
    public class Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре
    {
        public string Схема { get; set; }
        /// <summary>
        /// Backing field for Дата_отчета; the report date is held as a nullable DateTime, while the
        /// serialized form is a string.
        /// </summary>
        private DateTime? _date;
        /// <summary>
        /// XmlSerializer reads and writes this string property, not _date. A value set here goes
        /// through XMLModelDateHelper.SetDate, and reading it back goes through GetDateString, so
        /// which formats round-trip depends on that helper.
        /// </summary>
        public string Дата_отчета
        {
            get { return XMLModelDateHelper.GetDateString(_date); }
            set { _date = XMLModelDateHelper.SetDate(value); }
        }
        public string Тип_процедуры { get; set; }
        public Управляющий Арбитражный_управляющий { get; set; }
        public Должник Должник { get; set; }
        public СуденоеДело Судебное_дело { get; set; }
        public Специалист[] Привлеченные_специалисты { get; set; }
        public Жалоба[] Жалобы_На_Действия_АУ { get; set; }
        /// <summary>
        /// Array properties left null are omitted by XmlSerializer, while an empty array produces
        /// no child items; either way, consumers should allow for a missing list.
        /// </summary>
        public Группа_мер[] Меры { get; set; }
        public Реестр Реестродержатель { get; set; }
        public НиРД НиРД { get; set; }
        public КПиРИ КПиРИ { get; set; }
    }

    /// <summary>
    /// Groups the expenses, the estate, the inventory and valuation notes, incoming money,
    /// receivables, employees and the Субсидиарка claims under one element of the root.
    /// </summary>
    public class КПиРИ
    {
        public Группа_расходов[] Расходы { get; set; }
        public КонкурснаяМасса Конкурсная_масса { get; set;}
        public string Инвентаризация_имущества { get; set; }
        public string Оценка_имущества { get; set; }
        public Поступление[] Поступившие_денежные_средства { get; set; }
        public Задолженность[] Дебиторская_задолженность { get; set; }
        public Работники Работники { get; set; }
        public Субсидиарка[] Субсидиарка { get; set; }
    }

    /// <summary>
    /// Holds the financial analysis and the creditors' meeting data as one child element of the
    /// root.
    /// </summary>
    public class НиРД
    {
        public Финанализ Финанализ { get; set; }
        public Собрание Собрание_кредиторов { get; set; }
    }

    /// <summary>
    /// Страхование and Доп_страхование share one type, so a second insurance contract is stored in
    /// the same shape as the first.
    /// </summary>
    public class Управляющий
    {
        public string Фамилия { get; set; }
        public string Имя { get; set; }
        public string Отчество { get; set; }
        public string ИНН { get; set; }
        public string Адрес_корреспонденции { get; set; }
        public СРО СРО { get; set; }
        public Страхование Страхование { get; set; }
        public Страхование Доп_страхование { get; set; }
    }

    /// <summary>
    /// Inherits every field of Управляющий and adds two strings. Code that needs the extra fields
    /// must create this subclass rather than the base type.
    /// </summary>
    public class ManagerInsurance : Управляющий
    {
        //замена  инфо о страховке от управляющего
        public string Страховки { get; set; }
        //место составления
        public string Место_составления { get; set; }
    }

    public class СРО
    {
        public string Название { get; set; }
        public string Адрес { get; set; }
        public string ИНН { get; set; }
        public string ЕГРСРОАУ { get; set; }
    }

    public class Страхование
    {
        public string Страховщик { get; set; }
        public string ИНН { get; set; }
        public string Договор { get; set; }

    }

    /// <summary>
    /// Organisation-style debtor record whose fields are all free strings; the ИНН and ОКВЭД values
    /// are not checked here.
    /// </summary>
    public class Должник
    {
        public string Наименование { get; set; }
        public string Сокращенное_наименование { get; set; }
        public string ИНН { get; set; }
        public string ОКВЭД { get; set; }
        public string Категория { get; set; }
        public string Юридический_адрес { get; set; }
        public string Почтовый_адрес { get; set; }

    }

    /// <summary>
    /// Adds person-level fields such as the birth date, birth place, СНИЛС and a second form of the
    /// name to the base debtor record. The birth date stays a string like the other dates in this
    /// file.
    /// </summary>
    public class DebtorExtended : Должник
    {
        public string НаименованиеРод { get; set; }
        public string Наименование_без_предыдущего_ФИО { get; set; }
        public string Дата_рождения { get; set; }
        public string Место_рождения { get; set; }
        public string СНИЛС { get; set; }
    }

    /// <summary>
    /// Flat record for one debtor bank card. MeasuresTaken and Result are plain settable strings,
    /// unlike the computed pair on DebtorBankAccount.
    /// </summary>
    public class DebtorBankCard
    {
        public string BankName { get; set; }
        public string BankAddress { get; set; }
        public string Number { get; set; }
        public string Validity { get; set; }
        public string MeasuresTaken { get; set; }
        public string Result { get; set; }
    }
    /// <summary>
    /// Bank account row for the report. The type, balance and bank details are set by callers, and
    /// the two text columns are filled by SetMeasureAndResult.
    /// </summary>
    public class DebtorBankAccount
    {
        public string BankName { get; set; }
        public string BankAddress { get; set; }
        public string AccountType { get; set; }
        public string AccountBalance { get; set; }

        /// <summary>
        /// The private setters mean only SetMeasureAndResult can fill these. XmlSerializer writes
        /// only properties with public setters, so it would skip these two.
        /// </summary>
        public string MeasuresTaken { get; private set; }
        public string Result { get; private set; }

        /// <summary>
        /// Derives the report text for one account from its dataset row. The account type picks the
        /// action text, and the ended and locked flags then override Result.
        /// </summary>
        public void SetMeasureAndResult(AccountDataSet.ACCOUNTRow row)
        {
            // Both fields are cleared first, so a second call on the same object never keeps text
            // from an earlier row.
            MeasuresTaken = String.Empty;
            Result = String.Empty;
            // Rows with no type or a type of 0 get a request to block the account, if it is
            // locked, or to close it. Either way the request also asks to move the balance to the
            // main account, and Result stays empty here.
            if(row.IsACCOUNT_TYPENull() || row.ACCOUNT_TYPE == 0)
            {
                if (row.IS_ACCOUNT_LOCKED)
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет и перенести остаток на Основной счет";
                else
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет и перенести остаток на Основной счет";

            }
            else if (row.ACCOUNT_TYPE == (int)global::GARTARO.Data.CS.ImportBankStatement.Model.AccountTypeEnum.BASE)
            {
                // For the main account, the notice is recorded whatever the flags say. The "chosen
                // as main" result is set only when the account is neither locked nor ended,
                // because the overrides below supply the result in those cases.
                MeasuresTaken = "Направлено уведомление-запрос, информирующее, что счет выбран Основным.";
                if(!row.IS_ACCOUNT_LOCKED && !row.IS_ACCOUNT_END_BY_DATE)
                    Result = "Счет выбран для использования в качестве Основного";

            }
            else if (row.ACCOUNT_TYPE == (int)global::GARTARO.Data.CS.ImportBankStatement.Model.AccountTypeEnum.DEPOSIT)
            {
                // The ended flag is checked before the locked flag. A deposit account that is both
                // ended and locked is therefore recorded as a close request, not a block request.
                if (row.IS_ACCOUNT_END_BY_DATE)
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                else if (row.IS_ACCOUNT_LOCKED)
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                else
                {
                    // Only an active deposit account (not ended and not locked) gets both the
                    // opening text and a result.
                    MeasuresTaken = "Открыт счет Для задатков";
                    Result = "Специальный счет, открытый для получения Задатков";
                }
            }
            else if (row.ACCOUNT_TYPE == (int)global::GARTARO.Data.CS.ImportBankStatement.Model.AccountTypeEnum.PLEDGE)
            {
                // Pledge accounts follow the same order as deposit accounts: the ended flag first,
                // then the locked flag, then the open-account texts.
                if (row.IS_ACCOUNT_END_BY_DATE)
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                else if (row.IS_ACCOUNT_LOCKED)
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                else
                {
                    MeasuresTaken = "Открыт Залоговый счет ";
                    Result = "Специальный счет для получения средств от продажи залогового имущества";
                }
            }



            // Runs after the type branch, so it replaces any result set above. The closing date is
            // printed only if ACCOUNT_END is not null. ToShortDateString uses the current
            // culture's short date format.
            if (row.IS_ACCOUNT_END_BY_DATE && !row.IsACCOUNT_ENDNull())
                Result = $"Счет закрыт {row.ACCOUNT_END.ToShortDateString()}";
            // The locked check comes last and so wins over the closed result. Example: a pledge
            // row that is ended on a set date and also locked first gets "Счет закрыт" plus that
            // date, which is then overwritten by "Счет заблокирован" plus the lock date, if one is
            // set.
            if (row.IS_ACCOUNT_LOCKED)
            {
                // When ACCOUNT_LOCKED_DATE is null, the result is the bare locked text with no
                // date.
                Result = "Счет заблокирован";
                if (!row.IsACCOUNT_LOCKED_DATENull())
                    Result += $" {row.ACCOUNT_LOCKED_DATE.ToShortDateString()}";
            }
        }

    }

    /// <summary>
    /// Court case record: the court, the case number and the group of procedure dates.
    /// </summary>
    public class СуденоеДело
    {
        public string Суд { get; set; }
        public string Номер { get; set; }
        public ДатыСудебногоДела Даты { get; set; }
    }

    /// <summary>
    /// Adds one free-text field, Основание, to the case record; used wherever the base type is
    /// expected.
    /// </summary>
    public class JudicialCaseExtended : СуденоеДело
    {
        public string Основание { get; set; }
    }

    /// <summary>
    /// Every procedure date here is a preformatted string. Order and range between the dates are
    /// not enforced by this class.
    /// </summary>
    public class ДатыСудебногоДела
    {
        public string Принято_заявление { get; set; }
        public string Введена_процедура { get; set; }
        public string Резолютивная_часть { get; set; }
        public string Резолютивная_часть_ау { get; set; }
        public string Назначен_АУ { get; set; }
        public string Конец { get; set; }
        public string Продлена_до { get; set; }
        /// <summary>
        /// Each extension pairs the date of the court act with the new end date. The array order is
        /// the order in which the items are written to the XML.
        /// </summary>
        public Продление[] История_продлений_процедуры { get; set; }
    }

    public class Продление
    {
        public string Дата_судебного_акта { get; set; }
        public string Дата_продления { get; set; }
    }

    /// <summary>
    /// Describes one engaged specialist. The contract and payment are structured objects, and
    /// Вид_расходов tags the expense kind as text.
    /// </summary>
    public class Специалист
    {
        public string Тип { get; set; }
        public string Наименование { get; set; }
        public string ИНН { get; set; }
        public string Аккредитация { get; set; }
        public ДоговорСпециалиста Договор { get; set; }
        public ПлатежнаяИнформация Оплата { get; set; }
        public string Вид_расходов { get; set; }
    }

    /// <summary>
    /// Declares string properties Договор and Оплата with the same names as the base class's
    /// structured properties, which hides them. Code that holds the object as Специалист still
    /// reads and writes the base objects, so the two views can hold different data.
    /// </summary>
    public class SpecialistForPreview : Специалист
    {
        public string Договор { get; set; }
        public string Оплата { get; set; }
        public ДопСоглашение[] Доп_соглашения { get; set; }

    }

    /// <summary>
    /// Contract details of a specialist. The term is nested, so its end can be a date, an event, or
    /// both.
    /// </summary>
    public class ДоговорСпециалиста
    {
        public string Наименование { get; set; }
        public string Номер { get; set; }
        public string Дата { get; set; }
        public СрокиПоДоговру Срок { get; set; }
    }

    public class ДопСоглашение
    {
        public string Наименование { get; set; }
        public string Оплата { get; set; }
    }

    public class СрокиПоДоговру
    {
        public string Начало { get; set; }
        /// <summary>
        /// The end of a contract is stored as a date plus an event text, which allows a term that
        /// ends on an event rather than on a fixed date.
        /// </summary>
        public ЗавершениеДоговора Конец { get; set; }
    }
    public class ЗавершениеДоговора
    {
        public string Дата { get; set; }
        public string Событие { get; set; }
    }
    /// <summary>
    /// The payment size, accrual kind and funding source are free strings, so amounts are not
    /// summed or checked here.
    /// </summary>
    public class ПлатежнаяИнформация
    {
        public string Размер { get; set; }
        public string Вид_начисления { get; set; }
        public string Источник { get; set; }
    }
    /// <summary>
    /// One complaint about the manager: the applicant, its content, how it was classified, who
    /// reviewed it, and any later review.
    /// </summary>
    public class Жалоба
    {
        public string Документ_по_итогам { get; set; }
        public string Заявитель { get; set; }
        public string Содержание { get; set; }
        public string Квалификация { get; set; }
        public РассмотревшаяОрганизация Рассмотрение { get; set; }
        public string Сведения_о_пересмотре { get; set; }
    }
    public class РассмотревшаяОрганизация
    {
        public string Организация { get; set; }
        public string Дата { get; set; }
        public string Решение { get; set; }
    }
    /// <summary>
    /// A named group of measures. Each measure inside pairs the step taken with its outcome, and
    /// both use the text-plus-date shape.
    /// </summary>
    public class Группа_мер
    {
        public string Наименование { get; set; }
        public Мера[] Меры_в_группе { get; set; }
    }
    /// <summary>
    /// Предпринято and Результат share the Результат type, so the step and its outcome each carry
    /// their own text and date.
    /// </summary>
    public class Мера
    {
        public Результат Предпринято { get; set; }
        public Результат Результат { get; set; }
    }
    public class Результат
    {
        public string Текстом { get; set; }
        public string Дата { get; set; }
    }
    /// <summary>
    /// Registry holder details, including the same insurance shape used for the manager.
    /// </summary>
    public class Реестр
    {
        public string ФИО { get; set; }
        public string Адрес { get; set; }
        public string Номер_договора { get; set; }
        public string Дата_договора { get; set; }
        public Страхование Страхование { get; set; }
    }
    /// <summary>
    /// Expenses are grouped by kind. Each item names a recipient, a purpose and a sum, and links to
    /// the creditors' meeting by date and number.
    /// </summary>
    public class Группа_расходов
    {
        public string Вид { get; set; }
        public Расход[] Расходы_группы { get; set; }
    }
    /// <summary>
    /// Сумма is a string, so adding up expenses needs parsing done elsewhere.
    /// </summary>
    public class Расход
    {
        public Получатель Получатель { get; set; }
        public string Цель { get; set; }
        public string Номер { get; set; }
        public string Сумма { get; set; }
        public ДатаНомер Собрание { get; set; }
    }
    public class Получатель
    {
        public string Наименование { get; set; }
        public string ИНН { get; set; }
    }
    public class ДатаНомер
    {
        public string Дата { get; set; }
        public string Номер { get; set; }
    }
    /// <summary>
    /// The estate is split into non-current and current assets plus a grand total. Each level
    /// repeats the pair of values included in and excluded from the estate.
    /// </summary>
    public class КонкурснаяМасса
    {
        public Внеоборотные_активы Внеоборотные_активы { get; set; }
        public Оборотные_активы Оборотные_активы { get; set; }
        public Включается_Исключается Всего_имущества { get; set; }
    }
    /// <summary>
    /// Holds its own included and excluded subtotals next to its item rows. This class does not
    /// compute the subtotals from the items, so callers keep them consistent.
    /// </summary>
    public class Внеоборотные_активы
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Основные_средства Основные_средства { get; set; }
        public Включается_Исключается Нематериальные_активы { get; set; }
        public Включается_Исключается Незавершенное_строительство { get; set; }
        public Включается_Исключается Долгосрочные_финансовые_вложения { get; set; }
        public Включается_Исключается Прочие_внеоборотные_активы { get; set; }
    }

    /// <summary>
    /// The fixed-asset breakdown follows the same subtotal-plus-items pattern as its parent.
    /// </summary>
    public class Основные_средства
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }


        public Включается_Исключается Здания { get; set; }
        public Включается_Исключается Сооружения { get; set; }
        public Включается_Исключается Транспортные_средства { get; set; }
        public Включается_Исключается Машины_оборудования { get; set; }
        public Включается_Исключается Прочие { get; set; }
        public Включается_Исключается Земельный_участок { get; set; }
        public Включается_Исключается Изолированное_помещение { get; set; }
    }
    public class Оборотные_активы
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Запасы Запасы { get; set; }
        public Включается_Исключается Денежные_средства { get; set; }
        public Включается_Исключается НДС { get; set; }
        public Включается_Исключается Дебиторская_задолженность { get; set; }
        public Включается_Исключается Краткосрочные_финансовые_вложения { get; set; }
        public Включается_Исключается Прочие_оборотные_активы { get; set; }
    }
    public class Запасы
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }

        public Включается_Исключается Незавершенное_производство { get; set; }
        public Включается_Исключается Готовая_продукция { get; set; }
    }
    /// <summary>
    /// Basic pair used at every leaf of the estate tree: the value included in the estate and the
    /// value excluded from it.
    /// </summary>
    public class Включается_Исключается
    {
        public Стоимость Включается { get; set; }
        public Стоимость Исключается { get; set; }
    }
    /// <summary>
    /// Both values are doubles rather than strings, unlike most sums in this file, so a missing
    /// value serializes as 0.
    /// </summary>
    public class Стоимость
    {
        /// <summary>
        /// Book value; the market value beside it is held separately, so the report can show both
        /// for the same item.
        /// </summary>
        public double Балансовая_стоимость { get; set; }
        public double Рыночная_стоимость { get; set; }
    }
    public class Поступление
    {
        public string Источник { get; set; }
        public string Дата { get; set; }
        public string Сумма { get; set; }
    }
    public class Задолженность
    {
        public Дебитор Дебитор { get; set; }
        public Предьявлена Предьявлена { get; set; }
    }
    public class Дебитор
    {
        public string Наименование { get; set; }
        public string ИНН { get; set; }
    }
    public class Предьявлена
    {
        public string Сумма { get; set; }
        public string Доля_в_общей_задолженности { get; set; }
        public string Получено_от_взыскания { get; set; }
    }
    /// <summary>
    /// Employees are held in two arrays, current and dismissed, next to the date of the notice to
    /// employees.
    /// </summary>
    public class Работники
    {
        public string Дата_уведомления { get; set; }
        public Работник[] Работающие { get; set; }
        public Работник[] Уволенные { get; set; }
    }
    public class Работник
    {
        public string ФИО { get; set; }
        public string Должность { get; set; }
        public string Дата_приказа_об_увольнении { get; set; }
    }
    /// <summary>
    /// One subsidiary-liability claim: who it is against, the claim date and sum, and the result,
    /// all as text.
    /// </summary>
    public class Субсидиарка
    {
        public string Лицо { get; set; }
        public string Дата_требований { get; set; }
        public string Сумма_требований { get; set; }
        public string Результат { get; set; }
    }

    /// <summary>
    /// Text conclusions of the financial analysis, with the structured results in Результаты.
    /// </summary>
    public class Финанализ
    {
        public string Анализ_деятельности { get; set; }
        public string Анилиз_документов { get; set; }
        public string Инвентаризация_имущества { get; set; }
        public string Балансовая_стоимость_имущества { get; set; }
        public string Рыночная_стоимость_имущества { get; set; }
        public string Выявление_преднамеренного_фиктивного_банкротства { get; set; }

        public РезультатыФинанализа Результаты { get; set; }
    }

    /// <summary>
    /// The results hold two text answers plus the nested motion details.
    /// </summary>
    public class РезультатыФинанализа
    {
        public string Покрытие_расходов { get; set; }
        public string Восстановить_платежеспособность { get; set; }

        public Ходатайствовать Ходатайствовать { get; set; }
    }

    public class Ходатайствовать
    {
        public string Введение_процедуры { get; set; }
        public string Источник_покрытия_расходов { get; set; }
    }

    /// <summary>
    /// Creditors' meeting data: the first meeting's date and number, participant counts, the total
    /// claims and the agenda.
    /// </summary>
    public class Собрание
       {
        public Первое_собрание Первое_собрание { get; set; }
        public Участники Участники { get; set; }
        public string Сумма_требований { get; set; }
        /// <summary>
        /// The agenda is a list of integer item codes rather than text; what each code means is
        /// defined outside this class.
        /// </summary>
        public int[] Повестка_дня { get; set; }
    }
    public class Первое_собрание
    {
        public string Дата { get; set; }
        public string Номер { get; set; }
    }
    public class Участники
    {
        public string Количество { get; set; }
        public string Количество_с_правом_голоса { get; set; }
    }

    /// <summary>
    /// Flat string-only form of a complaint whose field names differ from Жалоба; filling one from
    /// the other needs an explicit field mapping.
    /// </summary>
    public class AppealsJson
    {
        public string СведенияОЗаявителе { get; set; }
        public string СодержаниеЖалобы { get; set; }
        public string Статья { get; set; }
        public string СведенияОРассмотрении { get; set; }
        public string ДатаРассмотрения { get; set; }
        public string НомерДокументаПоИтогам { get; set; }
        public string ПриятоеРешение { get; set; }
        public string СведенияОПересмотре { get; set; }
    }

    /// <summary>
    /// Flat string form of one measure. It also carries links to an outgoing document through
    /// ДанныеОбИсходящем and IDИсходящего.
    /// </summary>
    public class MeasuresJson
    {
        public string Номер { get; set; }
        public string ВидМеры { get; set; }
        public string ПринятаяМера { get; set; }
        public string ДатаПринятойМеры { get; set; }
        public string Результат { get; set; }
        public string ИзДелопроизводства { get; set; }
        public string ДанныеОбИсходящем { get; set; }
        public string IDИсходящего { get; set; }
        public string НаименованиеПолучателя { get; set; }
    }

    /// <summary>
    /// Flat string form of a subsidiary-liability claim with a row number, which Субсидиарка does
    /// not have.
    /// </summary>
    public class SubsidiaryJson
    {
        public string Номер { get; set; }
        public string ПривлечённыеЛица { get; set; }
        public string ДатаТребований { get; set; }
        public string СуммаТребований { get; set; }
        public string Результат { get; set; }

    }

    /// <summary>
    /// Tracks one receivable through its stages: claim letter, court, enforcement, the debtor's own
    /// bankruptcy, deductions and sale. A stage object left null means no data for that stage.
    /// </summary>
    public class DebtorDebtInfo
    {
        public bool IsPersonalItem { get; set; }
        public string DebtorName { get; set; }
        public string DebtorINN { get; set; }
        /// <summary>
        /// The sums are doubles while Percent is a string, so the share is kept as text and is not
        /// derived from these values here.
        /// </summary>
        public double DebtSum { get; set; }
        public string Percent { get; set; }
        public double PaidSum { get; set; }
        public double ExactSum { get; set; }
        public double RepaidSum { get; set; }
        public string Notes { get; set; }

        public DebtPretenzionInfo DebtPretenzionInfo { get; set; }
        public DebtCourtInfo DebtCourtInfo { get; set; }
        public DebtExecutiveDocumentInfo DebtExecutiveDocumentInfo { get; set; }
        public DebtDebitorBankruptcyInfo DebtDebitorBankruptcyInfo { get; set; }
        /// <summary>
        /// The deductions are a List rather than an array, so it can be appended to. When null,
        /// there are no deduction items.
        /// </summary>
        public List<DebtDeductInfo> DebtDeductList { get; set; }
        public DebtSaleInfo DebtSaleInfo { get; set; }
    }



    /// <summary>
    /// Claim-letter stage. The bool flags and the nullable dates are separate, so a flag can be
    /// true while its date is still null.
    /// </summary>
    public class DebtPretenzionInfo
    {
        public bool IsSend { get; set; }
        public bool IsAnswerReceived { get; set; }
        public DateTime? SendDate { get; set; }
        public DateTime? AnswerReceivedDate { get; set; }
        public double ApprovedSumm { get; set; }
        public string Notes { get; set; }
    }

    public class DebtCourtInfo
    {
        public bool IsSend { get; set; }
        public bool IsCourtHearingScheduled { get; set; }
        public DateTime? SendDate { get; set; }
        public DateTime? CourtHearingDate { get; set; }
        /// <summary>
        /// The hearing time is a nullable TimeSpan kept apart from the hearing date; a full date
        /// and time has to be built from both.
        /// </summary>
        public TimeSpan? CourtHearingTime { get; set; }
        public string CourtTitle { get; set; }
        public string CaseNumber { get; set; }
        public string Notes { get; set; }
    }

    /// <summary>
    /// Enforcement stage, from receiving the enforcement document to opening and closing the
    /// enforcement proceedings. Each step has its own flag, and each date is nullable.
    /// </summary>
    public class DebtExecutiveDocumentInfo
    {
        public bool IsExecutiveListReceived { get; set; }
        public string DocSeries { get; set; }
        public string DocNumber { get; set; }
        public DateTime? DocDate { get; set; }
        public double ExecutiveListSum { get; set; }
        public bool IsEnforcementProceedingsInitiated { get; set; }
        public DateTime? DateOfInitiationOfEnforcementProceedings { get; set; }
        public string NumberOfEnforcementProceedings { get; set; }
        public string NameOfTheBailiff { get; set; }
        public bool IsEnforcementProceedingsCompleted { get; set; }
        public DateTime? DateOfCompletionOfTheEnforcementProceedings { get; set; }
        public string EndReason { get; set; }
        public string Notes { get; set; }

    }

    /// <summary>
    /// The debtor's own bankruptcy status and case number, and whether a claim to join its registry
    /// was sent and when.
    /// </summary>
    public class DebtDebitorBankruptcyInfo
    {
        public string BankruptStatus { get; set; }
        public string CaseNumber { get; set; }
        public bool IsIncludeInRegistrySend { get; set; }
        public DateTime? IncludeInRegistrySendDate { get; set; }
        public string Notes { get; set; }
    }

    /// <summary>
    /// One deduction from the receivable: an amount with a note.
    /// </summary>
    public class DebtDeductInfo
    {
        public double Amount { get; set; }
        public string Notes { get; set; }
    }

    /// <summary>
    /// Sale of the receivable. SoldSum and SoldDate are set independently of IsSold.
    /// </summary>
    public class DebtSaleInfo
    {
        public bool IsSold { get; set; }
        public double SoldSum { get; set; }
        public DateTime? SoldDate { get; set; }
        public string SoldDocNum { get; set; }
        public string Notes { get; set; }
    }
    /// <summary>
    /// Summary of how the creditors' registry was formed: the publication data, the counts of
    /// claims and decisions, and the total sum.
    /// </summary>
    public class Информация_о_формировании_реестра
    {
        public Информация_о_публикации Публикация { get; set; }
        public String Уведомление_кредиторов { get; set; }
        public String Дата_закрытия_реестра { get; set; }
        public int Всего_рассмотрено_заявленных_требований { get; set; }
        public int Заявлено_и_рассмотрено_возражений { get; set; }
        public int Принято_решений_о_включении { get; set; }
        public int Принято_решений_об_отказе { get; set; }
        public int Количество_кредиторов_включенных_в_реестр { get; set; }
        /// <summary>
        /// The total is a decimal while other sums in this file are doubles or strings, so mixing
        /// it with them needs an explicit conversion.
        /// </summary>
        public decimal Общая_сумма_требований { get; set; }

    }

    public class Информация_о_публикации
    {
        public String Название_газеты { get; set; }
        public String Номер_газеты { get; set; }
        public String Номер_объявления { get; set; }
        public String Дата_объявлениея { get; set; }
        public String Номер_публикации_ЕФРСБ { get; set; }
        public String Дата_объявления_ЕФРСБ { get; set; }
    }

    /// <summary>
    /// The restructuring plan's list of claims plus a flag showing whether the plan was approved.
    /// </summary>
    public class Информация_о_плане_реструктуризации
    {
        public Информация_о_требовании[] Список_требований { get; set; }
        public bool План_утвержден { get; set; }
    }

    /// <summary>
    /// One plan item: its queue number and part, the creditor, the claim and repaid sums, and the
    /// planned and actual repayment dates. A null actual date means no repayment has been recorded.
    /// </summary>
    public class Информация_о_требовании
    {
        public int Номер_очереди { get; set; }
        public int Часть_очереди { get; set; }
        public String Наименование_кредитора { get; set; }
        public double Сумма_требования { get; set; }
        public double Сумма_погашения { get; set; }
        public DateTime? Плановая_дата_погашения { get; set; }
        public DateTime? Фактическая_дата_погашения { get; set; }
    }

    /// <summary>
    /// A measure with a nullable date, and the kind, action and result as text, with the date kept
    /// as a DateTime rather than a string.
    /// </summary>
    public class Информация_о_мере
    {
        public DateTime? Дата_принятой_меры { get; set; }
        public string Вид_меры { get; set; }
        public String Принятая_мера { get; set; }
        public String Результат { get; set; }
    }
}
