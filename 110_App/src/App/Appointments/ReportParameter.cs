/*
 * Describes a named report parameter with a label and a value. Equality and hashing depend only on
 * Name, so two instances with the same Name act as the same key whatever their labels or values.
 */
using System;
using System.Text.RegularExpressions;
using App.Resources;

namespace App.Appointments
{
    public class ReportParameter
    {
        private string name;
        private object currentValue;
        private string label;

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public object Value
        {
            get { return currentValue; }
            set { currentValue = value; }
        }

        public string Label
        {
            get { return label; }
            set { label = value; }
        }

        public string NormalizedLabel
        {
            // Label must be non-null: it is trimmed, one substring is replaced, and then the regex
            // matches are removed.
            get { return Regex.Replace(Label.Trim().Replace(StringTable.d(), StringTable.x()), StringTable.BLE(), StringTable.ao()); }
        }

        public string Key
        {
            get { return ExtractKey(); }
        }

        public ReportParameter(string name, string label)
        {
            Label = label;
            Name = name;
        }

        public override int GetHashCode()
        {
            return Name == null ? 0 : Name.GetHashCode();
        }

        public override bool Equals(object other)
        {
            if (other == null)
            {
                return false;
            }

            // The argument is cast directly, so an object that is not a ReportParameter throws
            // InvalidCastException.
            return (Name == ((ReportParameter)other).Name);
        }

        private string ExtractKey()
        {
            if (string.IsNullOrEmpty(Name))
            {
                return Name;
            }
            else
            {
                // The key is the third dot-separated segment in upper case: "a.b.c.d" gives "C",
                // "a.b" gives an empty string, and a null or empty Name is returned as is.
                string[] parts = Name.Split('.');
                if (parts.Length < 3)
                    return string.Empty;
                return parts[2].ToUpper();
            }
        }
    }
}
