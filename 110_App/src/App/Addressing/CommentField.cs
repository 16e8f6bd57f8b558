/*
 * Maps single text values from an import onto record objects, with one small class per field. Each
 * class answers the same five ITextDocument calls. Finish and ReadLastSequence return StringTable
 * entries. GetProcessedCount returns the char key under which FieldRegistry indexes the shared
 * Instance. SetValue ignores its argument, and Apply writes the text into the target. Every Apply
 * here skips text equal to StringTable.ao() and casts the target to the interface it writes
 * through, so a target of the wrong kind throws InvalidCastException. Seven fields also test the
 * target's exact Type from GetErrorCount, and five of those build or reuse the target's first
 * child before writing.
 */
using System;
using App.Import2;
using App.Resources;

namespace App.Addressing
{
	/// <summary>
	/// Sends the text to the target's ITextFields.Header.
	/// </summary>
	public class CommentField : global::App.Import2.ITextDocument
	{
		/// <summary>
		/// Only returns a StringTable entry; the text itself lives in StringTable, so changing it
		/// there changes it for every user of that entry.
		/// </summary>
		public string Finish()
		{
			return StringTable.Bwl();
		}

		/// <summary>
		/// The argument is discarded. None of these classes has instance fields, which is what lets
		/// one shared Instance serve every import.
		/// </summary>
		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BxL();
		}

		/// <summary>
		/// This char is the FieldRegistry key. It must differ from the key of every other field the
		/// registry indexes, because Hashtable.Add throws on a repeated key.
		/// </summary>
		public char GetProcessedCount()
		{
			return 'i';
		}

