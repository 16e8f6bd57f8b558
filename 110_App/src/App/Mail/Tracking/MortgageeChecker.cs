/*
 * Decides whether a personal property item records a mortgagee. It reads the item's ItemInfo JSON
 * as a key/value map, looks for one entry and checks that the entry's name is non-empty. Any
 * failure, such as malformed JSON or a missing map, is logged and answered with false.
 */
using log4net;
using Newtonsoft.Json;
using OBVEVO.Domain.PersonalProperty;
using System;
using System.Collections.Generic;
using App.Resources;

namespace App.Mail.Tracking
{
    internal class MortgageeChecker
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(MortgageeChecker));

        internal static bool HasMortgagee(PersonalPropertyItem item)
        {
            try
            {
                Dictionary<string, object> values = JsonConvert.DeserializeObject<Dictionary<string, object>>(item.ItemInfo);
                if (values.ContainsKey(StringTable.aNQ()))
                {
                    // The map value is turned back into JSON text with ToString and deserialized a
                    // second time as a Mortgagee.
                    Mortgagee mortgagee = JsonConvert.DeserializeObject<Mortgagee>(values[StringTable.aNQ()].ToString());
                    return !string.IsNullOrEmpty(mortgagee.Name);
                }
                return false;
            }
            catch (Exception e)
            {
                Log.ErrorFormat(StringTable.COq(), e);
                return false;
            }
        }
    }
}
