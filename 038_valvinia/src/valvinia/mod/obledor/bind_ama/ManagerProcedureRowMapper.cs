/*
 * Converts a manager-procedure data row into a РеквизитыПроцедуры model. It turns the nullable ids
 * into strings and picks a procedure type code, a case number and the bankruptcy-recognition date.
 * GetProcStartDate chooses the date and is also exposed as an extension method. GetProcedureType
 * and GetCaseNumber each test columns in a fixed priority order and return the first match, or an
 * empty string when nothing matches.
 */
using System;
using static OBVEVO.Data.ManagerProcedureDS;

namespace valvinia.mod.obledor.bind_ama
{
    internal static class ManagerProcedureRowMapper
    {
        /// <summary>
        /// Маппинг строки ManagerProcedureRow в РеквизитыПроцедуры
        /// </summary>
        internal static qualavik.obledor.seed.РеквизитыПроцедуры MapToРеквизитыПроцедуры(this ManagerProcedureRow row)
        {
            // A null row gives a null model.
            if (row == null) return null;
            
            DateTime? procStartDate = GetProcStartDate(row);

            // Null ids become empty strings rather than "0", so an absent id stays distinct from
            // id zero. ИспользоватьEmailПроцедуры is true only when manager_email is non-null and
            // non-empty, and Email may be an empty string either way.
            return new qualavik.obledor.seed.РеквизитыПроцедуры
            {
                ama_Id = row.Ismanproc_idNull() ? string.Empty : row.manproc_id.ToString(),
                ama_managerId = row.Ismanager_idNull() ? string.Empty : row.manager_id.ToString(),
                ama_debtorId = row.Isdeptor_idNull() ? string.Empty : row.deptor_id.ToString(),
                Тип_процедуры = GetProcedureType(row),
                Email = row.Ismanager_emailNull() ? string.Empty : row.manager_email,
                ИспользоватьEmailПроцедуры = !row.Ismanager_emailNull() && !string.IsNullOrEmpty(row.manager_email),
                НомерДела = GetCaseNumber(row),
                ДатаПризнанияБанкротом = procStartDate.HasValue ? procStartDate.Value.ToString("dd.MM.yyyy") : string.Empty
            };
        }
        
        /// <summary>
        /// Возвращает дату признания банкротом (proc_start_resolute или procedure_start).
        /// </summary>
        internal static DateTime? GetProcStartDate(this ManagerProcedureRow row)
        {
            // proc_start_resolute takes priority over procedure_start. When both are null the
            // result is null, and the mapped date becomes an empty string.
            DateTime? procStartDate = null;
            if (!row.Isproc_start_resoluteNull())
            {
                procStartDate = row.proc_start_resolute;
            }
            else if (!row.Isprocedure_startNull())
            {
                procStartDate = row.procedure_start;
            }
            return procStartDate;
        }
        
        /// <summary>
        /// Normalises the procedure type to a short code. It tries p_shortname first, then
        /// p_readablename, and finally falls back to the raw p_shortname.
        /// </summary>
        private static string GetProcedureType(ManagerProcedureRow row)
        {
            if (row == null) return string.Empty;
            
            // Сначала проверяем сокращенное название и преобразуем его в формат из сервиса
            if (!row.Isp_shortnameNull() && !string.IsNullOrEmpty(row.p_shortname))
            {
                // Uppercasing with the invariant culture makes the checks below case-insensitive,
                // so "реализ" matches "РЕАЛИЗ". The checks run top to bottom and the first hit
                // wins, so a short name containing both РЕАЛИЗ and РЕСТРУКТ maps to РИ.
                string shortname = row.p_shortname.ToUpperInvariant();
                
                // Косвенная проверка для РИ (реализация)
                if (shortname.Contains("РЕАЛИЗ") || shortname == "РИ")
                    return "РИ";
                
                // Косвенная проверка для РД (реструктуризация)
                if (shortname.Contains("РЕСТРУКТ") || shortname == "РД")
                    return "РД";
                
                // Косвенная проверка для УД
                if (shortname.Contains("УПРАВЛ") || shortname == "УД")
                    return "УД";
                
                // Косвенная проверка для КП (конкурсное производство)
                if (shortname.Contains("КОНКУР") || shortname == "КП")
                    return "КП";
                
                // Косвенная проверка для ОД (отсутствующий должник)
                if (shortname.Contains("ОТСУТСТВ") || shortname == "ОД")
                    return "ОД";
                
                // Косвенная проверка для ВУ (внешнее управление)
                if (shortname.Contains("ВНЕШН") || shortname == "ВУ")
                    return "ВУ";
                
                // Косвенная проверка для Н (наблюдение)
                if (shortname.Contains("НАБЛЮД") || shortname == "Н")
                    return "Н";
            }
            
            // Проверяем на полное название процедуры
            if (!row.Isp_readablenameNull() && !string.IsNullOrEmpty(row.p_readablename))
            {
                // Only the word stems tested below are recognised in the readable name. Any other
                // readable name falls through to the raw short name.
                string fullname = row.p_readablename.ToUpperInvariant();
                
                if (fullname.Contains("РЕАЛИЗАЦИЯ"))
                    return "РИ";
                
                if (fullname.Contains("РЕСТРУКТУРИЗАЦИЯ"))
                    return "РД";
                
                if (fullname.Contains("КОНКУРСНОЕ"))
                    return "КП";
                
                if (fullname.Contains("ОТСУТСТВУЮЩИЙ"))
                    return "КП";
                
                if (fullname.Contains("ВНЕШНЕЕ"))
                    return "ВУ";
                
                if (fullname.Contains("НАБЛЮДЕНИЕ"))
                    return "Н";
            }
            
            // Если не удалось определить по вышеуказанным критериям, возвращаем сокращенное название
            if (!row.Isp_shortnameNull())
            {
                // Returns p_shortname unchanged and in its original case. It can be an empty
                // string, since only null is excluded here.
                return row.p_shortname;
            }
            
            // Reached only when p_shortname is null and no readable-name stem matched.
            return string.Empty;
        }

        /// <summary>
        /// Uses verdict_id first, then verdict_def_id, skipping empty strings as well as nulls.
        /// </summary>
        private static string GetCaseNumber(ManagerProcedureRow row)
        {
            if (row == null) return string.Empty;
            
            // Номер дела: verdict_id или verdict_def_id (не пустой)
            if (!row.Isverdict_idNull() && !string.IsNullOrEmpty(row.verdict_id))
                return row.verdict_id;
                
            if (!row.Isverdict_def_idNull() && !string.IsNullOrEmpty(row.verdict_def_id))
                return row.verdict_def_id;
                
            return string.Empty;
        }
    }
}
