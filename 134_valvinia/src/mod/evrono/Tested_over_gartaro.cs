using valvinia.db;
using log4net;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;

namespace valvinia.mod.evrono
{
    /// <summary>
    /// Общая логика для создания методов Gartaro.
    /// </summary>
    public partial class Tested_over_gartaro : MarshalByRefObject, IMethod
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(Tested_over_gartaro));
        /// <summary>
        /// Конструктор для делегата получения описателя
        /// </summary>
        /// <param name="connection">Исходное соединение</param>
        /// <param name="current_manproc_id">текущая процедура</param>
        public Tested_over_gartaro(IConnection connection, Guid current_manproc_id, Func<NameValueCollection> get_settings = null)
        {
            m_connection = connection;
            m_current_manproc_id = current_manproc_id;
            if (get_settings != null)
            {
                // The field being set is static, so passing get_settings replaces the settings
                // source for every instance in the process, not only this one. Omitting it keeps
                // whatever source was set last.
                m_get_settings = get_settings;
            }
        }

        /// <summary>
        /// Функция возвращает конфигурацию системы в виде словаря пар (ключ, значение)
        /// </summary>
        /// <remarks>
        /// Если значения находятся в App.config или web.config - то их можно вытаскивать из конфига.
        /// Однако значений там может и не быть, например при переносе модуля на новое место.
        /// В этом случае желательно вернуть подходящие по смыслу Default-значения.
        /// </remarks>
        public virtual Dictionary<string, string> AppSettings
        {
            get { return m_get_settings().ToSerialize(); }
        }

        /// <summary>
        /// Добавить строку в табличку исходящих писем
        /// </summary>
        /// <param name="guid">Переменная класса Guid, значением которой является guid будующего письма</param>
        /// <param name="name">Имя файла(guid + расширение)</param>
        public virtual void ДобавитьИсходящуюПочту(string guid, string name)
        {
        }

        /// <summary>
        /// Обновить строку в табличке исходящих писем
        /// </summary>
        /// <param name="guid">Переменная класса Guid, значением которой является guid письма</param>
        /// <param name="error">Текст ошибки</param>
        public virtual void ОбновитьИсходящуюПочту(string guid, string error)
        {
        }

        /// <summary>
        /// Функция помечает дату отправки уведомления.
        ///</summary>
        /// <param name="guid">Переменная класса Guid, значением которой является guid будующего письма</param>
        /// <param name="text">Текст ошибки</param>
        /// <param name="responseWaitingDays">Количество дней ожидания ответа</param>
        public virtual void ОтметитьУведомление(string guid, string text, int responseWaitingDays)
        {
        }

        ///<summary>
        ///Cохранение входящих данных в хистори 
        ///</summary>
        ///<param name="data"> Входные данные в виде строки </param>
        public virtual void Сохранение_полученых_данных(string data)
        {
        }

        /// <summary>
        /// Получить данные процедуры по id процедуры
        /// </summary>
        /// <returns></returns>
        private dynamic getProcedure()
        {
            string q = @"
            SELECT
                mp.verdict_id,
                mp.manproc_id,
                mp.fedresurs_number as efrsb,
                mp.procedure_start,
                mp.declaration_date,
                mp.beginFoundation as begin_foundation,
                m.firstname as m_firstname,
                m.lastname as m_lastname,
                m.middlename as m_middlename,
                m.inn as m_inn,
                m.snils as m_snils,
                m.shortsro as m_sro,
                m.member_no as m_sronum,
                m.sro_inn as m_sroinn,
                m.sro_ogrn as m_sroogrn,
                m.sro_address as m_sroaddress,
                d.snils as d_snils,
                d.fullname as d_fullname,
                d.last_name as d_lastname,
                d.first_name as d_firstname,
                d.middle_name as d_middle_name,
                d.inn as d_inn,
                d.ogrn as d_ogrn,
                d.passport_series,
                d.passport_number,
                d.passport_given,
                d.passport_date,
                d.passport_code,
                d.date_birth,
                d.place_birth,
                d.post_index,
                d.region1,
                d.city,
                d.a_address,
                c.lastname as court_name
            FROM
                (((ManagerProcedure mp
                INNER JOIN Deptor d ON d.deptor_id = mp.deptor_id)
                LEFT JOIN Contact c ON c.contact_id = mp.contact_id)
                INNER JOIN Manager m ON m.manager_id = mp.manager_id)
            WHERE
                mp.manproc_id = @man_proc_id
            ;";
            // The id is sent in the braced "B" form, {xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}. Rows
            // only match if manproc_id is stored in that same form.
            List<dynamic> executeResult = this.c.execute_query(q, new { man_proc_id = m_current_manproc_id.ToString("B") });
            // Only exactly one row counts as a result. Zero rows, or duplicates from the joins,
            // give null rather than an arbitrary row.
            if (1 != executeResult.Count)
            {
                log.Debug("получить_должника_в_текущей_процедуре_для_select2 - return null");
                return null;
            }
            return executeResult[0];
        }

        #region - реализация интерфейсов -

        /// <summary>
        /// Получение данных о должнике на определенную дату
        /// </summary>
        /// <returns></returns>
        public virtual EVRONODebtor Должник()
        {
            // There must be exactly one matching case row. Otherwise procedure is null, and the
            // first dynamic member read below fails at runtime.
            dynamic procedure = getProcedure();

            List<string> tmp = new List<string> { };

            // The "as string" check turns non-string values, such as a DB null, into null, so they
            // are skipped. For example, index 123456, a region, no city and a street give "123456,
            // region, street". If all four parts are empty the address is "".
            if (!string.IsNullOrWhiteSpace(procedure.post_index as string)) { tmp.Add(NormText((string)procedure.post_index)); }
            if (!string.IsNullOrWhiteSpace(procedure.region1 as string)) { tmp.Add(NormText((string)procedure.region1)); }
            if (!string.IsNullOrWhiteSpace(procedure.city as string)) { tmp.Add(NormText((string)procedure.city)); }
            if (!string.IsNullOrWhiteSpace(procedure.a_address as string)) { tmp.Add(NormText((string)procedure.a_address)); }
            string address = string.Join(", ", tmp);
            return new EVRONODebtor()
            {
                наименование = procedure.d_fullname,
                INN = procedure.d_inn,
                OGRN = procedure.d_ogrn,
                SNILS = procedure.d_snils,
                паспорт = new DebtorPassport()
                {
                    серия = procedure.passport_series ?? "",
                    номер = procedure.passport_number ?? "",
                    дата = (procedure.passport_date?.ToString("dd.MM.yyyy")) ?? "",
                    выдан = NormText(procedure.passport_given as string),
                    код = (procedure.passport_code?.Replace("-", "").Replace(" ", "")) ?? "",
                },
                дата_рождения = (procedure.date_birth?.ToString("dd.MM.yyyy")) ?? "",
                место_рождения = NormText(procedure.place_birth as string),
                адрес_регистрации = address ?? "",
                наименование_суда = NormText(procedure.court_name as string),
                дата_решения = procedure.procedure_start?.ToString("dd.MM.yyyy") ?? "",
                дата_заявления = procedure.declaration_date?.ToString("dd.MM.yyyy") ?? "",
                основание_введения = GetFoundationAblative(procedure.begin_foundation),
                номер_дела = procedure.verdict_id,
                номер_сообщения_в_ефрсб = procedure.efrsb,
                BankruptId = 0,
            };
        }

        /// <summary>
        /// Нормализует текст:
        /// - заменяет невидимые разделители и переносы строк на пробел
        /// - схлопывает повторяющиеся пробелы и обрезает пробелы в начале и конце
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        private static string NormText(string s)
        {
            if (string.IsNullOrEmpty(s))
            {
                return "";
            }

            // 2) Превращаем невидимые разделители в обычный пробел
            // ZWSP, ZWNJ, ZWJ, WJ, BOM, SHY (soft hyphen)
            s = System.Text.RegularExpressions.Regex.Replace(s, @"[\u00AD\u200B\u200C\u200D\u2060\uFEFF]+", " ");

            // 2-доп) Явный mojibake вида "\r\n"
            s = s.Replace(@"\r\n", " ")
                 .Replace(@"\n", " ")
                 .Replace(@"\r", " ");

            // 3) Все переносы строк превращаем в пробелы
            s = System.Text.RegularExpressions.Regex.Replace(s, @"[\r\n\u0085\u2028\u2029\v\f]+", " ");

            // 3) Схлопываем пробелы
            s = System.Text.RegularExpressions.Regex.Replace(s, @" {2,}", " ");

            // A null or empty input returns "", so callers never get null from this method.
            return s.Trim();
        }

        public virtual EVRONOManager Управляющий()
        {
            dynamic procedure = getProcedure();

            return new EVRONOManager()
            {
                тип = "АУ",
                ИНН = procedure.m_inn,
                СНИЛС = procedure.m_snils ?? "",
                наименование = procedure.m_lastname + " " + procedure.m_firstname + " " + procedure.m_middlename,
                фамилия = procedure.m_lastname,
                имя = procedure.m_firstname,
                отчество = procedure.m_middlename,
                sro = new Sro
                {
                    RegNum = procedure.m_sronum,
                    Name = procedure.m_sro,
                    INN = procedure.m_sroinn,
                    OGRN = procedure.m_sroogrn ?? "",
                    Address = procedure.m_sroaddress ?? "",
                },
            };
        }

        /// <summary>
        /// Получить адрес для корреспонденции по процедуре
        /// </summary>
        /// <returns></returns>
        public virtual string ПолучитьАдресДляКорреспонденции()
        {
            string q = @"
                SELECT
                    Manager.c_address
                FROM ManagerProcedure
                    INNER JOIN Manager ON Manager.manager_id=ManagerProcedure.manager_id
                WHERE ManagerProcedure.manproc_id=@man_proc_id;";

            List<dynamic> executeResult = this.c.execute_query(q, new { man_proc_id = m_current_manproc_id.ToString("B") });
            // Missing or duplicate rows give "", not null. Only a debug message is logged.
            if (1 != executeResult.Count)
            {
                // The {0:B} format prints the id in the same braced form that the query uses.
                log.Debug(string.Format("АБЭДО не найден адрес АУ для процедуры {0:B}", m_current_manproc_id));
                return "";
            }
            return executeResult[0].c_address ?? "";
        }

        /// <summary>
        /// Получить тип процедуры
        /// </summary>
        /// <returns></returns>
        public virtual string ПолучитьТипПроцедуры()
        {
            string q = @"
                SELECT
                    ProcedureList.shortname
                FROM ManagerProcedure
                    INNER JOIN ProcedureList ON ManagerProcedure.procedure_id = ProcedureList.procedure_id
                WHERE ManagerProcedure.manproc_id=@man_proc_id;";

            List<dynamic> executeResult = this.c.execute_query(q, new { man_proc_id = m_current_manproc_id.ToString("B") });
            // Just as with the address, anything other than one row gives "".
            if (1 != executeResult.Count)
            {
                log.Debug(string.Format("АБЭДО не найден тип процедуры {0:B}", m_current_manproc_id));
                return "";
            }
            return executeResult[0].shortname ?? "";
        }

        /// <summary>
        /// Возвращает наименование основания введения процедуры
        /// </summary>
        /// <param name="foundationType">BeginFoundation из таблицы ManagerProcedure</param>
        /// <returns></returns>
        private static string GetFoundation(int foundationType)
        {
            // Only the codes -1 to 2 have names. Any other value is logged as a warning and yields
            // an empty string.
            switch (foundationType)
            {
                case -1:
                    return "Вышеупомянутое";
                case 0:
                    return "Решение";
                case 1:
                    return "Определение";
                case 2:
                    return "Постановление";
                default:
                    log.Warn(string.Format("Неизвестный тип для foundationType = {0} в {1}.", foundationType, nameof(GetFoundation)));
                    return string.Empty;
            }
        }

        /// <summary>
        /// The keys must equal the strings returned by GetFoundation exactly. A new case added
        /// there without an entry here is logged and yields an empty string.
        /// </summary>
        private static readonly Dictionary<string, string> BeginFoundationAblative = new Dictionary<string, string>
        {
            { "Вышеупомянутое", "Вышеупомянутым" }, { "Решение", "Решением" }, { "Определение", "Определением" }, { "Постановление", "Постановлением" },
        };

        /// <summary>
        /// Возвращает оформленное ablative в творительном падеже наименование основания введения процедуры.
        /// </summary>
        /// <remarks>https://www.dokipedia.ru/glossary/10-2-7-tvoritelnyy-padezhtextrm-instrumental-case</remarks>
        private static string GetFoundationAblative(int foundationType)
        {
            string BeginFoundation = GetFoundation(foundationType);
            // An unknown code was already logged in GetFoundation, so it returns empty here
            // without a second warning.
            if (string.IsNullOrEmpty(BeginFoundation))
            {
                return string.Empty;
            }

            if (BeginFoundationAblative.TryGetValue(BeginFoundation, out string abl))
            {
                return abl;
            }

            log.Warn("Нет маппинга в творительный для foundation = '" + BeginFoundation + "' в " + nameof(GetFoundationAblative) + ".");
            return string.Empty;
        }

        /// <summary>
        /// Метод отдает список банков(БИК и текст реквизитов)
        /// </summary>
        /// <returns></returns>
        public virtual List<EVRONOBank> ПолучитьБанки()
        {
            // The empty list is a fresh instance on every call.
            return new List<EVRONOBank>();
        }

        #region - подкласс ManagerProcedure -

        /// <summary>
        /// Путь к папке исходящей почты
        /// </summary>
        /// <returns></returns>
        public virtual string ИсходящаяПочтаКаталог()
        {
            // Null means no outgoing mail folder is configured in this base class.
            return null;
        }

        /// <summary>
        /// Получить настройки сервера
        /// </summary>
        /// <returns></returns>
        public virtual string GetFileStorage()
        {
            return null;
        }

        /// <summary>
        /// Получить данные по процедуре по ИНН АУ, ИНН Должника и типу процедуры
        /// </summary>
        /// <param name="ManagerINN"></param>
        /// <param name="DebtorINN"></param>
        /// <param name="Procedure"></param>
        /// <returns></returns>
        public virtual List<EVRONOManagerProcedure> ПоискПроцедуры(string ManagerINN, string DebtorINN, string Procedure)
        {
            // This default returns null, not an empty list, so callers must handle null.
            return null;
        }

        /// <summary>
        /// Добавить строку в табличку Входящей почты
        /// </summary>
        /// <param name="mailId"></param>
        /// <param name="manproc_id"></param>
        /// <param name="Sender"></param>
        /// <param name="SenderDate"></param>
        /// <param name="Notes"></param>
        /// <param name="ReplyId"></param>
        /// <returns></returns>
        public virtual Guid ДобавитьВходящуюПочту(System.Guid mailId, System.Guid manproc_id, string Sender, string SenderDate, string Notes, string ReplyId)
        {
            // Guid.Empty signals that nothing was stored. ЕстьВходящаяПочта likewise reports no
            // mail by default.
            return Guid.Empty;
        }

        /// <summary>
        /// Есть ли входящая почта по данному guid
        /// </summary>
        /// <param name="mailId">guid письма</param>
        /// <returns>True - есть, False - нет</returns>
        public virtual bool ЕстьВходящаяПочта(Guid mailId)
        {
            return false;
        }
        #endregion
        #region - подкласс Account -

        /// <summary>
        /// Unlike the incoming-mail check, this default answers true, so callers treat every
        /// outgoing letter as already present.
        /// </summary>
        public virtual bool ЕстьИсходящаяПочта(string guid)
        {
            return true;
        }
        #endregion
        #region - подкласс DebtorEditor -
        #endregion
        #region Внешний отчет Континент
        public virtual void ОтправитьСтатистику(string debtorInn, string debtorOgrn, string debtorSnils, string markName)
        {
        }
        #endregion

        #endregion

        #region - service members -
        /// <summary>
        /// This is shared by all instances and defaults to the application's config AppSettings.
        /// Any constructor call that passes get_settings overwrites it for everyone.
        /// </summary>
        public static Func<NameValueCollection> m_get_settings = () => { return ConfigurationManager.AppSettings; };
        #endregion
    }
}
