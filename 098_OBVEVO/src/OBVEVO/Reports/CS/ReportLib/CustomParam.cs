/*
 * Describes one report parameter: a dotted parameter path, a display title and a value of any
 * type, plus two derived forms: the title with spaces turned into underscores and other non-word
 * characters removed, and the upper-cased third segment of the path. Equality and hashing look
 * only at Parameter, so instances that differ only in title or value are treated as the same entry
 * in hashed collections.
 */
using System;
using System.Text.RegularExpressions;

namespace OBVEVO.Reports.CS.ReportLib
{
	public class CustomParam
	{
        /// <summary>
        /// Параметр
        /// </summary>
        public String Parameter { get; set; }

        /// <summary>
        /// Значение
        /// </summary>
        public Object Value { get; set; }

        /// <summary>
        /// Заголовок
        /// </summary>
        public String Title { get; set; }

        /// <summary>
        /// Заголовок нормализованный
        /// </summary>
        public String TitleNormalize => Regex.Replace(Title.Trim().Replace(" ", "_"), @"\W", "");

        /// <summary>
        /// Параметр короткий
        /// </summary>
        public String ParemeterShort => GetParemeterShort();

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
            if (obj == null)
            {
                return false;
            }
            return Parameter == ((CustomParam)obj).Parameter;
        }

        private String GetParemeterShort()
        {
            if (String.IsNullOrEmpty(Parameter))
            {
                return Parameter;
            }
            var parameters = Parameter.Split('.');
            // For "a.b.c.d" the split gives four parts and the result is "C"; for "a.b" there is
            // no third part, so an empty string comes back.
            if (parameters.Length < 3)
            {
                return String.Empty;
            }
            return parameters[2].ToUpper();
        }
	}
}
