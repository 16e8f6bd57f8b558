/*
 * Converts rows from the debtor, procedure and manager tables into the seed objects
 * РеквизитыДолжника, РеквизитыПроцедуры and РеквизитыАУ, either building new ones or overwriting
 * an existing object in place. Two static entry points hand the inherited Module workflows a
 * lambda that creates a DocumentRequestBridge once a connection is supplied. The mappers replace a
 * column with an empty string when its paired check is true, and prefer separate name, phone and
 * case-number columns over fallbacks. Nested address, passport and account objects come from
 * shared helpers, so the build and update paths fill fields alike.
 */
using valvinia.db;
using valvinia.mod.obledor;
using qualavik.obledor.seed;
using App.Resources;
using CreditorRegistry;
using DataSync;
using System;
using System.Linq;
using System.Windows.Forms;

namespace Efrsb.Messages
{
    /// <summary>
    /// Методы-мосты с AMA к модулю РОСА
    /// </summary>
    public class SpecialAccountRequests : Module
    {
        //------------------------------------------------------------------------------
        /// <summary> Сформировать заявку на открытие спецсчетов </summary>
        public static string CreateOpenSpecialAccountRequest(string номер_договора_в_системе_РОСА,
        IEntityGateway исполнитель, Guid лот, bool показывать_возможные_ошибки, IWin32Window владелец = null) =>
            Сформировать_заявку_на_открытие_спецсчетов(номер_договора_в_системе_РОСА,
                connection => new DocumentRequestBridge(connection, исполнитель, лот, показывать_возможные_ошибки, владелец));
        //------------------------------------------------------------------------------
        //------------------------------------------------------------------------------
        /// <summary> Прочитать архив в системе РОСА и отправить </summary>
        public static void ReadArchiveAndSend(string путь_к_архиву_в_системе_РОСА, string номер_договора_в_системе_РОСА,
            IEntityGateway исполнитель, Guid лот, bool показывать_возможные_ошибки, IWin32Window владелец = null) =>
            Прочитать_архив_и_отправить(путь_к_архиву_в_системе_РОСА, номер_договора_в_системе_РОСА,
                connection => new DocumentRequestBridge(connection, исполнитель, лот, показывать_возможные_ошибки, владелец));
        //------------------------------------------------------------------------------
    }

    /// <summary>
    /// Extension methods that turn a DebtorTable.DebtorRow into a РеквизитыДолжника, either as a
    /// new object or by overwriting an existing one.
    /// </summary>
    internal static class DebtorSeedMapper
    {
        /// <summary>
        /// A null row gives null. Otherwise this fills identity, name parts, gender, ИНН, address
        /// and passport, with the name parts resolved by the helpers below.
        /// </summary>
        internal static РеквизитыДолжника ToSeedDebtor(this DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
            {
                return null;
            }

            РеквизитыДолжника debtorInfo = new РеквизитыДолжника();
            debtorInfo.ama_id = rosaDebtor.A.ToString();
            debtorInfo.Фамилия = GetLastName(rosaDebtor);
            debtorInfo.Имя = GetFirstName(rosaDebtor);
            debtorInfo.Отчество = GetMiddleName(rosaDebtor);
            // Пол is false whenever bj() is true, and otherwise takes Y.
            debtorInfo.Пол = !rosaDebtor.bj() && rosaDebtor.Y;
            debtorInfo.ИНН = rosaDebtor.ar() ? string.Empty : rosaDebtor.C;
            debtorInfo.Адрес = GetAddress(rosaDebtor);
            debtorInfo.Паспорт = GetPassport(rosaDebtor);
            return debtorInfo;
        }

        /// <summary>
        /// Prefers the separate x column, otherwise takes the first space-separated word of a; for
        /// example "X Y Z" gives "X". Returns an empty string when neither source has a value.
        /// </summary>
        private static string GetLastName(DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
                return string.Empty;

            // Пытаемся получить из отдельных полей
            if (!rosaDebtor.bi() && !string.IsNullOrEmpty(rosaDebtor.x))
                return rosaDebtor.x;
            if (!rosaDebtor.ao() && !string.IsNullOrEmpty(rosaDebtor.a))
            {
                // RemoveEmptyEntries drops runs of spaces, so "X  Y" still splits into two parts.
                // Only the space character separates words, and a value of only spaces yields no
                // parts and falls through to an empty string.
                string[] parts = rosaDebtor.a.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length >= 1) return parts[0];
            }
            return string.Empty;
        }

