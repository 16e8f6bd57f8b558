/*
 * Static helpers for converting between strings and dates, numbers and integers, taking substrings
 * by 1-based position, and small text and date tasks. The class has a private constructor, so it
 * is only used through its static members. Parsing and default formatting follow the current
 * thread culture, and the fixed format strings come from StringTable. DateTime.MinValue and the
 * empty string both mean "no value": ParseDate turns empty text into MinValue, and the date
 * formatters give special text for MinValue instead of formatting it.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Collections;
using log4net;
using System.Threading;
using System.Globalization;
using System.Reflection;
using System.Linq;
using App.Resources;

namespace App.CreditorDemands;

public sealed class ConversionHelper
{
    // Не допускаем создание экземпляра класса
    private ConversionHelper()
    {
    }

    /// <summary>
    /// Trims vТекст, which therefore must not be null. Only when vИдентификатор is neither null nor
    /// empty does it append the trimmed identifier and vСправка through the format string
    /// CachedString944.
    /// </summary>
    public static string ComposeLine(string vИдентификатор, string vСправка, string vТекст)
    {
        System.Text.StringBuilder vИмя = new System.Text.StringBuilder();
        vИмя.Append(vТекст.Trim());
        if (vИдентификатор != null && vИдентификатор != string.Empty)
        {
            vИмя.AppendFormat(StringTable.CachedString944(), vИдентификатор.Trim(), vСправка);
        }
        return vИмя.ToString();
    }

    /// <summary>
    /// Valid means ParseDate threw nothing. An empty string therefore counts as valid, because
    /// ParseDate maps it to MinValue, while null fails because ParseExact throws on it.
    /// </summary>
    public static bool IsValidDate(string vДата)
    {
        try
        {
            ParseDate(vДата);
            return true;
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// MinValue marks an unset date and gives an empty string; any other date uses the current
    /// culture's short date pattern.
    /// </summary>
    public static string ToShortDateOrEmpty(System.DateTime vDate)
    {
        if (vDate == System.DateTime.MinValue)
        {
            return string.Empty;
        }

        return vDate.ToShortDateString();
    }

    /// <summary>
    /// An unset date gives the CachedString945 text, and any other date is formatted with
    /// CachedString946.
    /// </summary>
    public static string FormatDateTime(System.DateTime vDate)
    {
        if (vDate == System.DateTime.MinValue)
        {
            return StringTable.CachedString945();
        }

        return vDate.ToString(StringTable.CachedString946());
    }

    /// <summary>
    /// The text must match one of the two StringTable formats exactly, read in the current thread
    /// culture. Empty text returns MinValue without parsing; null and non-matching text make
    /// ParseExact throw.
    /// </summary>
    public static System.DateTime ParseDate(string vStrDate)
    {
        if (vStrDate == string.Empty)
            return System.DateTime.MinValue;

        return System.DateTime.ParseExact(vStrDate, new string[] { StringTable.CachedString947(), StringTable.CachedString948() }, System.Threading.Thread.CurrentThread.CurrentCulture,
                                          System.Globalization.DateTimeStyles.None);
    }

    public static System.DateTime ParseDateOrDefault(string vStrDate, bool vThrowException)
    {
        try
        {
            // ParseDate already maps empty text to MinValue, so only null or text in neither
            // accepted format reaches the catch.
            return ParseDate(vStrDate);
        }
        catch
        {
            if (vThrowException)
            {
                return System.DateTime.MinValue;
            }
            else
            {
                throw;
            }
        }
    }

    /// <summary>
    /// Проверка числа
    /// </summary>
    public static bool IsNumber(string vValue)
    {
        double result;
        // NumberStyles.Float allows a sign, surrounding spaces, a decimal point and an exponent,
        // but no thousands separators. The null provider means the current culture, and null input
        // simply returns false.
        return Double.TryParse(vValue, NumberStyles.Float, null, out result);
    }

    /// <summary>
    /// Проверка числа
    /// </summary>
    public static bool IsCurrency(string vValue)
    {
        double result;
        // Currency style also accepts the culture's currency symbol and thousands separators, so
        // such text can pass here and fail IsNumber.
        return Double.TryParse(vValue, NumberStyles.Currency, null, out result);
    }

    /// <summary>
    /// FormatDouble and FormatDecimal share the composite format CachedString949.
    /// </summary>
    public static string FormatDouble(double vFloat)
    {
        return string.Format(StringTable.CachedString949(), vFloat);
    }

    public static string FormatDecimal(decimal vDecimal)
    {
        return string.Format(StringTable.CachedString949(), vDecimal);
    }

    /// <summary>
    /// Null or empty text gives zero; other text that does not fit the current culture's currency
    /// style makes Decimal.Parse throw.
    /// </summary>
    public static System.Decimal ParseCurrency(string vStr)
    {
        if (vStr == null || vStr == string.Empty)
        {
            return decimal.Zero;
        }
        return System.Decimal.Parse(vStr, NumberStyles.Currency);
    }

    /// <summary>
    /// Null or empty gives zero. Text ending in the CachedString950 suffix and longer than one
    /// character loses its last character before NumberStyles.Number parsing, which allows
    /// thousands separators and a decimal point but no currency symbol.
    /// </summary>
    public static System.Decimal ParseDecimal(string vStr)
    {
        if (vStr == null || vStr == string.Empty)
            return decimal.Zero;

        if (vStr.EndsWith(StringTable.CachedString950()))
        {
            if (vStr.Length > 1)
                vStr = vStr.Substring(0, vStr.Length - 1);

        }
        return System.Decimal.Parse(vStr, NumberStyles.Number);
    }

    public static string FormatCurrency(decimal vDecimal)
    {
        return string.Format(StringTable.CachedString951(), vDecimal);
    }

    /// <summary>
    /// Zero is shown as StringTable.ao(); other values use the default integer text.
    /// </summary>
    public static string FormatIntOrEmpty(int vValue)
    {
        if (vValue == 0)
        {
            return StringTable.ao();
        }

        return vValue.ToString();
    }

    /// <summary>
    /// Null or empty gives zero; other text goes to Int32.Parse, which throws on a bad format or on
    /// overflow.
    /// </summary>
    public static int ParseInt(string vValue)
    {
        if (vValue == null || vValue == string.Empty)
        {
            return 0;
        }
        return System.Int32.Parse(vValue, NumberStyles.Integer);
    }

    /// <summary>
    /// Возвращает первые vLength символов из строки vString
    /// </summary>
    public static string Left(string vString, int vLength)
    {
        // A null string or a non-positive length gives an empty string. A length past the end
        // returns the whole string, so Left("abc", 5) is "abc" and Left("abcdef", 3) is "abc".
        if (vString == null || vLength <= 0)
        {
            return string.Empty;
        }

        if (vString.Length >= vLength)
        {
            return vString.Substring(0, vLength);
        }

        return vString;
    }

    /// <summary>
    /// Возвращает последние vLength символов из строки vString
    /// </summary>
    public static string Right(string vString, int vLength)
    {
        // Uses the same guards as Left. Right("abcdef", 2) takes Substring(4) and gives "ef".
        if (vString == null || vLength <= 0)
        {
            return string.Empty;
        }
        if (vString.Length <= vLength)
        {
            return vString;
        }
        return vString.Substring(vString.Length - vLength);
    }

    /// <summary>
    /// Возвращает все символы из строки vString, исключая первые (vStartPosition - 1) символов
    /// </summary>
    public static string MidFrom(string vString, int vStartPosition)
    {
        // vStartPosition is 1-based, so MidFrom("abcdef", 3) calls Substring(2) and gives "cdef".
        // A start past the end gives an empty string, and a start below 1 makes Substring throw.
        if (vString == null)
        {
            return string.Empty;
        }
        if (vStartPosition > vString.Length)
        {
            return string.Empty;
        }
        return vString.Substring(vStartPosition - 1);
    }

    /// <summary>
    /// Возвращает vLength символов из строки vString начиная с позиции vStartPosition
    /// </summary>
    public static string Mid(string vString, int vStartPosition, int vLength)
    {
        // Positions are 1-based as in MidFrom. If the range fits, exactly vLength characters come
        // back; otherwise everything from the start is returned. Mid("abcdef", 2, 3) gives "bcd",
        // and Mid("abcdef", 5, 10) gives "ef".
        if (vString == null || vLength <= 0)
        {
            return string.Empty;
        }
        if (vStartPosition > vString.Length)
        {
            return string.Empty;
        }
        if (vStartPosition + vLength <= vString.Length)
        {
            return vString.Substring(vStartPosition - 1, vLength);
        }

        return vString.Substring(vStartPosition - 1);
    }

    /// <summary>
    /// Each requested day moves one calendar day forward and then past any Saturday and Sunday.
    /// Friday plus 1 gives Monday, and Thursday plus 2 also gives Monday. Zero or a negative count
    /// returns the date unchanged, even on a weekend. Only weekends are skipped, no other days.
    /// </summary>
    public static System.DateTime AddWorkingDays(System.DateTime vDate, int vShiftDays)
    {
        if (vShiftDays == 0)
            return vDate;

        while (vShiftDays > 0)
        {
            vShiftDays--;
            vDate = vDate.AddDays(1);
            while (vDate.DayOfWeek == System.DayOfWeek.Saturday || vDate.DayOfWeek == System.DayOfWeek.Sunday)
            {
                vDate = vDate.AddDays(1);
            }
        }

        return vDate;
    }

    /// <summary>
    /// The name must not be null. After trimming it, each '*', '/', ':', '?' and '\' becomes '_'
    /// and each '"', '&lt;', '&gt;' and '|' becomes '-', one for one, so the trimmed length is
    /// kept.
    /// </summary>
    public static string SanitizeFileName(string vFileItemIDFileName)
    {
        StringBuilder vResultFileName = new StringBuilder(vFileItemIDFileName.Trim());
        for (int i = 0; i < vResultFileName.Length; i++)
        {
            switch (vResultFileName[i])
            {
                case '*':
                case '/':
                case ':':
                case '?':
                case '\\':
                    {
                        vResultFileName[i] = '_'; break;
                    }
                case '"':
                case '<':
                case '>':
                case '|':
                    {
                        vResultFileName[i] = '-'; break;
                    }
            }
        }
        return vResultFileName.ToString();
    }

    /// <summary>
    /// A null type gives an empty list; a non-enum type makes Enum.GetNames throw
    /// ArgumentException.
    /// </summary>
    public static System.Collections.ArrayList GetEnumNames(Type vType)
    {
        System.Collections.ArrayList vRet = new System.Collections.ArrayList();
        if (vType != null)
        {
            string[] list = System.Enum.GetNames(vType);
            foreach (string buf in list)
            {
                vRet.Add(buf);
            }
        }

        return vRet;
    }

    /// <summary>
    /// Дополнение текстового представления целого числа vNumber ведущими '0'
    /// без создания StringBuilder - на скорости не сказывается
    /// </summary>
    /// <param name="vNumber">Число</param>
    /// <param name="vLength">Требуемая длина строки. Если длина строки окажется больше,
    /// строка не будет обрезана.
    /// </param>
    public static string PadNumber(int vNumber, int vLength)
    {
        // Prepends StringTable.d() once for each character the decimal text is short of vLength,
        // so PadNumber(7, 3) runs the loop twice.
        string vRet = vNumber.ToString();
        for (int i = vRet.Length; i < vLength; i++)
        {
            vRet = StringTable.d() + vRet;
        }

        return vRet;
    }

    /// <summary>
    /// Converts only the run of leading digits: "123abc" gives 123, while "abc", empty text and
    /// null give 0. A run too long for Int64, or characters that char.IsDigit accepts but
    /// Convert.ToInt64 does not, also end in the catch and give 0.
    /// </summary>
    public static long ParseLeadingLong(string vText)
    {
        int vPos = 0;
        if (vText == null)
            vText = string.Empty;

        while (vPos < vText.Length)
        {
            if (char.IsDigit(vText[vPos]) == false)
                break;
            vPos++;
        }

        if (vPos == 0)
            return 0;

        try
        {
            return System.Convert.ToInt64(vText.Substring(0, vPos));
        }
        catch
        {
            return 0;
        }
    }

    /// <summary>
    /// Removes every character found in vSymbols, working from the last match backwards and
    /// rescanning after each removal, so "a-b-c" with '-' gives "abc". vString must not be null.
    /// </summary>
    public static string RemoveChars(string vString, char[] vSymbols)
    {
        int vInd = vString.LastIndexOfAny(vSymbols);
        while (vInd != -1)
        {
            vString = vString.Remove(vInd, 1);
            vInd = vString.LastIndexOfAny(vSymbols);
        }
        return vString;
    }

    /// <summary>
    /// Repeats the pair replacement until no doubled vSymbol is left. For ',' the text "a,,,,b"
    /// becomes "a,,b" after the first pass and "a,b" after the second.
    /// </summary>
    public static string CollapseRepeats(string vString, char vSymbol)
    {
        string vValue = vSymbol.ToString() + vSymbol.ToString();
        while (vString.IndexOf(vValue) != -1)
        {
            vString = vString.Replace(vValue, vSymbol.ToString());
        }
        return vString;
    }

    /// <summary>
    /// Compares exactly against five StringTable keys and returns the matching StringTable text;
    /// any other value, including null, gives an empty string.
    /// </summary>
    public static string MapLabel(string vValue)
    {
        if (vValue == StringTable.CachedString952())
        {
            return StringTable.LocalText495();
        }
        if (vValue == StringTable.CachedString953())
        {
            return StringTable.LocalText494();
        }
        if (vValue == StringTable.CachedString954())
        {
            return StringTable.LocalText496();
        }
        if (vValue == StringTable.CachedString955())
        {
            return StringTable.LocalText594();
        }
        if (vValue == StringTable.CachedString956())
        {
            return StringTable.LocalText596();
        }
        return string.Empty;
    }

    /// <summary>
    /// Reads a field or a non-indexed property through reflection; members of any other kind give
    /// null.
    /// </summary>
    private static Object GetMemberValue(MemberInfo vЭтоПоле, Object vОбъект)
    {
        switch (vЭтоПоле.MemberType)
        {
            case MemberTypes.Field:
                return (vЭтоПоле as FieldInfo).GetValue(vОбъект);
            case MemberTypes.Property:
                return (vЭтоПоле as PropertyInfo).GetValue(vОбъект, null);
            default:
                break;
        }
        return null;
    }

    /// <summary>
    /// Writes only fields and non-indexed properties and ignores members of any other kind.
    /// </summary>
    private static void SetMemberValue(MemberInfo vЭтоПоле, Object vОбъект, Object vЗначение)
    {
        switch (vЭтоПоле.MemberType)
        {
            case MemberTypes.Field:
                (vЭтоПоле as FieldInfo).SetValue(vОбъект, vЗначение);
                break;
            case MemberTypes.Property:
                (vЭтоПоле as PropertyInfo).SetValue(vОбъект, vЗначение, null);
                break;
            default:
                break;
        }
    }

    /// <summary>
    /// Drops every character for which Char.IsControl is true, such as tab, carriage return and
    /// line feed. vString must not be null.
    /// </summary>
    public static string RemoveControlChars(string vString)
    {
        vString = new string(vString.Where(c => !Char.IsControl(c)).ToArray());
        return vString;
    }

    /// <summary>
    /// Признак корректности строки времени
    /// </summary>
    public static bool IsValidTime(string vTimeText, bool vShortValue = true)
    {
        // vShortValue selects the culture's short or long time pattern, and the text must match
        // that single pattern exactly.
        string vTimeFormat = vShortValue ? Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern : Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern;
        DateTime vЗначДата;
        return DateTime.TryParseExact(vTimeText, vTimeFormat, Thread.CurrentThread.CurrentCulture.DateTimeFormat, DateTimeStyles.None, out vЗначДата);
    }

    /// <summary>
    /// Values outside 0 to 3999 throw, and 0 gives an empty string. Each call appends the
    /// StringTable text for the largest step not above the value and recurses on the remainder; the
    /// steps are 1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4 and 1. For example, 1994 is
    /// built from 1000, 900, 90 and 4.
    /// </summary>
    public static string ToRoman(int vIntValue)
    {
        if (vIntValue < 0 || vIntValue > 3999)
            throw new ArgumentOutOfRangeException(StringTable.CachedString957(), StringTable.CachedString958());

        if (vIntValue < 1) return string.Empty;

        if (vIntValue >= 1000) return StringTable.CachedString959() + ToRoman(vIntValue - 1000);
        if (vIntValue >= 900) return StringTable.CachedString960() + ToRoman(vIntValue - 900);
        if (vIntValue >= 500) return StringTable.CachedString961() + ToRoman(vIntValue - 500);
        if (vIntValue >= 400) return StringTable.CachedString962() + ToRoman(vIntValue - 400);
        if (vIntValue >= 100) return StringTable.CachedString963() + ToRoman(vIntValue - 100);
        if (vIntValue >= 90) return StringTable.CachedString964() + ToRoman(vIntValue - 90);
        if (vIntValue >= 50) return StringTable.CachedString965() + ToRoman(vIntValue - 50);
        if (vIntValue >= 40) return StringTable.CachedString966() + ToRoman(vIntValue - 40);
        if (vIntValue >= 10) return StringTable.CachedString967() + ToRoman(vIntValue - 10);
        if (vIntValue >= 9) return StringTable.CachedString968() + ToRoman(vIntValue - 9);
        if (vIntValue >= 5) return StringTable.CachedString969() + ToRoman(vIntValue - 5);
        if (vIntValue >= 4) return StringTable.CachedString970() + ToRoman(vIntValue - 4);
        if (vIntValue >= 1) return StringTable.CachedString971() + ToRoman(vIntValue - 1);
        throw new NotSupportedException(StringTable.CachedString972());
    }
}
