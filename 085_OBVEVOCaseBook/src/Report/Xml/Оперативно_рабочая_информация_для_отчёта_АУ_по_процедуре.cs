using System;
using System.Xml.Serialization;
using OBVEVO.Domain;
using OBVEVO.Data;
using OBVEVO.DataExchange.Xml;
using static OBVEVO.Data.DBCommon;

namespace OBVEVO.CaseBook.Report.Xml
{
   /// <summary>
   ///Сведения о процедуре банкротства, которые заполняются на основании решения арбитражного суда для подготовки отчетов арбитражного управляющего. 
   ///</summary>
   [Serializable]
   [XmlRoot( Namespace = "myNamespace", ElementName = "Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре" )]
    public class Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре
    {
        private DateTime? Дата_отчетаField;

        /// <summary>
        /// Схема документа
        /// </summary>
        public string Схема { get; set; }
        /// <summary>
        /// Дата составления отчета
        /// </summary>
        public string Дата_отчета
        {
            // The date is stored as a nullable DateTime and exposed as a string, so XML reads and
            // writes go through the shared date helper rather than the serializer's own DateTime
            // format.
            get { return OBVEVO.DataExchange.Xml.XMLModelDateHelper.GetDateString(Дата_отчетаField); }
            // Incoming text is parsed by the helper, so whatever it returns for empty or
            // unparsable input becomes the stored date.
            set { Дата_отчетаField = OBVEVO.DataExchange.Xml.XMLModelDateHelper.SetDate(value); }
        }
        /// <summary>
        /// Тип процедуры
        /// </summary>
        public string Тип_процедуры { get; set; }
        /// <summary>
        /// Арбитражный управляющий
        /// </summary>
        public Управляющий Арбитражный_управляющий { get; set; }

        /// <summary>
        /// Должник
        /// </summary>
        public Должник Должник { get; set; }

        /// <summary>
        /// Судебное дель о банкротстве должника
        /// </summary>
        public СуденоеДело Судебное_дело { get; set; }
        /// <summary>
        /// Привлеченные специалисты
        /// </summary>
        public Специалист[] Привлеченные_специалисты { get; set; }

        /// <summary>
        /// Жалобы на действия арбитражного управляющего
        /// </summary>
        public Жалоба[] Жалобы_На_Действия_АУ { get; set; }

        /// <summary>
        /// Меры по обеспечению сохранности имущества
        /// </summary>
        public Группа_мер[] Меры { get; set; }

        /// <summary>
        /// Информация о реестродержателе
        /// </summary>
        public Реестр Реестродержатель { get; set; }

        /// <summary>
        /// Свед. о наличии или отсут. реорганизации юр. лица
        /// </summary>
        public НиРД НиРД { get; set; }

        /// <summary>
        /// Хронологический перечень процедурных интересов
        /// </summary>
        public КПиРИ КПиРИ { get; set; }

    }
    /// <summary>
    /// Хронологический перечень процедурных интересов
    /// </summary>
    public class КПиРИ
    {
        /// <summary>
        /// Сведения о расходах
        /// </summary>
        public Группа_расходов[] Расходы { get; set; }
        /// <summary>
        /// Конкурсная масса
        /// </summary>
        public КонкурснаяМасса Конкурсная_масса { get; set; }

