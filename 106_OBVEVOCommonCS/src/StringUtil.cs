using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;

namespace OBVEVO.Common.CS
{
	/// <summary>
	/// Общие функции обработки строковых и численных данных
	/// </summary>
	public sealed class StringUtil
	{
		private StringUtil()
		{
		}

		/// <summary>Отформатировать полное ФИО сотрудника</summary>
		public static string FullName(string firstName, string middleName, string lastName)
		{
			var sb = new StringBuilder();

			// A null last name throws.
			sb.Append(lastName.Trim());
			if (firstName != null && firstName != string.Empty)
			{
				// The middle name is added only together with the first name and is not trimmed:
				// ("B", "C", "A") gives "A, B C".
				sb.AppendFormat(", {0} {1}", firstName.Trim(), middleName);
			}

			return sb.ToString();
		}

		/// <summary>Проверка, является ли текст датой в краткой запись (dd.mm.yyyy)</summary>
		public static bool IsDate(string s)
		{
			try
			{
				// Empty text counts as a valid date because ParseDate returns MinValue for it.
				ParseDate(s);
				return true;
			}
			catch
			{
				return false;
			}
		}

		/// <summary>Форматирование даты в текст (dd.mm.yyyy)</summary>
		public static string FormatDate(DateTime val)
		{
			if (val == DateTime.MinValue)
				return string.Empty;

			return val.ToShortDateString();
		}

