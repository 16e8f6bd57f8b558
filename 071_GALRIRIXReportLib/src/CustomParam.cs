/*
 * Holds a report parameter's key, value and display title. Equality and hashing look only at the
 * Parameter key, so two instances with the same key count as the same parameter. It also gives two
 * derived text forms: the title with spaces turned to underscores and other non-word characters
 * removed, and the upper-cased third dot-separated part of the key.
 */
namespace GALRIRIX.ReportLib
{
    public class CustomParam
    {
        private string _parameter;
        private object _value;
        private string _title;
        
        
        public string Parameter
        {
            get
            {
               return _parameter;
            }
            set
            {
                _parameter = value;
            }
        }

        public object Value
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }

        }

        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
            }
        }

        public string TitleNormalize
        {
            get
            {
                // Example: title " Net Sales (%) " trims to "Net Sales (%)", becomes
                // "Net_Sales_(%)", then the \W removal leaves "Net_Sales_". A null Title throws on
                // Trim.
                string result = System.Text.RegularExpressions.Regex.Replace(Title.Trim().Replace(" ", "_"),
                    @"\W", "");

                return result;

            }
        }

        public string ParemeterShort
        {
            get
            {
                return GetParmShortName();
            }
        }

        public CustomParam(string parameter, string title)
        {
            Title = title;
            Parameter = parameter;
        }

        public override int GetHashCode()
        {
            return Parameter == null ? 0 : Parameter.GetHashCode();
        }

        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            // The cast throws if obj is not a CustomParam.
            return Parameter == ((CustomParam)obj).Parameter;
        }

        private string GetParmShortName()
        {
            if (string.IsNullOrEmpty(Parameter)) return Parameter;

            string[] sStr = Parameter.Split('.');

            // Example: "a.b.code.d" gives "CODE"; "a.b" gives an empty string, while a null or
            // empty key is returned unchanged above.
            return sStr.Length >= 3 ? sStr[2].ToUpper() : string.Empty;
        }

    }
}