		/// <summary>
		/// The cast through object only fails at run time: a target that does not implement
		/// ITextFields throws InvalidCastException, but only once the text has passed the ao()
		/// check.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Binding.ITextFields)(object)target).Header(text);
            }
		}

		/// <summary>
		/// The single shared object that FieldRegistry stores in its arrays and its key table.
		/// </summary>
		public static CommentField Instance = new CommentField();
	}
	/// <summary>
	/// Parses the text as a date and passes it to IMeetingInfo.Deadline as a nullable DateTime.
	/// </summary>
	public class BirthDateField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwX();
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
			return 'o';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			DateTime value;
			// DateTime.TryParse without a format provider uses the current culture, so the same
			// text can parse differently on machines with different settings. Text that does not
			// parse is dropped without an error, and Deadline is not called.
			if (text != StringTable.ao() && DateTime.TryParse(text, out value))
			{
				((global::App.Binding.IMeetingInfo)(object)target).Deadline(new DateTime?(value));
			}
		}

		public static BirthDateField Instance = new BirthDateField();
	}
	/// <summary>
	/// Uses the same IMeetingInfo target as BirthDateField but writes the raw text through Caption.
	/// </summary>
	public class IssuerField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.Bwx();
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
			return '[';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Binding.IMeetingInfo)(object)target).Caption(text);
            }
		}

		public static IssuerField Instance = new IssuerField();
	}
	/// <summary>
	/// CodeField and the five classes after it each write one IContactRecord setter and share the
	/// BvR entry for ReadLastSequence. This one writes SetTitle.
	/// </summary>
	public class CodeField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwL();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return ']';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).SetTitle(text);
            }
		}

		public static CodeField Instance = new CodeField();
	}
	/// <summary>
	/// Writes SetDescription on an IContactRecord target.
	/// </summary>
	public class SeriesField : global::App.Import2.ITextDocument
	{
        public string Finish()
		{
            return (StringTable.bDX());
		}

		public void SetValue(string value)
		{
		}
        
		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'd';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).SetDescription(text);
            }
		}

		public static SeriesField Instance = new SeriesField();
	}
	/// <summary>
	/// Writes Remarks on an IContactRecord target.
	/// </summary>
	public class IssuePlaceField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.Bwm();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'g';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).Remarks(text);
            }
		}

		public static IssuePlaceField Instance = new IssuePlaceField();
	}
	/// <summary>
	/// Writes Notes on an IContactRecord target.
	/// </summary>
	public class ProfessionField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwN();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'j';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).Notes(text);
            }
		}

		public static ProfessionField Instance = new ProfessionField();
	}
	/// <summary>
	/// Writes Footer on an IContactRecord target.
	/// </summary>
	public class StatusField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.Bwn();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return ';';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).Footer(text);
            }
		}

		public static StatusField Instance = new StatusField();
	}
	/// <summary>
	/// Writes Subtitle on an IContactRecord target.
	/// </summary>
	public class RemarkField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwO();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return '\'';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.IContactRecord)(object)target).Subtitle(text);
            }
		}

		public static RemarkField Instance = new RemarkField();
	}
	/// <summary>
	/// Chooses the write by the target's runtime type.
	/// </summary>
	public class ReferenceField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwS();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BxL();
		}

		public char GetProcessedCount()
		{
			return 'x';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
                // GetErrorCount returns a Type that is compared by equality, so only exactly Order
                // or exactly RecordBase match. A subclass of either, or any other type, leaves the
                // target untouched without an error. Order targets get the text through
                // IAnnotation.Comment; RecordBase targets get it through Alias().a.
                if (target.GetErrorCount() == typeof(global::AddressSheets.Order))
                {
                    ((global::App.Binding.IAnnotation)(global::AddressSheets.Order)(object)target).Comment(text);
                }
                else if (target.GetErrorCount() == typeof(global::AddressSheets.RecordBase))
                {
                    ((global::AddressSheets.RecordBase)(object)target).Alias().a(text);
                }
            }
		}

		public static ReferenceField Instance = new ReferenceField();
	}
	public class ReferenceCodeField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwR();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BxL();
		}

		public char GetProcessedCount()
		{
			return 'v';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
                // Both branches call Alias().c and differ only in the cast needed to reach Alias,
                // so the same text lands in the same member whichever of the two exact types the
                // target is.
                if (target.GetErrorCount() == typeof(global::AddressSheets.Order))
                {
                    ((global::AddressSheets.Order)(object)target).Alias().c(text);
                }
                else if (target.GetErrorCount() == typeof(global::AddressSheets.RecordBase))
                {
                    ((global::AddressSheets.RecordBase)(object)target).Alias().c(text);
                }
            }
		}

		public static ReferenceCodeField Instance = new ReferenceCodeField();
	}
	/// <summary>
	/// Writes SetLabel on an ILabeledValue target without any type test.
	/// </summary>
	public class OfficeField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BXc();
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
			return ',';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Controls.ILabeledValue)(object)target).SetLabel(text);
            }
		}

		public static OfficeField Instance = new OfficeField();
	}
	/// <summary>
	/// Puts a normalized number into the caption of the target's first child.
	/// </summary>
	public class AmountField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwU();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return '.';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			if (text != StringTable.ao())
			{
				// Every type other than exactly Order is cast to RecordBase, so a target that is
				// neither Order nor a RecordBase throws InvalidCastException here.
				if (target.GetErrorCount() != typeof(global::AddressSheets.Order))
				{
					// The value lives in child 0. With no children, a new ParentLink bound to the
					// target is captioned and then appended. A later call for the same target, or
					// for any of the four other child-writing fields, finds it at index 0 and
					// updates it instead of adding a second child.
					if (((global::AddressSheets.RecordBase)(object)target).Children().Count == 0)
					{
						// The constructor needs the target as IReportable2, so a RecordBase target
						// must also implement that interface.
						global::App.Controls.ParentLink nn = new global::App.Controls.ParentLink((global::App.Forms3.IReportable2)(object)target);
						nn.Caption(this.NormalizeNumber(text));
						((global::AddressSheets.RecordBase)(object)target).Children().Add(nn);
					}
					else
					{
						((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Caption(this.NormalizeNumber(text));
					}
				}
			}
		}

		/// <summary>
		/// Text is returned unchanged unless IsSeparatedNumber accepts it. Accepted text is
		/// reformatted by ConvertNumber, and an ArgumentException from that conversion falls back
		/// to the original text, so input that cannot be converted still gets written.
		/// </summary>
		private string NormalizeNumber(string text)
		{
			string result;
			if (!this.IsSeparatedNumber(text))
			{
				result = text;
			}
			else
			{
				try
				{
					result = this.ConvertNumber(text);
				}
				catch (ArgumentException)
				{
					result = text;
				}
			}
			return result;
		}

		/// <summary>
		/// The parsed value is discarded; only success matters. NumberStyles.Any allows whitespace,
		/// signs, parentheses, an exponent, a currency symbol and thousands separators. The
		/// invariant culture fixes '.' as the decimal point and ',' as the group separator whatever
		/// the machine culture is.
		/// </summary>
		private bool IsNumber(string text)
		{
			double res = 0.0;
			System.Globalization.NumberStyles style = System.Globalization.NumberStyles.Any;
			System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.InvariantCulture;
			return double.TryParse(text, style, culture, out res);
		}

		/// <summary>
		/// Both conditions are needed: the text must contain StringTable.Uy(), and it must already
		/// parse as a number as it stands. Text that fails either test skips conversion.
		/// </summary>
		private bool IsSeparatedNumber(string text)
		{
			bool result;
			if (text.IndexOf(StringTable.Uy()) == -1)
			{
				result = false;
			}
			else
			{
				result = this.IsNumber(text);
			}
			return result;
		}

		/// <summary>
		/// Replaces every StringTable.Pf() with StringTable.BJ(), parses the result under the same
		/// invariant rules, and formats the double with the format string from
		/// StringTable.LocalText511(). Going through double rounds away digits beyond its precision
		/// before formatting. A failed parse throws the ArgumentException that NormalizeNumber
		/// catches.
		/// </summary>
		private string ConvertNumber(string text)
		{
			string input = text.Replace(StringTable.Pf(), StringTable.BJ());
			double res = 0.0;
			System.Globalization.NumberStyles style = System.Globalization.NumberStyles.Any;
			System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.InvariantCulture;
			if (double.TryParse(input, style, culture, out res))
			{
				return res.ToString(StringTable.LocalText511());
			}
			else
			{
				throw new ArgumentException(StringTable.dPP());
			}
		}

		public static AmountField Instance = new AmountField();
	}
	/// <summary>
	/// Writes the raw text through IAddressBook.Street on the sheet of the target's first child.
	/// </summary>
	public class AmountNoteField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.Bws();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return '/';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			// The text test and the Order exclusion are combined here; any other target is treated
			// as a RecordBase.
			if (text != StringTable.ao() && target.GetErrorCount() != typeof(global::AddressSheets.Order))
			{
				if (((global::AddressSheets.RecordBase)(object)target).Children().Count == 0)
				{
					global::App.Controls.ParentLink nn = new global::App.Controls.ParentLink((global::App.Forms3.IReportable2)(object)target);
                    // Whether a fresh ParentLink already has a Sheet depends on its constructor. A
                    // missing one is filled with a new ExtendedRecord before the write, and the
                    // child is added only once its sheet holds the value.
                    if (nn.Sheet() == null)
                    {
                        nn.Sheet(new global::AddressSheets.ExtendedRecord());
                    }
					((global::App.Binding.IAddressBook)nn.Sheet()).Street(text);
					((global::AddressSheets.RecordBase)(object)target).Children().Add(nn);
				}
				else
				{
                    // An existing first child with a null Sheet also gets an ExtendedRecord, so
                    // the write below always finds a sheet object to cast.
                    if (((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet() == null)
                    {
                        ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet(new global::AddressSheets.ExtendedRecord());
                    }
					((global::App.Binding.IAddressBook)((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet()).Street(text);
				}
			}
		}

		public static AmountNoteField Instance = new AmountNoteField();
	}
	/// <summary>
	/// Writes Address().A on the first child's sheet.
	/// </summary>
	public class RoleField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.Bwv();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'Q';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
                // Order targets receive nothing from this field and raise no error. Every other
                // target goes through the same first-child and sheet path as AmountNoteField.
                if (target.GetErrorCount() == typeof(global::AddressSheets.Order))
                {
                }
                else
                {
                    if (((global::AddressSheets.RecordBase)(object)target).Children().Count == 0)
                    {
                        global::App.Controls.ParentLink nn = new global::App.Controls.ParentLink((global::App.Forms3.IReportable2)(object)target);
                        if (nn.Sheet() == null)
                        {
                            nn.Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        // The sheet is set first, so Address() is read from an object that is
                        // known to exist.
                        nn.Sheet().Address().A(text);
                        ((global::AddressSheets.RecordBase)(object)target).Children().Add(nn);
                    }
                    else
                    {
                        if (((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet() == null)
                        {
                            ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet().Address().A(text);
                    }
                }
            }
        }

		public static RoleField Instance = new RoleField();
	}
	/// <summary>
	/// Matches RoleField step for step except that it writes Address().B.
	/// </summary>
	public class RoleTitleField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.BwW();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'W';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
                if (target.GetErrorCount() == typeof(global::AddressSheets.Order))
                {
                }
                else
                {
                    if (((global::AddressSheets.RecordBase)(object)target).Children().Count == 0)
                    {
                        global::App.Controls.ParentLink nn = new global::App.Controls.ParentLink((global::App.Forms3.IReportable2)(object)target);
                        if (nn.Sheet() == null)
                        {
                            nn.Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        nn.Sheet().Address().B(text);
                        ((global::AddressSheets.RecordBase)(object)target).Children().Add(nn);
                    }
                    else
                    {
                        if (((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet() == null)
                        {
                            ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet().Address().B(text);
                    }
                }
            }
        }

		public static RoleTitleField Instance = new RoleTitleField();
	}
	/// <summary>
	/// Combines RoleField's first-child and sheet path with AmountField's number normalization and
	/// writes the result through Address().a.
	/// </summary>
	public class QuantityField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return StringTable.doJ();
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return StringTable.BvR();
		}

		public char GetProcessedCount()
		{
			return 'E';
		}

		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
			if (text != StringTable.ao())
			{
				if (target.GetErrorCount() != typeof(global::AddressSheets.Order))
				{
					if (((global::AddressSheets.RecordBase)(object)target).Children().Count == 0)
					{
						global::App.Controls.ParentLink nn = new global::App.Controls.ParentLink((global::App.Forms3.IReportable2)(object)target);
                        if (nn.Sheet() == null)
                        {
                            nn.Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        nn.Sheet().Address().a(this.NormalizeNumber(text));
						((global::AddressSheets.RecordBase)(object)target).Children().Add(nn);
					}
					else
					{
                        if (((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet() == null)
                        {
                            ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet(new global::AddressSheets.ExtendedRecord());
                        }
                        ((global::App.Binding.IRecordView)((global::AddressSheets.RecordBase)(object)target).Children()[0]).Sheet().Address().a(this.NormalizeNumber(text));
					}
				}
			}
		}

		/// <summary>
		/// Repeats AmountField.NormalizeNumber and its helpers line for line. A change to one copy
		/// does not reach the other.
		/// </summary>
		private string NormalizeNumber(string text)
		{
			string result;
			if (!this.IsSeparatedNumber(text))
			{
				result = text;
			}
			else
			{
				try
				{
					result = this.ConvertNumber(text);
				}
				catch (ArgumentException)
				{
					result = text;
				}
			}
			return result;
		}

		private bool IsNumber(string text)
		{
			double res = 0.0;
			System.Globalization.NumberStyles style = System.Globalization.NumberStyles.Any;
			System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.InvariantCulture;
			return double.TryParse(text, style, culture, out res);
		}

		private bool IsSeparatedNumber(string text)
		{
			bool result;
			if (text.IndexOf(StringTable.Uy()) == -1)
			{
				result = false;
			}
			else
			{
				result = this.IsNumber(text);
			}
			return result;
		}

		private string ConvertNumber(string text)
		{
			string input = text.Replace(StringTable.Pf(), StringTable.BJ());
			double res = 0.0;
			System.Globalization.NumberStyles style = System.Globalization.NumberStyles.Any;
			System.Globalization.CultureInfo culture = System.Globalization.CultureInfo.InvariantCulture;
			if (double.TryParse(input, style, culture, out res))
			{
				return res.ToString(StringTable.LocalText511());
			}
			else
			{
				throw new ArgumentException(StringTable.dPP());
			}
		}

		public static QuantityField Instance = new QuantityField();
	}
}
