/*
 * Maps a manager data row into a РеквизитыАУ model, or refreshes an existing one in place. Nulls
 * become empty strings, and the nested address and УчетныеДанныеЕЛК parts are built from the row.
 * Phone numbers from the contact columns and from the ЕЛК columns both pass through
 * FormatPhoneNumber, so they share one digits-only form. MapToРеквизитыАУ and UpdateFromRow use
 * the same helpers, but an update keeps existing nested objects and overwrites their fields rather
 * than replacing them. A part that would map to null therefore stays as an object with empty
 * fields.
 */
using System.Linq;
using static OBVEVO.Data.ManagerDS;

namespace valvinia.mod.obledor.bind_ama
{
    internal static class ManagerRowMapper
    {
        /// <summary>
        /// Маппинг строки ManagerRow в РеквизитыАУ (полностью заполненный)
        /// </summary>
        internal static qualavik.obledor.seed.РеквизитыАУ MapToРеквизитыАУ(this ManagerRow row)
        {
            // A null row gives a null model.
            if (row == null) return null;

            // ПутьЗаявление starts as null, and UpdateFromRow never touches it, so a value set
            // later survives updates. ПодписьАУ stays null, not empty, when sign_image is null.
            return new qualavik.obledor.seed.РеквизитыАУ
            {
                ama_id = row.manager_id.ToString(),
                Фамилия = row.IslastnameNull() ? string.Empty : row.lastname,
                Имя = row.IsfirstnameNull() ? string.Empty : row.firstname,
                Отчество = row.IsmiddlenameNull() ? string.Empty : row.middlename,
                Пол = !row.IssexNull() && row.sex,
                ИНН = row.IsinnNull() ? string.Empty : row.inn,
                Email = row.IsemailNull() ? string.Empty : row.email,
                Телефон = GetPhoneNumber(row),
                Адрес = MapToАдрес(row),
                ПутьСканПаспорта = row.IsfilestorageNull() ? string.Empty : row.filestorage,
                ПутьЗаявление = null, // Будет заполняться при генерации заявки
                ПодписьАУ = row.Issign_imageNull() ? null : row.sign_image, // Сертификат электронной подписи АУ
                УчетныеДанныеЕЛК = MapToУчетныеДанныеЕЛК(row)
            };
        }
        
        /// <summary>
        /// Маппинг строки ManagerRow в Адрес
        /// </summary>
        private static qualavik.obledor.seed.Адрес MapToАдрес(ManagerRow row)
        {
            // Fills all four fields first, then returns null if every field is null or empty. A
            // missing address is therefore null rather than an object of empty strings.
            if (row == null) return null;

            var адрес = new qualavik.obledor.seed.Адрес
            {
                Индекс = row.Isa_indexNull() ? string.Empty : row.a_index,
                Регион = row.Isa_regionNull() ? string.Empty : row.a_region,
                Город = row.Isa_cityNull() ? string.Empty : row.a_city,
                УлицаДомКвартира = row.Isa_addressNull() ? string.Empty : row.a_address
            };
            
            // Если поля пустые, то и адреса нет
            if (string.IsNullOrEmpty(адрес.Индекс) &&
                string.IsNullOrEmpty(адрес.Регион) &&
                string.IsNullOrEmpty(адрес.Город) &&
                string.IsNullOrEmpty(адрес.УлицаДомКвартира))
            {
                return null;
            }
            
            return адрес;
        }

        /// <summary>
        /// Маппинг учетных данных ЕЛК из строки ManagerRow.
        /// </summary>
        private static qualavik.obledor.seed.УчетныеДанныеЕЛК MapToУчетныеДанныеЕЛК(ManagerRow row)
        {
            if (row == null) return null;
            
            // When has_elk_skb is false, Email and Телефон are forced to empty, so the check below
            // always passes and the method returns null. An object comes back only when
            // has_elk_skb is true.
            bool hasЕЛК = row.has_elk_skb;
            var учетныеДанные = new qualavik.obledor.seed.УчетныеДанныеЕЛК
            {
                ЕстьЛК = hasЕЛК,
                Email = hasЕЛК && !row.Isemail_elk_skbNull() ? row.email_elk_skb : string.Empty,
                Телефон = hasЕЛК && !row.Isphone_elk_skbNull() ? FormatPhoneNumber(row.phone_elk_skb) : string.Empty
            };
            
            // Если нет ЕЛК и нет учетных данных - возвращаем null
            if (!hasЕЛК && string.IsNullOrEmpty(учетныеДанные.Email) && string.IsNullOrEmpty(учетныеДанные.Телефон))
            {
                return null;
            }
            
            return учетныеДанные;
        }

