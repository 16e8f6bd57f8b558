/*
 * Builds a text string from a fixed prefix followed by named parameters, each written through its
 * own format string. Callers register parameters with Add, fill them with SetValue, then call
 * Build.
 */
using System;
using System.Linq;
using System.Text;
using System.Collections.Generic;

namespace OBVEVO.CaseBook.Export.Common
{
    class XmlBuildParameters
    {
        internal class Parameter
        {
            public string Name { get; set; }
            public string Format { get; set; }
            public string Value { get; set; }
            
        }
        protected Dictionary<string, Parameter> _params = new Dictionary<string, Parameter>();
        string _docName = null;

        public XmlBuildParameters(string prefix)
        {
            _docName = prefix;
        }

        /// <summary>
        /// Re-adding an existing key replaces the parameter and resets its value to empty.
        /// </summary>
        public virtual XmlBuildParameters Add(string key, string format) {
            var p = new Parameter() { Name = key, Format = format, Value = string.Empty };
            if(_params.ContainsKey(key))
                _params[key] = p;
            else
                _params.Add(key, p);
            
            return this;
        }

        /// <summary>
        /// For prefix "Doc" and one parameter with format "_{0}" and value "5", the result is
        /// "Doc_5". With checkEmpty set, any empty value throws InvalidOperationException;
        /// otherwise an empty parameter adds nothing.
        /// </summary>
        public virtual string Build(bool checkEmpty = true)
        {
            var sb = new StringBuilder();
            sb.Append(_docName);

            foreach (var parameter in _params.Values)
            {
                var val = parameter.Value;
                var str = !string.IsNullOrEmpty(val) ? parameter.Format : "{0}";
                if(checkEmpty && string.IsNullOrEmpty(val))
                    throw new InvalidOperationException();
                sb.AppendFormat(str, parameter.Value);
            }

            return sb.ToString();
        }

        public virtual void SetValue(string lastName, string val)
        {
            // Matches by suffix, so key "Name" is chosen for "LastName". If several keys match,
            // the first one enumerated wins; with no match the value is dropped.
            var key = _params.Keys.FirstOrDefault(x => lastName.EndsWith(x));
            if (key != null)
                _params[key].Value = val;
        }
    }
}