        /// <summary>
        /// Результаты инвентаризации имущества
        /// </summary>
        public string Инвентаризация_имущества { get; set; }
        /// <summary>
        /// Информация об оценке имущества
        /// </summary>
        public string Оценка_имущества { get; set; }
        /// <summary>
        /// Поступившие денежные средства
        /// </summary>
        public Поступление[] Поступившие_денежные_средства { get; set; }
        /// <summary>
        /// Информации о сумме дебиторской задолженности
        /// </summary>
        public Задолженность[] Дебиторская_задолженность { get; set; }
        /// <summary>
        /// Сведения о численности работников должника
        /// </summary>
        public Работники Работники { get; set; }
        /// <summary>
        /// Сведения о требованиях ссубсидиарной ответственности
        /// </summary>
        public Субсидиарка[] Субсидиарка { get; set; }
    }
    /// <summary>
    /// Сведения о наличии или отсутствии реорганизации юр. лица
    /// </summary>
    public class НиРД
    {
        /// <summary>
        /// Финансовый анализ
        /// </summary>
        public Финанализ Финанализ { get; set; }
        /// <summary>
        /// Собрание кредиторов
        /// </summary>
        public Собрание Собрание_кредиторов { get; set; }
    }
    /// <summary>
    /// Арбитражный управляющий
    /// </summary>
    public class Управляющий
    {
        /// <summary>
        /// Фамилия управляющего
        /// </summary>
        public string Фамилия { get; set; }
        /// <summary>
        /// Имя управляющего
        /// </summary>
        public string Имя { get; set; }
        /// <summary>
        /// Отчество управляющего
        /// </summary>
        public string Отчество { get; set; }
        /// <summary>
        /// ИНН управляющего (12 значный код)
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// Адрес арбитражного управляющего для корреспонденции
        /// </summary>
        public string Адрес_корреспонденции { get; set; }
        /// <summary>
        /// Информация о СРО, членом которой является арбитражный управляющий
        /// </summary>
        public СРО СРО { get; set; }
        /// <summary>
        /// Информация о страховании арбитражного управляющего
        /// </summary>
        public Страхование Страхование { get; set; }
        /// <summary>
        /// Информация о страховании арбитражного управляющего
        /// </summary>
        public Страхование Доп_страхование { get; set; }
    }


    /// <summary>
    /// Страховка
    /// </summary>
    public class ManagerInsurance : Управляющий
    {
        /// <summary>
        /// Extends the practitioner record with a text field for the policies and the place where
        /// the document is drawn up.
        /// </summary>
        public string Страховки { get; set; }
        public string Место_составления { get; set; }
    }

    /// <summary>
    /// Информция о СРО арбитражного управляющего
    /// </summary>
    public class СРО
    {
        /// <summary>
        /// Название СРО, членом которой является арбитражный управляющий
        /// </summary>
        public string Название { get; set; }
        /// <summary>
        /// Адрес СРО, членом которой является арбитражный управляющий
        /// </summary>
        public string Адрес { get; set; }
        /// <summary>
        /// ИНН СРО, членом которой является арбитражный управляющий
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// Регистрационный номер в Едином реестре СРО АУ
        /// </summary>
        public string ЕГРСРОАУ { get; set; }
    }

    /// <summary>
    /// Сведения о страховании арбитражного управляющего
    /// </summary>
    public class Страхование
    {
        /// <summary>
        /// Название страховой организации, застраховавшей гражданскую ответственность арбитражного управляющего
        /// </summary>
        public string Страховщик { get; set; }
        /// <summary>
        /// ИНН страховой организации, застраховавшей гражданскую ответственность арбитражного управляющего
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// Реквизиты договора страхования гражданской ответственности арбитражного управляющего
        /// </summary>
        public string Договор { get; set; }
    }
    /// <summary>
    /// Должник
    /// </summary>
    public class Должник
    {
        /// <summary>
        /// Полное наименование должника
        /// </summary>
        public string Наименование { get; set; }
        /// <summary>
        /// Сокращенное наименование должника
        /// </summary>
        public string Сокращенное_наименование { get; set; }
        /// <summary>
        /// ИНН должника
        /// </summary>
        public string ИНН { get; set; }
        /// <summary>
        /// ОКВЭД должника (указывается код ОКВЭД, информация о котором содержится в сведениях о должнике в ЕГРЮЛ)
        /// </summary>
        public string ОКВЭД { get; set; }
        /// <summary>
        /// Категория должника к которой он отнесён городским хозяйством (малое/среднее/крупное)
        /// </summary>
        public string Категория { get; set; }
        /// <summary>
        /// Адрес должника
        /// </summary>
        public string Юридический_адрес { get; set; }
        /// <summary>
        /// Почтовый адрес
        /// </summary>
        public string Почтовый_адрес { get; set; }
    }

