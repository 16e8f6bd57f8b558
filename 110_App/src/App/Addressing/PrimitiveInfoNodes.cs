/*
 * Fields that write into the object returned by the target's W.h(). DocumentField and
 * DateValueField feed the A overloads with text or a parsed date, and TextValueField feeds B.
 * AddressParsingField splits one text into A, a and B with three pattern matches. The first three
 * cast the target through object and throw InvalidCastException for a non-W target, while
 * AddressParsingField uses as and ignores such targets.
 */
using System;
using App.Import2;
using App.Resources;

namespace App.Addressing
{
	public class DocumentField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwY();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvK();
		}

		public char GetProcessedCount()
		{
			return 'w';
		}

		/// <summary>
		/// Writes the text through the string overload of h().A.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
            ((global::App.Adapters2.W)(object)target).h().A(text);
            }
		}

		public static DocumentField Instance = new DocumentField();
	}
	public class DateValueField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BXa();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvK();
		}

		public char GetProcessedCount()
		{
			return 'y';
		}

		/// <summary>
		/// As in BirthDateField, parsing uses the current culture, and unparsable text is ignored.
		/// A parsed date goes through the DateTime? overload of A.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			DateTime value;
            if (text != StringTable.ao() && DateTime.TryParse(text, out value))
            {
                ((global::App.Adapters2.W)(object)target).h().A(new DateTime?(value));
            }
		}

		public static DateValueField Instance = new DateValueField();
	}
	public class TextValueField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BXb();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvK();
		}

		public char GetProcessedCount()
		{
			return 'u';
		}

		/// <summary>
		/// Writes the text through h().B.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
                ((global::App.Adapters2.W)(object)target).h().B(text);
            }
		}

		public static TextValueField Instance = new TextValueField();
	}
	public class AddressParsingField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.dPo();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvK();
		}

		public char GetProcessedCount()
		{
			return 'J';
		}

		/// <summary>
		/// The three matches run in a fixed order and each fills only its own slot. A slot whose
		/// pattern finds nothing keeps whatever it already held, which may have come from another
		/// field applied earlier.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			global::App.Adapters2.W darInfo = target as global::App.Adapters2.W;
            // Null or empty text, or a target that is not a W, returns before any write.
            if (darInfo == null || string.IsNullOrEmpty(text))
            {
                return;
            }
            ApplyStrictMatch(darInfo, text);
			ApplyLooseMatch(darInfo, text);
			ApplyIgnoreCaseMatch(darInfo, text);
            // If any of A, a or B is still null or empty, B is overwritten with the whole text.
            // Example: the strict and ignore-case patterns match but the loose one does not, and
            // a() was empty, so the B value just set from the ignore-case match is replaced by the
            // full input.
            if (string.IsNullOrEmpty(darInfo.h().A()) || string.IsNullOrEmpty(darInfo.h().a()) ||
                 string.IsNullOrEmpty(darInfo.h().B()))
            {
                darInfo.h().B(text);
            }
		}

		private void ApplyStrictMatch(global::App.Adapters2.W darInfo, string text)
		{
            var corp = global::App.Lists.OptionPatternMatcher.MatchStrict(text);
			if (corp.Success)
			{
				// Trim removes commas and spaces at both ends only, leaving inner ones. A result
				// equal to StringTable.ao() is not written.
				string corpName = corp.Value.Trim(new char[]
				{
					',',
					' '
				});
                if (corpName != StringTable.ao())
                {
                    darInfo.h().A(corpName);
                }
			}
		}

		private void ApplyLooseMatch(global::App.Adapters2.W darInfo, string text)
		{
            var house = global::App.Lists.OptionPatternMatcher.MatchLoose(text);
			if (house.Success)
			{
				string houseID = house.Value.Trim(new char[]
				{
					',',
					' '
				});
                if (houseID != StringTable.ao())
                {
                    darInfo.h().a(houseID);
                }
			}
		}

		private void ApplyIgnoreCaseMatch(global::App.Adapters2.W darInfo, string text)
		{
            var registeredWith = global::App.Lists.OptionPatternMatcher.MatchIgnoreCase(text);
			if (registeredWith.Success)
			{
				string registered = registeredWith.Value.Trim(new char[]
				{
					',',
					' '
				});
                if (registered != StringTable.ao())
                {
                    darInfo.h().B(registered);
                }
			}
		}

		public static AddressParsingField Instance = new AddressParsingField();
	}
}
