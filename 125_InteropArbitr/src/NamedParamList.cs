/*
 * Holds key-value parameters and looks them up by key, singly or in groups. Every lookup takes the
 * first entry with a matching key, so a later duplicate key is never returned.
 */
using System.Collections.Generic; 
using System.Linq;
using System;

namespace Interop.Arbitr
{
    public class NamedParamList : List<NamedParam>
    {
        /// <summary>
        /// First throws InvalidOperationException when no entry has the key, here and in
        /// GetParamsByNames.
        /// </summary>
        public NamedParam GetParamByName(string name) {
            return this.First(e => e.Key == name);
        }

        public NamedParamList GetParamsByNames(string[] names) {
            var resultList = new NamedParamList();
            foreach (var name in names)
                resultList.Add(this.First(e => e.Key == name));
            return resultList;
        }//end of GetParamsByNames

        /// <summary>
        /// A missing name ends the loop and appends one entry with empty key and value. For
        /// example, names {a, x, b} with x missing give {a's value, empty string}, and b is not
        /// read.
        /// </summary>
        public Object[] GetParamsValuesByNames(string[] names) {
            var resultList = new NamedParamList();
            try {
                foreach (var name in names)
                    resultList.Add(this.First(e => e.Key == name));
            }
            catch (System.Exception) {
                resultList.Add(new NamedParam() { Key = string.Empty, value = string.Empty });            
            }
            return resultList.Select(e => e.value).ToArray();
        }//end of GetParamsValuesByNames

        public Object GetParamValueByName(string name) {
            return this.First(e => e.Key == name).value;
        }//end of GetParamValueByName

        public bool CheckExistParam(string name) {
            return this.Any(e => e.Key == name);
        }//end of CheckExistParam
    }
}