    /// <summary>
    /// Adds to the debtor record the name in the genitive form, the name without a previous full
    /// name, the birth date and place, and the SNILS number. All are kept as strings.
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
    /// Bank card details are plain strings, and nothing here computes MeasuresTaken or Result.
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
    /// Bank account line of the report. MeasuresTaken and Result have private setters, so only
    /// SetMeasureAndResult fills them.
    /// </summary>
    public class DebtorBankAccount
    {
        public string BankName { get; set; }
        public string BankAddress { get; set; }
        public string AccountType { get; set; }
        public string AccountBalance { get; set; }
        public string MeasuresTaken { get; private set; }
        public string Result { get; private set; }
        public void SetMeasureAndResult(DeptorAccountDS.DeptorAccountRow row)
        {
            // Both texts are reset first, so calling the method again on the same object never
            // keeps text from an earlier row.
            MeasuresTaken = string.Empty;
            Result = string.Empty;
            // A missing or zero account type is treated as an ordinary account. The request then
            // asks the bank to block it or close it, and to move the balance to the main account.
            if ( row.Isaccount_typeNull() || row.account_type == 0 )
                if ( row.is_blocked )
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет и перенести остаток на Основной счет";
                else
                    MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет и перенести остаток на Основной счет";
            else switch ( (AccountTypeEnum)row.account_type )
                {
                    // The main account always gets the notice text. Its Result is set only while
                    // it is neither blocked nor closed, because the closing and blocking steps
                    // below replace Result anyway.
                    case AccountTypeEnum.Main:
                        MeasuresTaken = "Направлено уведомление-запрос, информирующее, что счет выбран Основным.";
                        // Example: for a main account that is closed but has no close date, Result
                        // stays empty.
                        if ( !row.is_blocked && !row.is_close )
                            Result = "Счет выбран для использования в качестве Основного";
                        break;
                    // Closing is checked before blocking, so an account that is both closed and
                    // blocked gets the close request.
                    case AccountTypeEnum.Earnest:
                        if ( row.is_close )
                            MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                        else if ( row.is_blocked )
                            MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        else
                        {
                            // Only an open, unblocked deposit account is described as opened for
                            // deposits.
                            MeasuresTaken = "Открыт счет Для задатков";
                            Result = "Специальный счет, открытый для получения Задатков";
                        }
                        break;
                    // Same order of checks as for deposits: close first, then block, otherwise the
                    // account is described as the pledge account.
                    case AccountTypeEnum.Pledge:
                        if ( row.is_close )
                            MeasuresTaken = "Направлено уведомление-запрос о необходимости закрыть счет";
                        else if ( row.is_blocked )
                            MeasuresTaken = "Направлено уведомление-запрос о необходимости заблокировать счет";
                        else
                        {
                            // The trailing space is part of the text written to the report.
                            MeasuresTaken = "Открыт Залоговый счет ";
                            Result = "Специальный счет для получения средств от продажи залогового имущества";
                        }
                        // Any account type not listed leaves both texts empty at this point. Only
                        // the closing and blocking steps below can then fill Result.
                        break;
                }
            // The close date overrides any Result set by the switch. A closed account with no
            // close date keeps the switch's Result, which is empty for closed deposit and pledge
            // accounts.
            if ( row.is_close && !row.Isclose_dateNull() )
            {
                Result = $"Счет закрыт {row.close_date.ToShortDateString()}";
            }
            // Blocking is applied last, so it wins over the close date. Example: an account closed
            // on one date and blocked on another reports "Счет заблокирован" followed by the
            // blocked date.
            if ( row.is_blocked )
            {
                Result = "Счет заблокирован";
                // Without a blocked date, the text ends right after the word for blocked.
                if ( !row.Isblocked_dateNull() )
                    Result += $" {row.blocked_date.ToShortDateString()}";
            }
        }
    }
}