		/// <summary>Форматирование даты в длинном варианте</summary>
		public static string FormatDateLong(DateTime val)
		{
			if (val == DateTime.MinValue)
				return @"""__""________ 200_ г.";

			return val.ToString(@"d MMMM yyyy г.");
		}

		/// <summary>Преобразование краткой даты в тип DateTime</summary>
		public static DateTime ParseDate(string s)
		{
			// Empty text maps to DateTime.MinValue, the same value FormatDate turns back into
			// empty text. Null is not caught here and makes ParseExact throw.
			if (s == string.Empty)
				return DateTime.MinValue;

			// Both day and month may have one or two digits, and the year four or two: "5.3.2015"
			// and "05.03.15" both parse.
			return DateTime.ParseExact(s, new string[] { "d.M.yyyy", "d.M.yy" }, Thread.CurrentThread.CurrentCulture, DateTimeStyles.None);
		}

		/// <summary>Преобразование краткой даты в тип DateTime с флагом подавления ошибок</summary>
		public static DateTime ParseDate(string s, bool suppressErrors)
		{
			try
			{
				return ParseDate(s);
			}
			catch
			{
				if (suppressErrors) return DateTime.MinValue;

				throw;
			}
		}

		/// <summary>Является ли текст числом</summary>
		public static bool IsNumeric(string s)
		{
			double x;
			return double.TryParse(s, NumberStyles.Float, null, out x);
		}

		/// <summary>Является ли текст числом в денежном формате</summary>
		public static bool IsCurrency(string s)
		{
			double x;
			return double.TryParse(s, NumberStyles.Currency, null, out x);
		}

		/// <summary>Форматирование чисел в денежном формате</summary>
		public static string FormatCurrency(double val)
		{
			// Separators follow the current culture, and at least one digit is kept before the
			// decimal point: 1234567.5 becomes "1,234,567.50" under the invariant culture, and 0.5
			// becomes "0.50".
			return string.Format("{0:#,###,###,###,##0.00}", val);
		}

		/// <summary>Форматирование десятичного числа в денежном формате</summary>
		public static string FormatCurrency(decimal val)
		{
			return string.Format("{0:#,###,###,###,##0.00}", val);
		}

		/// <summary>Приведение текста в денежном формате к десятичному числу</summary>
		public static decimal ParseCurrency(string s)
		{
			if (s == null || s == string.Empty)
				return decimal.Zero;

			return decimal.Parse(s, NumberStyles.Currency);
		}

		public static decimal ParsePercent(string s)
		{
			if (s == null || s == string.Empty)
				return decimal.Zero;

			// Only one trailing "%" is removed. A lone "%" is left as it is and fails to parse.
			if (s.EndsWith("%") && s.Length > 1)
				s = s.Substring(0, s.Length - 1);

			return decimal.Parse(s, NumberStyles.Number);
		}

		public static string FormatPercent(decimal val)
		{
			// F uses the culture's number of decimal digits, so 12.5 usually gives "12.50%", which
			// ParsePercent reads back.
			return string.Format("{0:F}%", val);
		}

		public static string FormatInt(int val)
		{
			// Zero is shown as empty text, matching ParseInt, which reads empty text as 0.
			return ((val != 0) ? val.ToString() : "");
		}

		public static int ParseInt(string s)
		{
			if (s == null || s == string.Empty)
				return 0;

			return int.Parse(s, NumberStyles.Integer);
		}

		/// <summary>
		/// Возвращается указанное количество крайних левых символов трокового значения.
		/// </summary>
		public static string Left(string s, int length)
		{
			if (s == null || length <= 0)
				return string.Empty;

			return s.Length >= length ? s.Substring(0, length) : s;
		}

		/// <summary>
		/// Чтобы вернуть указанное число символов из конца строки. 
		/// </summary>
		public static string Right(string s, int length)
		{
			if (s == null || length <= 0)
				return string.Empty;

			return s.Length <= length ? s : s.Substring(s.Length - length);
		}

		/// <summary>
		/// Чтобы получить символы, начиная с указанного места в строке возвращается следующая дальше. 
		/// </summary>
		public static string Mid(string s, int start)
		{
			if (s == null)
				return string.Empty;

			if (start > s.Length)
				return string.Empty;

			// Start is 1-based, so Mid("abcdef", 3) is "cdef". A start of 0 or less makes
			// Substring throw.
			return s.Substring(start - 1);
		}

		/// <summary>
		/// Для извлечения определённого числа символов начиная с положения. 
		/// </summary>
		public static string Mid(string s, int start, int length)
		{
			if (s == null || length <= 0)
				return string.Empty;

			if (start > s.Length)
				return string.Empty;

			// Mid("abcdef", 2, 3) is "bcd". If fewer characters remain, the rest of the string is
			// returned.
			return s.Length >= (start + length) ? s.Substring(start - 1, length) : s.Substring(start - 1);
		}

		/// <summary>
		/// К заданной дате прибавляется определенное количество рабочих дней.
		/// </summary>
		/// <param name="date">Дата начала.</param>
		/// <param name="days">Количество рабочих дней, прибавляемых к дате.</param>
		/// <returns>Полученная дата.</returns>
		public static DateTime DateAddWorkDays(DateTime date, int days)
		{
			if (days == 0)
				return date;

			while (days > 0)
			{
				days--;
				date = date.AddDays(1);
				// Saturday is checked before Sunday so a Saturday moves on to Monday. Friday plus
				// 1 gives Monday. Only weekends are skipped, and a negative count returns the date
				// unchanged.
				if (date.DayOfWeek == DayOfWeek.Saturday)
					date = date.AddDays(1);
				if (date.DayOfWeek == DayOfWeek.Sunday)
					date = date.AddDays(1);
			}

			return date;
		}

		/// <summary> Проверка корректности имени файла </summary>
		public static string NormalizeFileName(string name)
		{
			// The name is trimmed first. A null name throws.
			StringBuilder sb = new StringBuilder(name.Trim());

			for (int i = 0; i < sb.Length; i++)
			{
				switch (sb[i])
				{
					case '*':
					case '/':
					case ':':
					case '?':
					case '\\':
						sb[i] = '_';
						break;
					case '"':
					case '<':
					case '>':
					case '|':
						sb[i] = '-';
						break;
				}
			}

			return sb.ToString();
		}

		/// <summary>
		/// возвращает ArrayList имен элементов енума
		/// </summary>
		public static ArrayList GetNamesFromEnum(Type enumtype)
		{
			ArrayList ar = new ArrayList();
			if (enumtype != null)
				foreach (string val in Enum.GetNames(enumtype))
					ar.Add(val);
			return ar;
		}

		public static string NormalizeNumber(int number, int maxdigitcount)
		{
			//дополняем число ведущими пробелами
			string numberstring = number.ToString();
			// Numbers longer than the width are left as they are: (7, 3) gives "  7", and the
			// minus sign counts as a digit.
			for (int i = numberstring.Length; i < maxdigitcount; i++)
				numberstring = " " + numberstring;

			return numberstring;
		}

		public static long CastStrToLong(string s)
		{
			int i = 0;
			if (s == null)
				s = string.Empty;

			while (i != s.Length)
			{
				if (!Char.IsDigit(s[i]))
					break;
				i++;
			}

			if (i == 0)
				return 0;

			try
			{
				// Only the leading digits are converted: "123abc" gives 123 and "-5" gives 0. A
				// digit run too long for a long makes the conversion fail, which gives 0.
				return Convert.ToInt64(s.Substring(0, i));
			}
			catch
			{
				return 0;
			}
		}

		/// <summary>
		/// Удаляет из строки указанные символы
		/// </summary>
		public static string DeleteCharsFromString(string str, char[] chars)
		{
			// Characters are looked up again after each removal, so every occurrence is deleted.
			int num = str.LastIndexOfAny(chars);
			while (num != -1)
			{
				str = str.Remove(num, 1);
				num = str.LastIndexOfAny(chars);
			}
			return str;
		}

		/// <summary>
		/// Заменяеет строку состоящую из двух символов на один символ по всей строке.
		/// например если передать "aaaabaaaaacaaaaaaa"  и 'a', то вызов данного метода даст 
		/// "abac"
		/// </summary>
		public static string DeleteDoubleCharFromString(string str, char ch)
		{
			string str2 = ch + ch.ToString();

			// A single Replace pass is not enough: "aaaa" becomes "aa" and only a second pass
			// gives "a".
			while (str.IndexOf(str2) != -1)
				str = str.Replace(str2, ch.ToString());

			return str;
		}

		/// <summary>
		/// Возвращает сокращенное обозначение процедурной ступени по типу процедуры
		/// </summary>
		public static string GetShortProcedureType(string procedureType)
		{
			switch (procedureType)
			{
				case "Конкурсное производство":
					return "КП";
				case "Наблюдение":
					return "Н";
				case "Внешнее управление":
					return "ВУ";
				case "Реструктуризация долгов":
					return "РД";
				case "Реализация имущества":
					return "РИ";
			}

			// Matching is exact and case-sensitive. Any other value, including null, gives empty
			// text.
			return string.Empty;
		}

		/// <summary>
		/// Очищает свойства типа string 
		/// последовательно идет по полям и убирает из строки управляющие символы.
		/// </summary>
		public static void RemoveControlSymbols<T>(T obj)
		{
			if (obj == null)
				return;
			var members = from node in obj.GetType().GetMembers()
						  where node.MemberType == MemberTypes.Property || node.MemberType == MemberTypes.Field
						  select node;
			// Only public members are visited, static ones included. Every public string property
			// met here must have a setter, and the object graph must have no cycles, since each
			// member of a reference type is recursed into.
			foreach (MemberInfo item in members)
			{
				Type memberType = item.MemberType == MemberTypes.Property ? ((PropertyInfo)item).PropertyType : ((FieldInfo)item).FieldType;
				if (memberType == typeof(string))
				{
					object val = GetMemberValue(item, obj);
					if (val != null)
					{
						String pre = val.ToString();
						SetMemberValue(item, obj, RemoveControlSymbols(pre));
					}
				}
				else if (!memberType.IsValueType)
				{
					// Array elements are cleaned in place; the array reference itself is never
					// replaced.
					if (memberType.IsArray) {
						Array iss = GetMemberValue(item, obj) as Array;
						if (iss != null) {
							foreach (var t in iss) {
								RemoveControlSymbols(t);
							}
						}
					} else {
						RemoveControlSymbols(GetMemberValue(item, obj));
					}
				}
			}
		}

		private static object GetMemberValue(MemberInfo mi, object o)
		{
			switch (mi.MemberType)
			{
				case MemberTypes.Field:
					return ((FieldInfo)mi).GetValue(o);
				case MemberTypes.Property:
					return ((PropertyInfo)mi).GetValue(o, null);
				default:
					return null;
			}
		}

		private static void SetMemberValue(MemberInfo mi, object o, object value)
		{
			switch (mi.MemberType)
			{
				case MemberTypes.Field:
					((FieldInfo)mi).SetValue(o, value);
					return;
				case MemberTypes.Property:
					((PropertyInfo)mi).SetValue(o, value, null);
					return;
				default:
					return;
			}
		}

		/// <summary>
		/// Строка без упарвляющих симоволов и переивода строки.
		/// </summary>
		public static string RemoveControlSymbols(string str)
		{
			// Line breaks and tabs are control characters too, so "a\r\nb" becomes "ab".
			str = new string((from ch in str where !char.IsControl(ch) select ch).ToArray());
			return str;
		}

		/// <summary>
		/// Проверка, является ли текст временем 
		/// </summary>
		/// <param name="s"></param>
		/// <param name="isShort">Проверяем ли краткий формат времени(12:15) или полный(12:15:10)</param>
		public static bool IsTime(string s, bool isShort = true)
		{
			// Text must match the culture's pattern exactly, so text with seconds fails the short
			// check.
			string format = isShort ? Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern : Thread.CurrentThread.CurrentCulture.DateTimeFormat.LongTimePattern;
			DateTime dt = new DateTime();
			return DateTime.TryParseExact(s, format, Thread.CurrentThread.CurrentCulture.DateTimeFormat, System.Globalization.DateTimeStyles.None, out dt);
		}

		public static string ToRomanNumber(int number)
		{
			if ((number < 0) || (number > 3999))
				throw new ArgumentOutOfRangeException("number", "Укажите число в диапазоне [0 — 3999].");
			if (number < 1) return string.Empty;
			// Subtractive pairs are tried in descending order: 1994 gives "MCMXCIV". Zero gives
			// empty text.
			if (number >= 1000) return "M" + ToRomanNumber(number - 1000);
			if (number >= 900) return "CM" + ToRomanNumber(number - 900);
			if (number >= 500) return "D" + ToRomanNumber(number - 500);
			if (number >= 400) return "CD" + ToRomanNumber(number - 400);
			if (number >= 100) return "C" + ToRomanNumber(number - 100);
			if (number >= 90) return "XC" + ToRomanNumber(number - 90);
			if (number >= 50) return "L" + ToRomanNumber(number - 50);
			if (number >= 40) return "XL" + ToRomanNumber(number - 40);
			if (number >= 10) return "X" + ToRomanNumber(number - 10);
			if (number >= 9) return "IX" + ToRomanNumber(number - 9);
			if (number >= 5) return "V" + ToRomanNumber(number - 5);
			if (number >= 4) return "IV" + ToRomanNumber(number - 4);
			if (number >= 1) return "I" + ToRomanNumber(number - 1);
			throw new NotSupportedException("Конвертация числа к римскому - не поддерживаемое состояние достигнуто.");
		}

	}
}