        /// <summary>
        /// Uses celphone before phone, skipping empty strings, and formats whichever is chosen.
        /// </summary>
        private static string GetPhoneNumber(ManagerRow row)
        {
            if (row == null) return string.Empty;
            
            // Телефон: celphone или phone, с коррекцией номера
            if (!row.IscelphoneNull() && !string.IsNullOrEmpty(row.celphone))
                return FormatPhoneNumber(row.celphone);
            // FormatPhoneNumber keeps only the digits. With ten or more digits it puts 7 before
            // the last ten, so "8 (900) 123-45-67" becomes 89001234567, then 9001234567, then
            // 79001234567. With fewer than ten digits it returns the bare digits, so "123-45"
            // gives 12345.
            if (!row.IsphoneNull() && !string.IsNullOrEmpty(row.phone))
                return FormatPhoneNumber(row.phone);
                
            return string.Empty;
        }
        
        /// <summary>
        /// Форматирует номер телефона в формат 7xxxxxxxxxx
        /// </summary>
        private static string FormatPhoneNumber(string phone)
        {
            // Удаляем все нецифровые символы
            phone = new string(phone.Where(c => char.IsDigit(c)).ToArray());
            
            // Если номер слишком короткий, возвращаем как есть
            if (phone.Length < 10)
                return phone;
                
            // Берём последние 10 цифр и добавляем 7 в начало
            return "7" + phone.Substring(phone.Length - 10);
        }
        
        /// <summary>
        /// Обновляет существующую модель АУ данными из строки ManagerRow.
        /// </summary>
        /// <param name="model">Модель АУ для обновления</param>
        /// <param name="row">Строка с данными арбитражного управляющего</param>
        /// <returns>Обновленная модель</returns>
        internal static qualavik.obledor.seed.РеквизитыАУ UpdateFromRow(this qualavik.obledor.seed.РеквизитыАУ model, ManagerRow row)
        {
            // If either argument is null, the model is returned unchanged.
            if (model == null || row == null) return model;
            
            model.ama_id = row.manager_id.ToString();
            model.Фамилия = row.IslastnameNull() ? string.Empty : row.lastname;
            model.Имя = row.IsfirstnameNull() ? string.Empty : row.firstname;
            model.Отчество = row.IsmiddlenameNull() ? string.Empty : row.middlename;
            model.Пол = !row.IssexNull() && row.sex;
            model.ИНН = row.IsinnNull() ? string.Empty : row.inn;
            model.Email = row.IsemailNull() ? string.Empty : row.email;
            model.Телефон = GetPhoneNumber(row);
            
            // Обновляем адрес, если модель существует, иначе создаем новый
            if (model.Адрес == null)
            {
                // Can leave Адрес null when the row has no address parts, as in a fresh map.
                model.Адрес = MapToАдрес(row);
            }
            else
            {
                // The existing address is kept and overwritten field by field, even with empty
                // strings, so it never goes back to null.
                model.Адрес.Индекс = row.Isa_indexNull() ? string.Empty : row.a_index;
                model.Адрес.Регион = row.Isa_regionNull() ? string.Empty : row.a_region;
                model.Адрес.Город = row.Isa_cityNull() ? string.Empty : row.a_city;
                model.Адрес.УлицаДомКвартира = row.Isa_addressNull() ? string.Empty : row.a_address;
            }
            
            // ПутьЗаявление is not set anywhere in this method, so its current value is kept.
            model.ПутьСканПаспорта = row.IsfilestorageNull() ? string.Empty : row.filestorage;
            model.ПодписьАУ = row.Issign_imageNull() ? null : row.sign_image;
            
            // Обновляем учетные данные ЕЛК, если модель существует, иначе создаем новую
            if (model.УчетныеДанныеЕЛК == null)
            {
                // Stays null when has_elk_skb is false, because MapToУчетныеДанныеЕЛК returns an
                // object only when the flag is true.
                model.УчетныеДанныеЕЛК = MapToУчетныеДанныеЕЛК(row);
            }
            else
            {
                // The existing object is kept. With the flag false it stays present, with ЕстьЛК
                // false and empty Email and Телефон, instead of becoming null.
                model.УчетныеДанныеЕЛК.ЕстьЛК = row.has_elk_skb;
                model.УчетныеДанныеЕЛК.Email = row.has_elk_skb && !row.Isemail_elk_skbNull() ? row.email_elk_skb : string.Empty;
                model.УчетныеДанныеЕЛК.Телефон = row.has_elk_skb && !row.Isphone_elk_skbNull() ? FormatPhoneNumber(row.phone_elk_skb) : string.Empty;
            }
            
            // Returns the same instance it modified.
            return model;
        }
    }
}
