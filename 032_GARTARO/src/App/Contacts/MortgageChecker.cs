using System;
using System.Collections.Generic;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;

namespace App.Contacts
{
    /// <summary>
    /// Проверка нахождения объекта имущества в залоге
    /// </summary>
    internal class MortgageChecker
    {
        private static readonly ILog log = LogManager.GetLogger(typeof(MortgageChecker));

        /// <summary>
        /// Возвращает признак нахождения объекта имущества в залоге
        /// </summary>
        /// <param name="item">Объект имущества</param>
        /// <returns>true, если у объекта указан залогодержатель</returns>
        internal static bool IsPledged(PersonalPropertyItem item)
        {
            try
            {
                var info = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                // An item counts as pledged only when a mortgagee object with a non-empty Name is
                // present; a key alone is not enough.
                if (info.ContainsKey("mortgagee"))
                {
                    // The mortgagee value is serialized back to JSON and parsed again as
                    // Mortgagee. A null value or a non-object throws and is reported as not
                    // pledged.
                    return !string.IsNullOrEmpty(JsonConvert.DeserializeObject<Mortgagee>(info["mortgagee"].ToString()).Name);
                }

                return false;
            }
            catch (Exception ex)
            {
                log.ErrorFormat("Ошибка при получении признака нахождения объекта в залоге: {0}", ex);

                return false;
            }
        }
    }
}
