/*
 * Turns a debtor data row into a new РеквизитыДолжника model, or refreshes an existing model in
 * place. Each nullable column is read through its Is...Null check, so database nulls become empty
 * strings, false or null parts. MapToРеквизитыДолжника and UpdateFromRow share the same name,
 * address and passport helpers, so both paths resolve names and format dates the same way. Name
 * parts use their own columns first and fall back to splitting fullname. On a fresh map Адрес is
 * null when the row has no address data. An update of a model that already holds an Адрес instead
 * keeps that object and overwrites its fields.
 */
using System;
using static OBVEVO.Data.DeptorDS;

namespace valvinia.mod.obledor.bind_ama
{
    internal static class DeptorRowMapper
    {
        /// <summary>
        /// Маппинг строки DeptorRow в РеквизитыДолжника
        /// </summary>
        internal static qualavik.obledor.seed.РеквизитыДолжника MapToРеквизитыДолжника(this DeptorRow row)
        {
            // A null row gives a null model rather than an empty one, so callers must expect null.
            if (row == null) return null;

            // A null sex column maps to false, so after mapping an unknown sex cannot be told
            // apart from false.
            return new qualavik.obledor.seed.РеквизитыДолжника
            {
                ama_id = row.deptor_id.ToString(),
                Фамилия = GetLastName(row),
                Имя = GetFirstName(row), 
                Отчество = GetMiddleName(row),
                Пол = !row.IssexNull() && row.sex,
                ИНН = row.IsinnNull() ? string.Empty : row.inn,
                Адрес = MapToАдрес(row),
                Паспорт = MapToПаспортныеДанные(row)
            };
        }

        /// <summary>
        /// The last_name column wins when non-empty. Otherwise the first space-separated token of
        /// fullname is used, and failing that an empty string.
        /// </summary>
        private static string GetLastName(DeptorRow row)
        {
            if (row == null) return string.Empty;
            
            if (!row.Islast_nameNull() && !string.IsNullOrEmpty(row.last_name))
                return row.last_name;
            
            if (!row.IsfullnameNull() && !string.IsNullOrEmpty(row.fullname))
            {
                // Splitting on the space character with RemoveEmptyEntries drops runs of spaces,
                // so fullname "  A   B " yields ["A", "B"]. Tabs and other whitespace are not
                // separators and stay inside a token.
                string[] nameParts = row.fullname.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (nameParts.Length >= 1)
                    return nameParts[0];
            }
            
            return string.Empty;
        }

        /// <summary>
        /// Uses the same fallback as GetLastName but takes the second token. Each name part falls
        /// back on its own, so a row with last_name filled and first_name null still takes the
        /// first name from fullname.
        /// </summary>
        private static string GetFirstName(DeptorRow row)
        {
            if (row == null) return string.Empty;
            
            if (!row.Isfirst_nameNull() && !string.IsNullOrEmpty(row.first_name))
                return row.first_name;
            
            if (!row.IsfullnameNull() && !string.IsNullOrEmpty(row.fullname))
            {
                string[] nameParts = row.fullname.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                // A one-word fullname has no second token and gives an empty first name.
                if (nameParts.Length >= 2)
                    return nameParts[1];
            }
            
            return string.Empty;
        }

        /// <summary>
        /// The third token of fullname is the fallback, so fullname "A B C D" gives "C" and the
        /// fourth token is dropped.
        /// </summary>
        private static string GetMiddleName(DeptorRow row)
        {
            if (row == null) return string.Empty;
            
            if (!row.Ismiddle_nameNull() && !string.IsNullOrEmpty(row.middle_name))
                return row.middle_name;
            
            if (!row.IsfullnameNull() && !string.IsNullOrEmpty(row.fullname))
            {
                string[] nameParts = row.fullname.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (nameParts.Length >= 3)
                    return nameParts[2];
            }
            
            return string.Empty;
        }
        
        /// <summary>
        /// Builds the address only when at least one of post_index, region1, city or a_address is
        /// non-empty; otherwise it returns null. A null Адрес therefore means the row had no
        /// address at all.
        /// </summary>
        private static qualavik.obledor.seed.Адрес MapToАдрес(DeptorRow row)
        {
            if (row == null) return null;
            
            // Проверяем, есть ли хотя бы один компонент адреса
            if ((row.Ispost_indexNull() || string.IsNullOrEmpty(row.post_index)) &&
                (row.Isregion1Null() || string.IsNullOrEmpty(row.region1)) &&
                (row.IscityNull() || string.IsNullOrEmpty(row.city)) &&
                (row.Isa_addressNull() || string.IsNullOrEmpty(row.a_address)))
            {
                return null;
            }
            
            // Once any part is present, the remaining null columns become empty strings, never
            // null.
            return new qualavik.obledor.seed.Адрес
            {
                Индекс = row.Ispost_indexNull() ? string.Empty : row.post_index,
                Регион = row.Isregion1Null() ? string.Empty : row.region1,
                Город = row.IscityNull() ? string.Empty : row.city,
                УлицаДомКвартира = row.Isa_addressNull() ? string.Empty : row.a_address
            };
        }

