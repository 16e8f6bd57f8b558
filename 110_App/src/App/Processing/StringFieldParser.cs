/*
 * Typed column parsers built on FieldParser: each Append converts a raw string and calls the
 * subclass's apply method only when conversion succeeds, so unconvertible input is skipped without
 * error. The string parser passes any non-null value, and the int parser needs a value that
 * int.TryParse accepts. The double parser tries three decimal separators in turn. The date parser
 * needs a value other than the string-table empty-date text that DateTime.TryParse accepts under
 * the current culture.
 */
using System;
using App.Formats2;
using App.Import2;
using App.Resources;

namespace App.Processing;

public abstract class StringFieldParser : FieldParser
{
    public StringFieldParser(char key, string text, string title) : base(key, text, title)
    {
    }

    protected abstract void ApplyText(string p0, ITypeProvider p1);

    public override void Append(string value, ITypeProvider target)
    {
        // An empty string is still applied; only null is skipped.
        if (value != null) ApplyText(value, target);
    }
}

public abstract class IntFieldParser : FieldParser
{
    public IntFieldParser(char key, string text, string title) : base(key, text, title)
    {
    }

    protected abstract void ApplyInt(int p0, ITypeProvider p1);

    public override void Append(string value, ITypeProvider target)
    {
        // int.TryParse uses integer style and the current culture, so a value like "12.5" is
        // skipped.
        if (!string.IsNullOrEmpty(value) && int.TryParse(value, out var num)) ApplyInt(num, target);
    }
}

public abstract class DoubleFieldParser : FieldParser
{
    public DoubleFieldParser(char key, string text, string title) : base(key, text, title)
    {
    }

    protected abstract void ApplyDouble(double p0, ITypeProvider p1);

    public override void Append(string value, ITypeProvider target)
    {
        if (TryParse(value, out var num)) ApplyDouble(num, target);
    }

    public bool TryParse(string value, out double result)
    {
        result = 0.0;
        if (string.IsNullOrEmpty(value))
            return false;
        var styles = System.Globalization.NumberStyles.Any;
        // Matches of the string-table cleanup pattern become the group separator first, so every
        // culture tried below treats them as digit grouping.
        value = System.Text.RegularExpressions.Regex.Replace(value, StringTable.NumberCleanupPattern(), StringTable.GroupSeparator());
        // Each attempt uses a fresh clone of the current culture that differs only in decimal
        // separator; the first that parses wins, and if all three fail, result ends as 0.
        if (double.TryParse(value, styles, CreateCulture(StringTable.PrimaryDecimalSeparator()), out result))
            return true;
        if (double.TryParse(value, styles, CreateCulture(StringTable.SecondaryDecimalSeparator()), out result))
            return true;
        return double.TryParse(value, styles, CreateCulture(StringTable.TertiaryDecimalSeparator()), out result);
    }

    protected System.Globalization.CultureInfo CreateCulture(string separator)
    {
        // CurrentCulture can be read-only, so a clone is changed instead, which also leaves the
        // thread's culture untouched.
        var cultureInfo = (System.Globalization.CultureInfo)System.Globalization.CultureInfo.CurrentCulture.Clone();
        cultureInfo.NumberFormat.CurrencyDecimalSeparator = separator;
        cultureInfo.NumberFormat.NumberDecimalSeparator = separator;
        cultureInfo.NumberFormat.PercentDecimalSeparator = separator;
        cultureInfo.NumberFormat.CurrencyGroupSeparator = StringTable.GroupSeparator();
        cultureInfo.NumberFormat.NumberGroupSeparator = StringTable.GroupSeparator();
        cultureInfo.NumberFormat.PercentGroupSeparator = StringTable.GroupSeparator();
        return cultureInfo;
    }
}

public abstract class DateFieldParser : FieldParser
{
    public DateFieldParser(char key, string text, string title) : base(key, text, title)
    {
    }

    protected abstract void ApplyDate(DateTime p0, ITypeProvider p1);

    public override void Append(string value, ITypeProvider target)
    {
        // A null value differs from the empty-date text but fails DateTime.TryParse, so it is
        // skipped as well.
        if (value != StringTable.EmptyDateText() && DateTime.TryParse(value, out var time)) ApplyDate(time, target);
    }
}
