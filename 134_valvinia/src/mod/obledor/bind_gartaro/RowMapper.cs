/*
 * Turns one loosely typed database row into a РеквизитыПроцедуры graph, with nested manager,
 * debtor, address, passport and personal-account objects. Every column read goes through the
 * helper methods below. They turn null or DBNull into empty strings or defaults, write dates as
 * dd.MM.yyyy text, read numeric or string flags as booleans and normalize phone numbers. Several
 * fields take a primary column and a fallback column, and the helper uses the second only when the
 * first yields nothing.
 */
using qualavik.obledor.seed;
using System;
using System.Linq;

namespace valvinia.mod.obledor.bind_gartaro
{
    internal static class RowMapper
    {
        internal static РеквизитыПроцедуры MapToРеквизитыПроцедуры(dynamic row)
        {
            // A null row gives null rather than an empty object, so callers must check the result.
            if (row == null) return null;

            // Null or DBNull flags give different defaults here: the manager's Пол becomes true
            // and the debtor's becomes false. ИспользоватьEmailПроцедуры is true only when
            // manager_email is non-empty after trimming. The debtor's surname falls back to
            // fullname when last_name is blank.
            var процедура = new РеквизитыПроцедуры
            {
                ama_Id = GetStringValue(row.manproc_id), //Уникальный идентификатор процедуры в ЕФРСБ
                ama_managerId = GetStringValue(row.manager_id),  //Идентификатор АУ из ЕФРСБ
                ama_debtorId = GetStringValue(row.deptor_id), //Идентификатор должника из ЕФРСБ

                НомерДела = GetStringValue((object)row.verdict_id, (object)row.verdict_def_id), // Номер дела

                ДатаПризнанияБанкротом = GetDateValue(row.proc_start_resolute, row.procedure_start),

                Email = GetStringValue(row.manager_email),

                ИспользоватьEmailПроцедуры = !string.IsNullOrEmpty(GetStringValue(row.manager_email)),

                Тип_процедуры = GetStringValue(row.shortname), //Сокр. тип процедуры


                РеквизитыАУ = new РеквизитыАУ
                {
                    ama_id = GetStringValue(row.manager_id),
                    Фамилия = GetStringValue(row.m_lastname),
                    Имя = GetStringValue(row.m_firstname),
                    Отчество = GetStringValue(row.m_middlename),
                    Пол = GetBoolValue(row.m_sex, defaultValue: true),
                    ИНН = GetStringValue(row.m_inn),
                    Email = GetStringValue(row.m_email),
                    Телефон = GetPhoneValue(row.m_celphone, row.m_phone),
                    Адрес = new Адрес
                    {
                        Индекс = GetStringValue(row.m_a_index),
                        Регион = GetStringValue(row.m_a_region),
                        Город = GetStringValue(row.m_a_city),
                        УлицаДомКвартира = GetStringValue(row.m_a_address)
                    },
                    ПодписьАУ = GetBytesValue(row.m_sign_image),
                    УчетныеДанныеЕЛК = new УчетныеДанныеЕЛК {
                        ЕстьЛК = GetBoolValue(row.m_has_elk_skb, defaultValue: false),
                        Email = GetStringValue(row.m_email_elk_skb),
                        Телефон = GetStringValue(row.m_phone_elk_skb)
                    }
                },
                РеквизитыДолжника = new РеквизитыДолжника
                {
                    ama_id = GetStringValue(row.deptor_id),
                    Фамилия = GetStringValue((object)row.last_name, (object)row.fullname),
                    Имя = GetStringValue(row.first_name),
                    Отчество = GetStringValue(row.middle_name),
                    Пол = GetBoolValue(row.sex, defaultValue: false),
                    ИНН = GetStringValue(row.inn),
                    Адрес = new Адрес
                    {
                        Регион = GetStringValue(row.region1),
                        Город = GetStringValue(row.city),
                        УлицаДомКвартира = GetStringValue(row.a_address)
                    },
                    Паспорт = new ПаспортныеДанные
                    {
                        Серия = GetStringValue(row.passport_series),
                        Номер = GetStringValue(row.passport_number),
                        Выдан = GetStringValue(row.passport_given),
                        КодПодразделения = GetStringValue(row.passport_code),
                        ДатаВыдачи = GetDateValue(row.passport_date),
                        ДатаРождения = GetDateValue(row.date_birth),
                        МестоРождения = GetStringValue(row.place_birth)
                    }
                }
            };

            return процедура;
        }


