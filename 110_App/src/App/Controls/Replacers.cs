/*
 * Fills placeholders in a text from a date or from a set value. Each Replacer owns one placeholder
 * and swaps every occurrence of it for GetReplacement. DateReplacer and its year variants use the
 * date given to SetDate, while TextReplacer subclasses return a value set through SetValue.
 * ReplacerList fans SetDate and Replace out to a sequence of these, so the date has to be set
 * before Replace for date-based output to be current.
 */
using System;
using System.Collections.Generic;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Passes the date and the text on to every replacer in the list.
    /// </summary>
    public class ReplacerList : IDateSink
    {
        /// <summary>
        /// Filled by a subclass; both methods iterate it without a null check.
        /// </summary>
        protected IEnumerable<IDateSink> replacers;

        public virtual void SetDate(DateTime date)
        {
            foreach (IDateSink replacer in replacers)
            {
                replacer.SetDate(date);
            }
        }

        public virtual bool Replace(ref string text)
        {
            bool result = false;
            foreach (IDateSink replacer in replacers)
            {
                // Uses |= rather than ||, so every replacer still runs after one has matched. Each
                // replacer sees the text as already changed by those before it, and the result is
                // true if at least one of them replaced something.
                result |= replacer.Replace(ref text);
            }
            return result;
        }
    }

    /// <summary>
    /// Replaces a placeholder in a text with a computed value.
    /// </summary>
    public abstract class Replacer : IDateSink
    {
        private string placeholder;

        public abstract string GetReplacement();

        public virtual void SetDate(DateTime date)
        {
        }

        public Replacer(string placeholder)
        {
            this.placeholder = placeholder;
        }

        /// <summary>
        /// Returns false and leaves text unchanged when the placeholder is absent. Otherwise
        /// GetReplacement is called once and all occurrences are replaced. A null text throws on
        /// Contains.
        /// </summary>
        public bool Replace(ref string text)
        {
            if (!text.Contains(placeholder))
            {
                return false;
            }
            text = text.Replace(placeholder, this.GetReplacement());
            return true;
        }
    }
}

namespace App.Adapters2
{
    /// <summary>
    /// Replaces the placeholder with the date.
    /// </summary>
    public class DateReplacer : App.Controls.Replacer
    {
        /// <summary>
        /// Holds DateTime.MinValue until SetDate is called.
        /// </summary>
        protected DateTime date;

        public override void SetDate(DateTime value)
        {
            date = value;
        }

        public override string GetReplacement()
        {
            return date.ToString();
        }

        public DateReplacer(string placeholder) : base(placeholder)
        {
        }
    }
}

namespace App.Formats
{
    /// <summary>
    /// Replaces the placeholder with the year of the date.
    /// </summary>
    public class YearReplacer : App.Adapters2.DateReplacer
    {
        public YearReplacer() : base(StringTable.YearPlaceholder())
        {
        }

        public override string GetReplacement()
        {
            return date.Year.ToString();
        }
    }

    /// <summary>
    /// Replaces the placeholder with the last two digits of the year.
    /// </summary>
    public class ShortYearReplacer : App.Adapters2.DateReplacer
    {
        public ShortYearReplacer() : base(StringTable.ShortYearPlaceholder())
        {
        }

        public override string GetReplacement()
        {
            // Takes the third and fourth characters of the year, so 2024 gives "24". A year below
            // 1000 has fewer than four digits and makes Substring throw
            // ArgumentOutOfRangeException; this includes the default date before SetDate is
            // called.
            return date.Year.ToString().Substring(2, 2);
        }
    }
}

namespace App.Calendar.Services
{
    /// <summary>
    /// Replaces the placeholder with a fixed text.
    /// </summary>
    public class TextReplacer : App.Controls.Replacer
    {
        public override string GetReplacement()
        {
            return replacement;
        }

        /// <summary>
        /// Starts as StringTable.Empty(), and only subclasses change it.
        /// </summary>
        protected string replacement = StringTable.Empty();

        public TextReplacer(string placeholder) : base(placeholder)
        {
        }
    }
}

namespace App.Formats
{
    public class CyrillicReplacer : App.Calendar.Services.TextReplacer
    {
        public const string ShortPattern = "К";
        public const string LongPattern = "ФК";

        public CyrillicReplacer() : base(StringTable.CyrillicPlaceholder())
        {
        }

        public void SetValue(string value)
        {
            replacement = value;
        }
    }

    public class AltCyrillicReplacer : App.Calendar.Services.TextReplacer
    {
        public AltCyrillicReplacer() : base(StringTable.AltCyrillicPlaceholder())
        {
        }

        public void SetValue(string value)
        {
            replacement = value;
        }
    }
}
