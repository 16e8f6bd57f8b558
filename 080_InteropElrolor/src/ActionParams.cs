/*
 * Stores string parameter values by key for the scripts. Missing keys read as "", and empty values
 * are never stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Elrolor
{
    public class ActionParams
    {
        readonly Dictionary<string, string> _params = new Dictionary<string, string>();
       
        public string GetDataByParamName(string name)
        {
            if (_params != null)
            if (_params.Any(x => x.Key == name))
                return _params.First(x => x.Key == name).Value;
                        

            return String.Empty;
        }

        /// <summary>
        /// The result has the same length and order as names, with "" for each key that is absent.
        /// </summary>
        public string[] GetParamsDataByNames(string[] names)
        {
            string[] result = new string[names.Count()];
            for (int i = 0; i < names.Count(); i++)
            {
                if (_params.Any(x => x.Key == names[i]))
                    result[i] = _params.First(x => x.Key == names[i]).Value;                
                else
                    result[i] = "";
                
            }              


            return  result;
        }

        public Dictionary<string, string> GetAllParams()
        {
            // This is the live dictionary, so changes made by callers change the vault itself.
            return _params;

        }

        public void AddData(string key, string value)
        {
            // A null or empty key or value is ignored, so an empty value never clears an existing
            // entry. A non-empty value replaces the earlier one.
            if (!string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(value))
                _params[key] = value;
        }

        public void ClearVault()
        {
            _params.Clear();
           
        }
    }
}