        /// <summary>
        /// For a non-null row this always returns an object, even when every passport column is
        /// null, so Паспорт is never null after a fresh map.
        /// </summary>
        private static qualavik.obledor.seed.ПаспортныеДанные MapToПаспортныеДанные(DeptorRow row)
        {
            if (row == null) return null;

            // Dates use the custom format dd.MM.yyyy, where the dots are literal characters. The
            // result is a two-digit day and month and a four-digit year whatever the culture's
            // date separator.
            return new qualavik.obledor.seed.ПаспортныеДанные
            {
                Серия = row.Ispassport_seriesNull() ? string.Empty : row.passport_series,
                Номер = row.Ispassport_numberNull() ? string.Empty : row.passport_number,
                Выдан = row.Ispassport_givenNull() ? string.Empty : row.passport_given,
                КодПодразделения = row.Ispassport_codeNull() ? string.Empty : row.passport_code,
                ДатаВыдачи = row.Ispassport_dateNull() ? string.Empty : row.passport_date.ToString("dd.MM.yyyy"),
                ДатаРождения = row.Isdate_birthNull() ? string.Empty : row.date_birth.ToString("dd.MM.yyyy"),
                МестоРождения = row.Isplace_birthNull() ? string.Empty : row.place_birth
            };
        }
        
        /// <summary>
        /// Обновляет существующую модель данными из строки.
        /// </summary>
        /// <param name="model">Модель для обновления</param>
        /// <param name="row">Строка с данными должника</param>
        /// <returns>Обновленная модель</returns>
        internal static qualavik.obledor.seed.РеквизитыДолжника UpdateFromRow(this qualavik.obledor.seed.РеквизитыДолжника model, DeptorRow row)
        {
            // If either argument is null, nothing changes and the model is returned as given,
            // which may itself be null.
            if (model == null || row == null) return model;
            
            model.ama_id = row.deptor_id.ToString();
            model.Фамилия = GetLastName(row);
            model.Имя = GetFirstName(row);
            model.Отчество = GetMiddleName(row);
            model.Пол = !row.IssexNull() && row.sex;
            model.ИНН = row.IsinnNull() ? string.Empty : row.inn;
            
            // Обновляем адрес, если модель адреса существует
            if (model.Адрес == null)
            {
                // When there is no address object yet, this can leave Адрес null for a row without
                // address parts, matching a fresh map.
                model.Адрес = MapToАдрес(row);
            }
            else
            {
                // The existing address object is kept and every field is overwritten, even with
                // empty strings. Stale values do not survive, but Адрес never goes back to null.
                model.Адрес.Индекс = row.Ispost_indexNull() ? string.Empty : row.post_index;
                model.Адрес.Регион = row.Isregion1Null() ? string.Empty : row.region1;
                model.Адрес.Город = row.IscityNull() ? string.Empty : row.city;
                model.Адрес.УлицаДомКвартира = row.Isa_addressNull() ? string.Empty : row.a_address;
            }
            
            // Обновляем паспортные данные, если модель существует
            if (model.Паспорт == null)
            {
                // Creates the passport only when the model has none; the result is never null here
                // because row is non-null.
                model.Паспорт = MapToПаспортныеДанные(row);
            }
            else
            {
                // Overwrites field by field on the same passport instance, so other references to
                // that instance see the new values.
                model.Паспорт.Серия = row.Ispassport_seriesNull() ? string.Empty : row.passport_series;
                model.Паспорт.Номер = row.Ispassport_numberNull() ? string.Empty : row.passport_number;
                model.Паспорт.Выдан = row.Ispassport_givenNull() ? string.Empty : row.passport_given;
                model.Паспорт.КодПодразделения = row.Ispassport_codeNull() ? string.Empty : row.passport_code;
                model.Паспорт.ДатаВыдачи = row.Ispassport_dateNull() ? string.Empty : row.passport_date.ToString("dd.MM.yyyy");
                model.Паспорт.ДатаРождения = row.Isdate_birthNull() ? string.Empty : row.date_birth.ToString("dd.MM.yyyy");
                model.Паспорт.МестоРождения = row.Isplace_birthNull() ? string.Empty : row.place_birth;
            }
            
            // Returns the same instance it modified.
            return model;
        }
    }
}
