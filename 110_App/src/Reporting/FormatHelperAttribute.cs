using System;

namespace Reporting
{
    /// <summary>
    /// Texts of a filter condition: its title in a list, the description of the condition with the
    /// value as {0}, the SQL condition with the column as {0} and the value(s) as {1}, {2}, and the
    /// pattern the value is put into (for LIKE).
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class FormatHelperAttribute : Attribute
    {
        public FormatHelperAttribute(string title, string description, string condition, string valueFormat = "{0}")
        {
            Title = title;
            Description = description;
            Condition = condition;
            ValueFormat = valueFormat;
        }

        public string Title { get; }

        public string Description { get; }

        public string Condition { get; }

        public string ValueFormat { get; }
    }
}