        // =========== Вспомогательные методы ===========

        internal static string GetStringValue(object value, string defaultValue = null)
        {
            // Never returns null when the default is null; it gives string.Empty, so callers can
            // test results with IsNullOrEmpty alone.
            if (value == null || value == DBNull.Value) return defaultValue ?? string.Empty;
            return value.ToString().Trim();
        }

        internal static byte[] GetBytesValue(object value)
        {
            if (value == null || value == DBNull.Value) return null;
            // Any non-null value that is not a byte array also gives null.
            return value as byte[];
        }

        /// <summary>
        /// Second value is used when the first is null, DBNull, or empty after trimming.
        /// If a caller passes dynamic members without casting them to object, the overload is picked at run time. When the second
        /// value is a string at run time, the (object, string) overload is chosen instead. That
        /// overload falls back only on null or DBNull, not on an empty first value.
        /// </summary>
        private static string GetStringValue(object value1, object value2)
        {
            string result = GetStringValue(value1);
            if (!string.IsNullOrEmpty(result)) return result;
            // For example, a verdict_id of "   " trims to empty, so verdict_def_id is used.
            return GetStringValue(value2);
        }

        private static string GetDateValue(object value)
        {
            if (value == null || value == DBNull.Value) return string.Empty;
            // The dots are literal, so 5 March 2021 becomes "05.03.2021".
            if (value is DateTime dt) return dt.ToString("dd.MM.yyyy");
            // Non-DateTime values are parsed with the current culture's rules, and unparseable
            // text gives an empty string rather than an error.
            if (DateTime.TryParse(value.ToString(), out DateTime parsedDate))
                return parsedDate.ToString("dd.MM.yyyy");
            return string.Empty;
        }

        private static string GetDateValue(object value1, object value2)
        {
            var result = GetDateValue(value1);
            // The second date is used when the first is missing or unparseable. For example, if
            // proc_start_resolute is DBNull and procedure_start is 2020-01-15, the result is
            // "15.01.2020".
            if (string.IsNullOrEmpty(result)) return GetDateValue(value2);
            return result;

        }


        internal static bool GetBoolValue(object value, bool defaultValue = false)
        {
            if (value == null || value == DBNull.Value) return defaultValue;
            if (value is bool b) return b;
            if (value is sbyte s) return s != 0;
            if (value is byte b2) return b2 != 0;
            if (value is short s2) return s2 != 0;
            if (value is int i) return i != 0;
            if (value is long l) return l != 0;
            // Strings are compared as they are, without trimming. "TRUE", "1" and "-1" give true,
            // but " 1", "yes" or any other string gives false, not defaultValue.
            if (value is string s3) return s3.Equals("True", StringComparison.OrdinalIgnoreCase) ||
                                           s3.Equals("1") || s3.Equals("-1");
            // Types not matched above, such as decimal, get defaultValue.
            return defaultValue;
        }

        internal static string GetPhoneValue(object celphone, object phone)
        {
            string result = GetStringValue(celphone);
            // The mobile number wins whenever it is non-blank, and the landline is read only
            // otherwise.
            if (!string.IsNullOrEmpty(result))
                return FormatPhoneNumber(result);

            return FormatPhoneNumber(GetStringValue(phone));
        }

        /// <summary>
        /// Numbers with 10 or more digits keep their last ten digits and are prefixed with 7. For
        /// example, "8 (912) 345-67-89" becomes digits "89123456789" and then "79123456789".
        /// </summary>
        private static string FormatPhoneNumber(string phone)
        {
            // Удаляем все не-цифры
            phone = new string(phone.Where(c => char.IsDigit(c)).ToArray());
            // Shorter inputs come back with only their digits and no country prefix, so an empty
            // input stays empty.
            if (phone.Length < 10) return phone;
            // Берем последние 10 цифр и добавляем 7
            return "7" + phone.Substring(phone.Length - 10);
        }
    }
}
