/*
 * Stores named string values for action scripts and returns them by name, with an empty string
 * standing for any missing name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Interop.Elrolor
{
    public class ElrolorActionParams
    {
        private readonly Dictionary<String,String> srcParams = new Dictionary<string, string>();
        public string GetDataByParamName(string name)
        {
            if (srcParams != null) if (srcParams.Any(d => d.Key == name)) return srcParams.First(d => d.Key == name).Value;
            return string.Empty;
        }

        /// <summary>
        /// The result keeps the order and length of names. For names ["a","b"] with only "b"
        /// stored, the result is ["", the value of b]. A null array throws when it is counted.
        /// </summary>
        public string[] GetParamsDataByNames(string[] names)
        {
            var result = new string[names.Count()];

            for (int i = 0; i <  names.Count(); i++)
            {
                if (srcParams.Any(d => d.Key == names[i])) result[i] = srcParams.First(d => d.Key == names[i]).Value;
                else result[i] = "";
            }
            
            return result;
        }

        public Dictionary<string, string> GetAllParams()
        {
            return srcParams;
        }

        public void AddData(string key, string value)
        {
            // Null or empty keys and values are dropped, and an existing key is overwritten, so a
            // stored value is never empty.
            if (!String.IsNullOrEmpty(key) && !String.IsNullOrEmpty(value)) srcParams[key] = value;
        }

        public void ClearVault()
        {
            srcParams.Clear();
        }
    }
}