        /// <summary>
        /// Same scheme as GetLastName, using column w and the second word of a: "X Y Z" gives "Y",
        /// while a one-word a gives an empty string.
        /// </summary>
        private static string GetFirstName(DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
                return string.Empty;

            // Пытаемся получить из отдельных полей
            if (!rosaDebtor.bg() && !string.IsNullOrEmpty(rosaDebtor.w))
                return rosaDebtor.w;
            if (!rosaDebtor.ao() && !string.IsNullOrEmpty(rosaDebtor.a))
            {
                string[] parts = rosaDebtor.a.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length >= 2) return parts[1];
            }
            return string.Empty;
        }

        /// <summary>
        /// Uses column X, otherwise the third word of a. Words after the third are ignored, so "X Y
        /// Z W" gives "Z".
        /// </summary>
        private static string GetMiddleName(DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
                return string.Empty;

            // Пытаемся получить из отдельных полей
            if (!rosaDebtor.bh() && !string.IsNullOrEmpty(rosaDebtor.X))
                return rosaDebtor.X;
            if (!rosaDebtor.ao() && !string.IsNullOrEmpty(rosaDebtor.a))
            {
                string[] parts = rosaDebtor.a.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length >= 3) return parts[2];
            }
            return string.Empty;
        }

        /// <summary>
        /// Returns null unless at least one of the four address columns passes its check and is
        /// non-empty, so a blank address is omitted rather than returned as an object of empty
        /// strings.
        /// </summary>
        private static Адрес GetAddress(DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
                return null;

            // Проверяем, есть ли хоть какие-то данные об адресе
            bool hasAddressData =
                !rosaDebtor.Bc() && !string.IsNullOrEmpty(rosaDebtor.h) ||
                !rosaDebtor.Bd() && !string.IsNullOrEmpty(rosaDebtor.I) ||
                !rosaDebtor.Be() && !string.IsNullOrEmpty(rosaDebtor.i) ||
                !rosaDebtor.Bf() && !string.IsNullOrEmpty(rosaDebtor.J);

            // Если нет данных об адресе, возвращаем null
            if (!hasAddressData)
                return null;

            // Once any part exists, all four fields are set, with the missing ones as empty
            // strings.
            Адрес address = new Адрес();
            address.Индекс = rosaDebtor.Bc() ? string.Empty : rosaDebtor.h;
            address.Регион = rosaDebtor.Bd() ? string.Empty : rosaDebtor.I;
            address.Город = rosaDebtor.Be() ? string.Empty : rosaDebtor.i;
            address.УлицаДомКвартира = rosaDebtor.Bf() ? string.Empty : rosaDebtor.J;

            return address;
        }

        /// <summary>
        /// Unlike GetAddress, this returns a passport object for any non-null row, even when every
        /// field ends up empty.
        /// </summary>
        private static ПаспортныеДанные GetPassport(DebtorTable.DebtorRow rosaDebtor)
        {
            if (rosaDebtor == null)
                return null;

            ПаспортныеДанные passport = new ПаспортныеДанные();

            passport.Серия = rosaDebtor.bl() ? string.Empty : rosaDebtor.Z;
            passport.Номер = rosaDebtor.bm() ? string.Empty : rosaDebtor.z;
            passport.Выдан = rosaDebtor.bp() ? string.Empty : rosaDebtor.aB;
            passport.КодПодразделения = rosaDebtor.bo() ? string.Empty : rosaDebtor.aa;
            // Both dates are formatted with the pattern from StringTable.ci(), the same pattern
            // the procedure mapper uses for its date.
            passport.ДатаВыдачи = rosaDebtor.bn() ? string.Empty : rosaDebtor.aA.ToString(StringTable.ci());
            passport.ДатаРождения = rosaDebtor.bq() ? string.Empty : rosaDebtor.ab.ToString(StringTable.ci());
            passport.МестоРождения = rosaDebtor.br() ? string.Empty : rosaDebtor.aC;

            return passport;
        }

        /// <summary>
        /// Обновляет существующие реквизиты должника данными из строки должника.
        /// </summary>
        internal static РеквизитыДолжника UpdateDebtor(this РеквизитыДолжника debtorInfo, DebtorTable.DebtorRow rosaDebtor)
        {
            // A null target or null row leaves the target untouched and returns it as given, which
            // may be null.
            if (debtorInfo == null || rosaDebtor == null)
            {
                return debtorInfo;
            }

            // The scalar fields use the same rules as ToSeedDebtor, so they match a freshly built
            // object field for field.
            debtorInfo.ama_id = rosaDebtor.A.ToString();
            debtorInfo.Фамилия = GetLastName(rosaDebtor);
            debtorInfo.Имя = GetFirstName(rosaDebtor);
            debtorInfo.Отчество = GetMiddleName(rosaDebtor);
            debtorInfo.Пол = !rosaDebtor.bj() && rosaDebtor.Y;
            debtorInfo.ИНН = rosaDebtor.ar() ? string.Empty : rosaDebtor.C;

            // Обновляем адрес
            if (debtorInfo.Адрес == null)
            {
                // A missing address is built through GetAddress and can stay null when the row has
                // no address data.
                debtorInfo.Адрес = GetAddress(rosaDebtor);
            }
            else
            {
                // An existing address is overwritten in place rather than replaced, so it stays
                // non-null even when all four columns are blank, unlike the fresh build.
                debtorInfo.Адрес.Индекс = rosaDebtor.Bc() ? string.Empty : rosaDebtor.h;
                debtorInfo.Адрес.Регион = rosaDebtor.Bd() ? string.Empty : rosaDebtor.I;
                debtorInfo.Адрес.Город = rosaDebtor.Be() ? string.Empty : rosaDebtor.i;
                debtorInfo.Адрес.УлицаДомКвартира = rosaDebtor.Bf() ? string.Empty : rosaDebtor.J;
            }

            // Обновляем паспорт
            if (debtorInfo.Паспорт == null)
            {
                // The passport follows the same build-or-overwrite choice; GetPassport does not
                // return null here because the row is non-null.
                debtorInfo.Паспорт = GetPassport(rosaDebtor);
            }
            else
            {
                debtorInfo.Паспорт.Серия = rosaDebtor.bl() ? string.Empty : rosaDebtor.Z;
                debtorInfo.Паспорт.Номер = rosaDebtor.bm() ? string.Empty : rosaDebtor.z;
                debtorInfo.Паспорт.Выдан = rosaDebtor.bp() ? string.Empty : rosaDebtor.aB;
                debtorInfo.Паспорт.КодПодразделения = rosaDebtor.bo() ? string.Empty : rosaDebtor.aa;
                debtorInfo.Паспорт.ДатаВыдачи = rosaDebtor.bn() ? string.Empty : rosaDebtor.aA.ToString(StringTable.ci());
                debtorInfo.Паспорт.ДатаРождения = rosaDebtor.bq() ? string.Empty : rosaDebtor.ab.ToString(StringTable.ci());
                debtorInfo.Паспорт.МестоРождения = rosaDebtor.br() ? string.Empty : rosaDebtor.aC;
            }

            return debtorInfo;
        }
    }

    /// <summary>
    /// Small text helpers that combine StringTable values with caller data.
    /// </summary>
    internal static class ApplicationText
    {
        private const string Сообщение_об_ошибке_об_отправке_эл_адреса = "заявление_об_использовании_эл_адреса";

        /// <summary>
        /// Prepends the text from StringTable.CGn() to the given message.
        /// </summary>
        internal static string AddPrefix(string сообщение) =>
            StringTable.CGn() + сообщение;

        internal static string FormatDate(DateTime дата)
        {
            // Year, month and day are passed as separate integers, so their layout and any padding
            // come entirely from the format string returned by CGO().
            return String.Format(StringTable.CGO(), дата.Year, дата.Month, дата.Day);
        }
    }

    /// <summary>
    /// Maps a ManagerProcedureDataSet row into a РеквизитыПроцедуры.
    /// </summary>
    internal static class ProcedureSeedMapper
    {
        /// <summary>
        /// A null row gives null. Each id is converted with ToString and becomes empty when its
        /// check (IsColumn11Null, au or aw) is true.
        /// </summary>
        internal static РеквизитыПроцедуры ToSeedProcedure(this ManagerProcedureDataSet.ManagerProcedureRow apu)
        {
            if (apu == null)
            {
                return null;
            }

            var датаПризнанияБанкротом = apu.GetRecognitionDate();

            // ИспользоватьEmailПроцедуры is true only when Cy() is false and aP is non-empty, so
            // it agrees with whether Email has text. The recognition date becomes an empty string
            // when GetRecognitionDate finds none.
            return new РеквизитыПроцедуры
            {
                ama_Id = apu.IsColumn11Null() ? string.Empty : apu.IdentifierValue4.ToString(),
                ama_managerId = apu.au() ? string.Empty : apu.A.ToString(),
                ama_debtorId = apu.aw() ? string.Empty : apu.B.ToString(),
                Тип_процедуры = GetProcedureType(apu),
                Email = apu.Cy() ? string.Empty : apu.aP,
                ИспользоватьEmailПроцедуры = !apu.Cy() && !string.IsNullOrEmpty(apu.aP),
                НомерДела = GetCaseNumber(apu),
                ДатаПризнанияБанкротом = датаПризнанияБанкротом.HasValue ? датаПризнанияБанкротом.Value.ToString(StringTable.ci()) : string.Empty
            };
        }

        /// <summary>
        /// Получает дату признания банкротом
        /// </summary>
        internal static DateTime? GetRecognitionDate(this ManagerProcedureDataSet.ManagerProcedureRow apu)
        {
            // Prefers DateValue13 when IsColumn36Null() is false, falls back to DateValue1 when
            // Bj() is false, and otherwise leaves null, which the caller turns into an empty
            // string.
            DateTime? датаПризнанияБанкротом = null;

            if (!apu.IsColumn36Null())
                датаПризнанияБанкротом = apu.DateValue13;
            else if (!apu.Bj())
                датаПризнанияБанкротом = apu.DateValue1;

            return датаПризнанияБанкротом;
        }

        /// <summary>
        /// Resolves the type in three steps. Column E is matched against seven pairs, then column d
        /// against six substrings, and finally E itself is returned unchanged, or empty.
        /// </summary>
        private static string GetProcedureType(ManagerProcedureDataSet.ManagerProcedureRow apu)
        {
            if (apu == null)
                return string.Empty;

            if (!apu.Bc() && !string.IsNullOrEmpty(apu.E))
            {
                // E is upper-cased with the invariant culture before matching, so the StringTable
                // values are compared against upper-case text.
                string type = apu.E.ToUpperInvariant();

                // Each test accepts either a substring match or an exact match. The first match in
                // this order wins, so an E containing two keys takes the earlier one.
                if (type.Contains(StringTable.CGo()) || type == StringTable.LocalText596())
                    return StringTable.LocalText596();
                if (type.Contains(StringTable.CGP()) || type == StringTable.LocalText594())
                    return StringTable.LocalText594();
                if (type.Contains(StringTable.CGp()) || type == StringTable.CachedString832())
                    return StringTable.CachedString832();
                if (type.Contains(StringTable.CGQ()) || type == StringTable.LocalText495())
                    return StringTable.LocalText495();
                if (type.Contains(StringTable.CGq()) || type == StringTable.LocalText497())
                    return StringTable.LocalText497();
                if (type.Contains(StringTable.CGR()) || type == StringTable.LocalText496())
                    return StringTable.LocalText496();
                if (type.Contains(StringTable.CGr()) || type == StringTable.LocalText494())
                    return StringTable.LocalText494();
            }

            // Column d is consulted only when E is missing, empty or matched none of the seven
            // tests above.
            if (!apu.Bb() && !string.IsNullOrEmpty(apu.d))
            {
                string type = apu.d.ToUpperInvariant();

                if (type.Contains(StringTable.CGS())) return StringTable.LocalText596();
                if (type.Contains(StringTable.CGs())) return StringTable.LocalText594();
                // Two different keys, CGT() and CGt(), both map to LocalText495().
                if (type.Contains(StringTable.CGT())) return StringTable.LocalText495();
                if (type.Contains(StringTable.CGt())) return StringTable.LocalText495();
                if (type.Contains(StringTable.CGU())) return StringTable.LocalText496();
                if (type.Contains(StringTable.CGu())) return StringTable.LocalText494();
            }

            // An unmatched E is returned in its original case, not the upper-cased copy; if Bc()
            // is true the result is empty.
            return apu.Bc() ? string.Empty : apu.E;
        }

        /// <summary>
        /// Prefers column G, falls back to column f, and returns an empty string when both are
        /// missing or empty.
        /// </summary>
        static string GetCaseNumber(ManagerProcedureDataSet.ManagerProcedureRow apu)
        {
            if (apu == null)
                return string.Empty;

            if (!apu.Bg() && !string.IsNullOrEmpty(apu.G))
                return apu.G;

            if (!apu.Bf() && !string.IsNullOrEmpty(apu.f))
                return apu.f;

            return string.Empty;
        }
    }

    /// <summary>
    /// Maps a ManagerDataSet row into a РеквизитыАУ, building nested address and account data and
    /// normalising phone numbers.
    /// </summary>
    internal static class ManagerSeedMapper
    {
        /// <summary>
        /// In a new object ПутьЗаявление is always null, and ПодписьАУ becomes null rather than
        /// empty when IsColumn61Null() is true; the other text fields use empty strings.
        /// </summary>
        internal static РеквизитыАУ ToSeedManager(this ManagerDataSet.ManagerRow er)
        {
            if (er == null)
            {
                return null;
            }

            return new РеквизитыАУ
            {
                ama_id = er.Column01.ToString(),
                Фамилия = er.IsColumn03Null() ? string.Empty : er.Column03,
                Имя = er.IsColumn02Null() ? string.Empty : er.Column02,
                Отчество = er.IsColumn04Null() ? string.Empty : er.Column04,
                Пол = !er.IsColumn05Null() && er.Column05,
                ИНН = er.IsColumn30Null() ? string.Empty : er.Column30,
                Email = er.IsColumn41Null() ? string.Empty : er.Column41,
                Телефон = GetPhone(er),
                Адрес = GetAddress(er),
                ПутьСканПаспорта = er.IsColumn42Null() ? string.Empty : er.Column42,
                ПутьЗаявление = null,
                ПодписьАУ = er.IsColumn61Null() ? null : er.Column61,
                УчетныеДанныеЕЛК = GetElkCredentials(er)
            };
        }

        /// <summary>
        /// Builds the address first and then checks it, so a row whose address columns hold only
        /// empty strings also yields null.
        /// </summary>
        private static Адрес GetAddress(ManagerDataSet.ManagerRow er)
        {
            if (er == null)
            {
                return null;
            }

            Адрес address = new Адрес();
            address.Индекс = er.IsColumn07Null() ? string.Empty : er.Column07;
            address.Регион = er.IsColumn06Null() ? string.Empty : er.Column06;
            address.Город = er.IsColumn08Null() ? string.Empty : er.Column08;
            address.УлицаДомКвартира = er.IsColumn09Null() ? string.Empty : er.Column09;

            // Если все поля адреса пустые, возвращаем null
            if (string.IsNullOrEmpty(address.Индекс) &&
                string.IsNullOrEmpty(address.Регион) &&
                string.IsNullOrEmpty(address.Город) &&
                string.IsNullOrEmpty(address.УлицаДомКвартира))
            {
                return null;
            }

            return address;
        }

        /// <summary>
        /// The result is null exactly when Column72 is false, because that case forces Email and
        /// Телефон to empty strings. When Column72 is true, an object is returned even if both are
        /// empty.
        /// </summary>
        private static УчетныеДанныеЕЛК GetElkCredentials(ManagerDataSet.ManagerRow er)
        {
            if (er == null)
            {
                return null;
            }

            var hasELK = er.Column72;
            var учетныеДанныеЕЛК = new УчетныеДанныеЕЛК
            {
                ЕстьЛК = hasELK,
                Email = !hasELK || er.IsColumn73Null() ? string.Empty : er.Column73,
                Телефон = !hasELK || er.IsColumn74Null() ? string.Empty : NormalizePhone(er.Column74)
            };

            // Если ЛК нет и все остальные поля пустые, возвращаем null
            if (!hasELK && string.IsNullOrEmpty(учетныеДанныеЕЛК.Email) && string.IsNullOrEmpty(учетныеДанныеЕЛК.Телефон))
                return null;

            return учетныеДанныеЕЛК;
        }

        /// <summary>
        /// Column11 takes priority over Column10. The chosen value is normalised, and an empty
        /// string is returned when neither has text.
        /// </summary>
        private static string GetPhone(ManagerDataSet.ManagerRow er)
        {
            if (er == null)
            {
                return string.Empty;
            }

            if (!er.IsColumn11Null() && !string.IsNullOrEmpty(er.Column11))
            {
                return NormalizePhone(er.Column11);
            }

            if (!er.IsColumn10Null() && !string.IsNullOrEmpty(er.Column10))
            {
                return NormalizePhone(er.Column10);
            }

            return string.Empty;
        }

        /// <summary>
        /// Keeps only digits. With fewer than ten left, the digits are returned without a prefix;
        /// otherwise the last ten follow the StringTable.aGM() text. Example: "8 (900) 123-45-67"
        /// gives "89001234567", whose last ten digits "9001234567" get the prefix, while "12-34"
        /// gives "1234".
        /// </summary>
        private static string NormalizePhone(string phone)
        {
            // Удаляем все нецифровые символы
            phone = new string(phone.Where(char.IsDigit).ToArray());

            // Если телефон меньше 10 цифр, возвращаем как есть
            if (phone.Length < 10)
                return phone;

            // Берем последние 10 цифр
            return StringTable.aGM() + phone.Substring(phone.Length - 10);
        }

        /// <summary>
        /// A null target or row returns the target as given. The fields follow ToSeedManager,
        /// except that ПутьЗаявление is left as it was.
        /// </summary>
        internal static РеквизитыАУ UpdateManager(this РеквизитыАУ rosaAssigner, ManagerDataSet.ManagerRow er)
        {
            if (rosaAssigner == null || er == null)
            {
                return rosaAssigner;
            }

            rosaAssigner.ama_id = er.Column01.ToString();
            rosaAssigner.Фамилия = er.IsColumn03Null() ? string.Empty : er.Column03;
            rosaAssigner.Имя = er.IsColumn02Null() ? string.Empty : er.Column02;
            rosaAssigner.Отчество = er.IsColumn04Null() ? string.Empty : er.Column04;
            rosaAssigner.Пол = !er.IsColumn05Null() && er.Column05;
            rosaAssigner.ИНН = er.IsColumn30Null() ? string.Empty : er.Column30;
            rosaAssigner.Email = er.IsColumn41Null() ? string.Empty : er.Column41;
            rosaAssigner.Телефон = GetPhone(er);

            // Обновляем адрес
            if (rosaAssigner.Адрес == null)
            {
                // A missing address is rebuilt through GetAddress and may remain null.
                rosaAssigner.Адрес = GetAddress(er);
            }
            else
            {
                // An existing address is overwritten in place and stays non-null even when every
                // column is blank.
                rosaAssigner.Адрес.Индекс = er.IsColumn07Null() ? string.Empty : er.Column07;
                rosaAssigner.Адрес.Регион = er.IsColumn06Null() ? string.Empty : er.Column06;
                rosaAssigner.Адрес.Город = er.IsColumn08Null() ? string.Empty : er.Column08;
                rosaAssigner.Адрес.УлицаДомКвартира = er.IsColumn09Null() ? string.Empty : er.Column09;
            }

            // Обновляем пути и подписи
            rosaAssigner.ПутьСканПаспорта = er.IsColumn42Null() ? string.Empty : er.Column42;
            rosaAssigner.ПодписьАУ = er.IsColumn61Null() ? null : er.Column61;

            // Обновляем учетные данные ЕЛК
            if (rosaAssigner.УчетныеДанныеЕЛК == null)
            {
                // A missing account object is built by GetElkCredentials and stays null when
                // Column72 is false.
                rosaAssigner.УчетныеДанныеЕЛК = GetElkCredentials(er);
            }
            else
            {
                // This in-place branch normalizes the account phone the same way as the fresh
                // build.
                rosaAssigner.УчетныеДанныеЕЛК.ЕстьЛК = er.Column72;
                // In place, the object is kept even when Column72 is false, holding ЕстьЛК false
                // with empty Email and Телефон, whereas a fresh build would give null.
                rosaAssigner.УчетныеДанныеЕЛК.Email = !er.Column72 || er.IsColumn73Null() ? string.Empty : er.Column73;
                rosaAssigner.УчетныеДанныеЕЛК.Телефон = !er.Column72 || er.IsColumn74Null() ? string.Empty : NormalizePhone(er.Column74);
            }

            return rosaAssigner;
        }
    }
}
