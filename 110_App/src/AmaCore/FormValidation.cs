/*
 * Validates what users enter in Windows Forms controls and marks each failure on the control
 * itself. ControlValidator wraps a ToolTip supplied by the caller. Each Validate method reads a
 * control's Text or selection and then calls either ShowError or ClearError. ShowError records the
 * control in InvalidControls, tints its background and sets the tooltip text. ClearError restores
 * the background only for controls that have not been recorded. Nothing in the class removes
 * entries, so IsEmpty reflects every failure since construction. The static helpers (IsCurrency,
 * IsDateValid, TryParseDate, IsCheckDigitsValid, ExtractDigits) test values without touching any
 * control.
 */
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Collections;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
namespace AmaCore
{
	/// <summary>
	/// The StandardModule attribute makes the outer class behave as a Visual Basic module, so VB
	/// callers can name ControlValidator without qualifying it by FormValidation.
	/// </summary>
	[global::Microsoft.VisualBasic.CompilerServices.StandardModule]
	[ComVisible(true)]
	public sealed class FormValidation
	{
		public class ControlValidator
		{
			/// <summary>
			/// Holds every control passed to ShowError or flagged by ValidateTreeSelection.
			/// ArrayList.Add does not check for duplicates, so a control that fails twice appears
			/// twice. ClearError and IsEmpty both read this list.
			/// </summary>
			protected ArrayList InvalidControls;

			/// <summary>
			/// Shared with the owning form. The constructor clears all its existing tips, and
			/// ShowError writes each failure message into it.
			/// </summary>
			protected ToolTip ErrorToolTip;

			/// <summary>
			/// Error highlight colour, computed once in the constructor from the system Window
			/// colour, so this instance does not pick up a later change to system colours.
			/// </summary>
			protected Color ReadOnlyBackColor;

			public const string EmptyDateMask = "  .  .";

			/// <summary>
			/// Derives a tint from the system Window colour. A light window (R+G+B above 382.5, an
			/// average channel above 127.5) keeps red and scales green and blue down; a dark one
			/// raises red by 100. Example: white 255,255,255 sums to 765 and gives 255,
			/// round(255*0.867)=221, round(255*0.77)=196.
			/// </summary>
			public static Color GetReadOnlyBackColor()
			{
				Color fromKnownColor = Color.FromKnownColor(KnownColor.Window);
				Color color;
				// Conversion.Val reads a period as the decimal separator on every culture, so
				// these literals give the same numbers on any locale.
				if (unchecked((double)((int)fromKnownColor.R + (int)fromKnownColor.G + (int)fromKnownColor.B) > Conversion.Val("382.5")))
				{
					color = Color.FromArgb(fromKnownColor.R, (int)Math.Round((double)(int)fromKnownColor.G * Conversion.Val("0.867")), (int)Math.Round((double)(int)fromKnownColor.B * Conversion.Val("0.77")));
				}
				else
				{
					// Example: a dark window of 30,30,30 sums to 90, so red becomes 130 and the
					// result is 130,30,30; the cap turns any red of 156 or more into 255.
					int num = unchecked((int)fromKnownColor.R + 100);
					if (num > 255)
					{
						num = 255;
					}
					color = Color.FromArgb(num, (int)fromKnownColor.G, (int)fromKnownColor.B);
				}
				return color;
			}

			/// <summary>
			/// The ToolTip must not be null, because RemoveAll is called on it at once; that call
			/// drops tips left from earlier use so stale messages do not stay on controls this
			/// instance never flags.
			/// </summary>
			public ControlValidator(ToolTip toolTip)
			{
				InvalidControls = new ArrayList();
				ErrorToolTip = toolTip;
				ErrorToolTip.RemoveAll();
				ReadOnlyBackColor = GetReadOnlyBackColor();
			}

			/// <summary>
			/// Records the control, paints it with ReadOnlyBackColor (UsePassedColor false) when
			/// SetBackColor's conditions allow it, and sets its tooltip. The control stays
			/// recorded, so IsEmpty returns false from now on.
			/// </summary>
			public void ShowError(Control control, string message)
			{
				InvalidControls.Add(control);
				SetBackColor(control, UsePassedColor: false);
				ErrorToolTip.SetToolTip(control, message);
			}

			/// <summary>
			/// Restores the normal background only if the control was never passed to ShowError on
			/// this instance. A recorded control keeps its error colour, and its tooltip text is
			/// not removed here.
			/// </summary>
			public void ClearError(Control control)
			{
				if (InvalidControls.IndexOf(control) == -1)
				{
					SetBackColor(control);
				}
			}

			/// <summary>
			/// True only when no control has been recorded since construction.
			/// </summary>
			public bool IsEmpty()
			{
				return InvalidControls.Count == 0;
			}

			/// <summary>
			/// UsePassedColor true asks for the normal colour and false for the error tint. For a
			/// disabled control, or a read-only TextBox or FormattedTextBox, the normal colour is
			/// the system Control colour; for the rest it is Window.
			/// </summary>
			private void SetBackColor(Control control, bool UsePassedColor = true)
			{
				if (!control.Enabled || (control is TextBox && ((TextBox)control).ReadOnly) || (control is FormattedTextBox && ((FormattedTextBox)control).ReadOnly))
				{
					if (UsePassedColor)
					{
						control.BackColor = Color.FromKnownColor(KnownColor.Control);
						return;
					}
					control.BackColor = ReadOnlyBackColor;
				}
				else
				{
					Color color = Color.FromKnownColor(KnownColor.Window);
					string name = control.GetType().Name;
					// Only controls whose runtime type name equals one of these table names are
					// repainted. Any other type keeps its current background, though ShowError
					// still records it and sets its tooltip.
					if (name != StringTable.CachedString907() && name != StringTable.CachedString1002() && name != StringTable.CachedString999() && name != StringTable.cxQ() && name != StringTable.CachedString998() && name != StringTable.CachedString1003() && name != StringTable.cxq())
					{
						return;
					}
					control.BackColor = ((!UsePassedColor) ? ReadOnlyBackColor : color);
				}
			}

			public void SetError(Control control, bool hasError, string message)
			{
				if (hasError)
				{
					ShowError(control, message);
				}
				else
				{
					ClearError(control);
				}
			}

			/// <summary>
			/// Emptiness is judged on trimmed text, but minLength is measured on the untrimmed
			/// Text: with minLength 3, "  a" passes while "ab" fails. A minLength of 0 or less
			/// turns the length check off, and allowEmpty makes a blank field pass.
			/// </summary>
			public bool ValidateRequired(Control control, int minLength = -1, bool allowEmpty = false)
			{
				checked
				{
					int num;
					if (Operators.CompareString(Strings.Trim(control.Text), string.Empty, TextCompare: false) == 0)
					{
						if (allowEmpty)
						{
							ClearError(control);
							num = 1;
						}
						else
						{
							ShowError(control, StringTable.CachedString1005());
							num = 0;
						}
					}
					else if (minLength > 0 && control.Text.Length < minLength)
					{
						ShowError(control, StringTable.cxR() + Conversions.ToString(minLength) + StringTable.cxr());
						num = 0;
					}
					else
					{
						ClearError(control);
						num = 1;
					}
					return (byte)num != 0;
				}
			}

			/// <summary>
			/// Fails when the box text is empty or equals the table value it is compared with; any
			/// other text passes, and its content is not checked.
			/// </summary>
			public bool ValidateMaskedRequired(MaskedTextBox maskedTextBox)
			{
				if (!(Operators.CompareString(maskedTextBox.Text, string.Empty, TextCompare: false) == 0) && Operators.CompareString(maskedTextBox.Text, StringTable.CachedString997(), TextCompare: false) != 0)
				{
					ClearError(maskedTextBox);
					return true;
				}
				ShowError(maskedTextBox, StringTable.CachedString1005());
				return false;
			}

			/// <summary>
			/// Fails only when SelectedIndex is -1. Unlike ValidateListSelection, the combo's
			/// Enabled state plays no part.
			/// </summary>
			public bool ValidateComboSelection(ComboBox comboBox)
			{
				checked
				{
					int num;
					if (comboBox.SelectedIndex == -1)
					{
						ShowError(comboBox, StringTable.cxS());
						num = 0;
					}
					else
					{
						ClearError(comboBox);
						num = 1;
					}
					return (byte)num != 0;
				}
			}

			/// <summary>
			/// Matches the trimmed text against a table pattern. Unlike ValidateRegexPattern, empty
			/// text gets no exemption and passes only if the pattern accepts an empty string.
			/// </summary>
			public bool ValidatePatternMatch(Control control)
			{
				checked
				{
					int num;
					if (!Regex.IsMatch(Strings.Trim(control.Text), StringTable.cxs()))
					{
						ShowError(control, StringTable.cxT());
						num = 0;
					}
					else
					{
						ClearError(control);
						num = 1;
					}
					return (byte)num != 0;
				}
			}

			/// <summary>
			/// Fails only when the trimmed text equals the table value it is compared with; any
			/// other text passes.
			/// </summary>
			public bool ValidateNotBlank(Control control, int minLength = -1, bool allowEmpty = false)
			{
				checked
				{
					int num;
					if (Operators.CompareString(Strings.Trim(control.Text), StringTable.cxt(), TextCompare: false) == 0)
					{
						ShowError(control, StringTable.cxU());
						num = 0;
					}
					else
					{
						ClearError(control);
						num = 1;
					}
					return (byte)num != 0;
				}
			}

			/// <summary>
			/// Judges the given text rather than control.Text but flags or clears the given
			/// control, so one control can show the result for a value held elsewhere.
			/// </summary>
			public bool ValidateTextNotBlank(Control control, string text)
			{
				if (Operators.CompareString(Strings.Trim(text), string.Empty, TextCompare: false) == 0)
				{
					ShowError(control, StringTable.CachedString1005());
					return false;
				}
				ClearError(control);
				return true;
			}

			/// <summary>
			/// Empty text always passes. A new Regex is built from pattern on each call, and
			/// IsMatch succeeds on a match anywhere in Text unless the pattern is anchored. Text is
			/// not trimmed, so surrounding spaces take part in the match.
			/// </summary>
			public void ValidateRegexPattern(Control control, string pattern, string message)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				Regex regex = new Regex(pattern);
				if (regex.IsMatch(control.Text))
				{
					ClearError(control);
				}
				else
				{
					ShowError(control, message);
				}
			}

			/// <summary>
			/// int.MinValue and int.MaxValue act as "no bound" markers, so a bound equal to either
			/// is never enforced or shown. int.Parse uses the current culture, and any failure,
			/// overflow included, gives the not-a-number message.
			/// </summary>
			public void ValidateIntRange(Control control, int minvalue = int.MinValue, int maxvalue = int.MaxValue)
			{
				checked
				{
					if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
					{
						ClearError(control);
						return;
					}
					int num;
					try
					{
						num = int.Parse(control.Text);
					}
					catch (Exception ex)
					{
						// SetProjectError and ClearProjectError keep the Visual Basic Err object
						// in step with the caught exception before the method returns.
						ProjectData.SetProjectError(ex);
						ShowError(control, StringTable.CachedString1007());
						ProjectData.ClearProjectError();
						return;
					}
					// Example: min 1, max 10 and text "15": 15 <= 10 fails and both bounds are
					// real, so the message names 1 and 10.
					if ((minvalue == int.MinValue || num >= minvalue) && (maxvalue == int.MaxValue || num <= maxvalue))
					{
						ClearError(control);
						return;
					}
					// result is always filled by one branch below, because reaching this point
					// means at least one real bound was broken.
					string result = string.Empty;
					if (minvalue != int.MinValue && maxvalue != int.MaxValue)
					{
						result = StringTable.cxu() + Conversions.ToString(minvalue) + StringTable.CachedString1021() + Conversions.ToString(maxvalue);
					}
					else if (minvalue != int.MinValue)
					{
						result = StringTable.cxV() + Conversions.ToString(minvalue);
					}
					else if (maxvalue != int.MaxValue)
					{
						result = StringTable.cxv() + Conversions.ToString(maxvalue);
					}
					ShowError(control, result);
				}
			}

			/// <summary>
			/// Uses the same bound markers as ValidateIntRange, here decimal.MinValue and
			/// decimal.MaxValue; both bounds are inclusive.
			/// </summary>
			public void ValidateDecimalRange(Control control, decimal minvalue = -79228162514264337593543950335m, decimal maxvalue = 79228162514264337593543950335m)
			{
				checked
				{
					if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
					{
						ClearError(control);
						return;
					}
					// IsNumeric runs first, but decimal.Parse can still reject text that it
					// accepts, such as the exponent form 1E5, which the default Number style does
					// not allow. The catch reports that case as not a number as well.
					if (!Versioned.IsNumeric(control.Text))
					{
						ShowError(control, StringTable.CachedString1007());
						return;
					}
					decimal d;
					try
					{
						d = decimal.Parse(control.Text);
					}
					catch (Exception ex)
					{
						ProjectData.SetProjectError(ex);
						ShowError(control, StringTable.CachedString1007());
						ProjectData.ClearProjectError();
						return;
					}
					if ((decimal.Compare(minvalue, decimal.MinValue) == 0 || decimal.Compare(d, minvalue) >= 0) && (decimal.Compare(maxvalue, decimal.MaxValue) == 0 || decimal.Compare(d, maxvalue) <= 0))
					{
						ClearError(control);
						return;
					}
					string result = string.Empty;
					if (decimal.Compare(minvalue, decimal.MinValue) != 0 && decimal.Compare(maxvalue, decimal.MaxValue) != 0)
					{
						result = StringTable.CachedString1020() + Conversions.ToString(minvalue) + StringTable.CachedString1021() + Conversions.ToString(maxvalue);
					}
					else if (decimal.Compare(minvalue, decimal.MinValue) != 0)
					{
						result = StringTable.CachedString1022() + Conversions.ToString(minvalue);
					}
					else if (decimal.Compare(maxvalue, decimal.MaxValue) != 0)
					{
						result = StringTable.CachedString1023() + Conversions.ToString(maxvalue);
					}
					ShowError(control, result);
				}
			}

			/// <summary>
			/// Same flow as ValidateDecimalRange, using double. The bound test uses !(num &lt; min)
			/// and !(num &gt; max), so a value equal to a bound is accepted.
			/// </summary>
			public void ValidateDoubleRange(Control control, double minvalue = -1.7976931348623157E+308, double maxvalue = 1.7976931348623157E+308)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				if (!Versioned.IsNumeric(control.Text))
				{
					ShowError(control, StringTable.CachedString1007());
					return;
				}
				double num;
				try
				{
					num = double.Parse(control.Text);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					ShowError(control, StringTable.CachedString1007());
					ProjectData.ClearProjectError();
					return;
				}
				checked
				{
					if ((minvalue == double.MinValue || !(num < minvalue)) && (maxvalue == double.MaxValue || !(num > maxvalue)))
					{
						ClearError(control);
						return;
					}
					string result = string.Empty;
					if (minvalue != double.MinValue && maxvalue != double.MaxValue)
					{
						result = StringTable.CachedString1020() + Conversions.ToString(minvalue) + StringTable.CachedString1021() + Conversions.ToString(maxvalue);
					}
					else if (minvalue != double.MinValue)
					{
						result = StringTable.CachedString1022() + Conversions.ToString(minvalue);
					}
					else if (maxvalue != double.MaxValue)
					{
						result = StringTable.CachedString1023() + Conversions.ToString(maxvalue);
					}
					ShowError(control, result);
				}
			}

			/// <summary>
			/// Both the pattern and the message come from the string table; empty text passes, as
			/// in ValidateRegexPattern.
			/// </summary>
			public void ValidateStandardPattern(Control control)
			{
				ValidateRegexPattern(control, StringTable.CachedString1014(), StringTable.CachedString1015());
			}

			/// <summary>
			/// Checks run in this order: empty passes; non-numeric fails; Currency-style parse
			/// under the current culture; a magnitude above 999999999999.99 fails; more than two
			/// decimal places fails; then the range. An inverted range, with max below min, gets
			/// its own message.
			/// </summary>
			public void ValidateCurrencyRange(Control control, double minvalue = -1.7976931348623157E+308, double maxvalue = 1.7976931348623157E+308)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				if (!Versioned.IsNumeric(control.Text))
				{
					ShowError(control, StringTable.CachedString1007());
					return;
				}
				double num;
				try
				{
					num = double.Parse(control.Text, NumberStyles.Currency);
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					ShowError(control, StringTable.CachedString1007());
					ProjectData.ClearProjectError();
					return;
				}
				if (Math.Abs(num) > 999999999999.99)
				{
					ShowError(control, StringTable.CachedString1017());
					return;
				}
				// Example: 12.345 gives a fraction of 0.345; times 100 is 34.5, floor 34,
				// difference 0.5 > 0, so it is rejected. 12.34 gives 34 - 34 = 0 and passes.
				// Converting double to decimal rounds to 15 significant digits, so 12.34 arrives
				// as exactly 12.34.
				decimal d = new decimal(num);
				if (decimal.Compare(decimal.Subtract(decimal.Multiply(decimal.Subtract(Math.Abs(d), new decimal(Math.Floor(Convert.ToDouble(Math.Abs(d))))), new decimal(100L)), Math.Floor(decimal.Multiply(decimal.Subtract(Math.Abs(d), new decimal(Math.Floor(Convert.ToDouble(Math.Abs(d))))), new decimal(100L)))), decimal.Zero) > 0)
				{
					ShowError(control, StringTable.CachedString1018());
					return;
				}
				checked
				{
					if ((minvalue == double.MinValue || !(num < minvalue)) && (maxvalue == double.MaxValue || !(num > maxvalue)))
					{
						ClearError(control);
						return;
					}
					string result = string.Empty;
					// This test comes first, so an inverted range reports its own message instead
					// of a bound message.
					if (maxvalue < minvalue)
					{
						result = StringTable.CachedString1019();
					}
					else if (minvalue != double.MinValue && maxvalue != double.MaxValue)
					{
						result = StringTable.CachedString1020() + CommonHelpers.DoubleToText(minvalue) + StringTable.CachedString1021() + CommonHelpers.DoubleToText(maxvalue);
					}
					else if (minvalue != double.MinValue)
					{
						result = StringTable.CachedString1022() + CommonHelpers.DoubleToText(minvalue);
					}
					else if (maxvalue != double.MaxValue)
					{
						result = StringTable.CachedString1023() + CommonHelpers.DoubleToText(maxvalue);
					}
					ShowError(control, result);
				}
			}

			/// <summary>
			/// Returns false for null or empty text and for any exception from parsing. It only
			/// tests Currency-style parsing and applies none of ValidateCurrencyRange's size or
			/// decimal-place limits.
			/// </summary>
			public static bool IsCurrency(Control control)
			{
				try
				{
					int result;
					if (string.IsNullOrEmpty(control.Text))
					{
						result = 0;
					}
					else
					{
						double.Parse(control.Text, NumberStyles.Currency);
						result = 1;
					}
					return (byte)result != 0;
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					bool result = false;
					ProjectData.ClearProjectError();
					return result;
				}
			}

			/// <summary>
			/// Parses under the current thread culture, against the first table format in strict
			/// mode or either of two formats otherwise. Only FormatException is caught; null or
			/// empty text returns false.
			/// </summary>
			public static bool IsDateValid(Control control, bool strictFormat = false)
			{
				try
				{
					int result;
					if (string.IsNullOrEmpty(control.Text))
					{
						result = 0;
					}
					else
					{
						if (strictFormat)
						{
							DateTime.ParseExact(control.Text, StringTable.CachedString947(), Thread.CurrentThread.CurrentCulture, DateTimeStyles.None);
						}
						else
						{
							DateTime.ParseExact(control.Text, new string[2]
							{
								StringTable.CachedString947(),
								StringTable.CachedString948()
							}, Thread.CurrentThread.CurrentCulture, DateTimeStyles.None);
						}
						result = 1;
					}
					return (byte)result != 0;
				}
				catch (FormatException ex)
				{
					ProjectData.SetProjectError(ex);
					bool result = false;
					ProjectData.ClearProjectError();
					return result;
				}
			}

			/// <summary>
			/// Empty text and text equal to the compared table value count as invalid here;
			/// ValidateMaskedDate lets both pass before it calls this.
			/// </summary>
			public static bool IsMaskedDateValid(MaskedTextBox maskedTextBox, bool strictFormat = false)
			{
				if (!string.IsNullOrEmpty(maskedTextBox.Text) && Operators.CompareString(maskedTextBox.Text, StringTable.CachedString997(), TextCompare: false) != 0)
				{
					return TryParseDate(maskedTextBox.Text, strictFormat);
				}
				return false;
			}

			/// <summary>
			/// Chooses formats the same way as IsDateValid but uses TryParseExact with the
			/// invariant culture. It never throws, and its result can differ from IsDateValid's for
			/// the same text under another culture.
			/// </summary>
			public static bool TryParseDate(string value, bool strictFormat = false)
			{
				string text = value;
				string[] formats;
				if (strictFormat)
				{
					formats = new string[1]
					{
						StringTable.CachedString947()
					};
				}
				else
				{
					formats = new string[2]
					{
						StringTable.CachedString947(),
						StringTable.CachedString948()
					};
				}
				return DateTime.TryParseExact(text, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out var _);
			}

			/// <summary>
			/// Blank text passes; otherwise IsDateValid decides, using the current culture.
			/// </summary>
			public void ValidateDateText(Control control, bool strictFormat = false)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
				}
				else if (IsDateValid(control, strictFormat))
				{
					ClearError(control);
				}
				else
				{
					ShowError(control, StringTable.CachedString1024());
				}
			}

			/// <summary>
			/// Blank text, or text equal to the table value, passes here, although
			/// IsMaskedDateValid alone would reject it.
			/// </summary>
			public void ValidateMaskedDate(MaskedTextBox maskedTextBox, bool strictFormat = false)
			{
				if (string.IsNullOrEmpty(maskedTextBox.Text) || Operators.CompareString(maskedTextBox.Text, StringTable.CachedString997(), TextCompare: false) == 0)
				{
					ClearError(maskedTextBox);
				}
				else if (IsMaskedDateValid(maskedTextBox, strictFormat))
				{
					ClearError(maskedTextBox);
				}
				else
				{
					ShowError(maskedTextBox, StringTable.CachedString1024());
				}
			}

			/// <summary>
			/// A blank box fails here with the invalid-date message, because IsMaskedDateValid
			/// rejects it. Validity is checked in non-strict mode, and the ParseExact below uses
			/// the same formats and culture, so it cannot throw once that check has passed.
			/// </summary>
			public void ValidateMaskedDateNotBefore(MaskedTextBox maskedTextBox, DateTime minDate, string message = null)
			{
				if (IsMaskedDateValid(maskedTextBox))
				{
					if (DateTime.Compare(DateTime.ParseExact(maskedTextBox.Text, new string[2]
					{
						StringTable.CachedString947(),
						StringTable.CachedString948()
					}, CultureInfo.InvariantCulture, DateTimeStyles.None), minDate) < 0)
					{
						if (message == null)
						{
							// The default message puts minDate into the table format string as a
							// short date in the current culture. A date equal to minDate passes.
							message = string.Format(StringTable.CachedString1025(), minDate.ToShortDateString());
						}
						ShowError(maskedTextBox, message);
					}
					else
					{
						ClearError(maskedTextBox);
					}
				}
				else
				{
					ShowError(maskedTextBox, StringTable.CachedString1024());
				}
			}

			/// <summary>
			/// Mirrors ValidateMaskedDateNotBefore with a later-than test; a date equal to maxDate
			/// passes.
			/// </summary>
			public void ValidateMaskedDateNotAfter(MaskedTextBox maskedTextBox, DateTime maxDate, string message = null)
			{
				if (IsMaskedDateValid(maskedTextBox))
				{
					// Both accepted formats are parsed here, the same ones IsMaskedDateValid
					// allows, so a date in either format is checked against maxDate.
					if (DateTime.TryParseExact(maskedTextBox.Text, new string[2]
					{
						StringTable.CachedString947(),
						StringTable.CachedString948()
					}, CultureInfo.InvariantCulture, DateTimeStyles.None, out var result) && DateTime.Compare(result, maxDate) > 0)
					{
						if (message == null)
						{
							message = string.Format(StringTable.CachedString1026(), maxDate.ToShortDateString());
						}
						ShowError(maskedTextBox, message);
					}
					else
					{
						ClearError(maskedTextBox);
					}
				}
				else
				{
					ShowError(maskedTextBox, StringTable.CachedString1024());
				}
			}

			/// <summary>
			/// Runs only when Information.IsDate accepts both texts, and equal dates count as an
			/// error. A correct order leaves both controls untouched rather than clearing them, so
			/// earlier errors stay shown.
			/// </summary>
			public void ValidateStartBeforeEnd(Control startControl, Control endControl, string startMessage = "Начальная дата должна быть меньше чем Конечная.", string endMessage = "Конечная дата должна быть больше чем Начальная.")
			{
				if (AreBothDates(startControl, endControl) && DateTime.Compare(DateTime.Parse(startControl.Text), DateTime.Parse(endControl.Text)) >= 0)
				{
					ShowPairError(startControl, endControl, startMessage, endMessage);
				}
			}

			/// <summary>
			/// A maxDate of DateTime.MinValue means no limit, so any text passes. The default
			/// message uses maxDate.ToString(), which includes the time, while the masked variants
			/// use a short date.
			/// </summary>
			public void ValidateDateNotAfter(Control control, DateTime maxDate, string message = "")
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				if (DateTime.Compare(maxDate, DateTime.MinValue) == 0)
				{
					ClearError(control);
					return;
				}
				if (IsDateValid(control))
				{
					if (DateTime.Compare(DateTime.ParseExact(control.Text, new string[2]
					{
						StringTable.CachedString947(),
						StringTable.CachedString948()
					}, Thread.CurrentThread.CurrentCulture, DateTimeStyles.None), maxDate) > 0)
					{
						if (message.Length == 0)
						{
							message = string.Format(StringTable.cxW(), maxDate.ToString());
						}
						ShowError(control, message);
					}
					else
					{
						ClearError(control);
					}
				}
				else
				{
					ShowError(control, StringTable.CachedString1024());
				}
			}

			/// <summary>
			/// Like ValidateStartBeforeEnd, except that equal dates pass; only a start strictly
			/// later than the end flags both controls.
			/// </summary>
			public void ValidateStartNotAfterEnd(Control startControl, Control endControl, string startMessage = "Начальная дата должна быть не больше чем Конечная.", string endMessage = "Конечная дата должна быть не меньше чем Начальная.")
			{
				if (AreBothDates(startControl, endControl) && DateTime.Compare(DateTime.Parse(startControl.Text), DateTime.Parse(endControl.Text)) > 0)
				{
					ShowPairError(startControl, endControl, startMessage, endMessage);
				}
			}

			/// <summary>
			/// Both boxes must first pass IsMaskedDateValid (exact formats, invariant culture); the
			/// comparison itself then uses DateTime.Parse under the current culture.
			/// </summary>
			public void ValidateMaskedDateOrder(MaskedTextBox startBox, MaskedTextBox endBox, string startMessage = "Начальная дата должна быть не больше чем Конечная.", string endMessage = "Конечная дата должна быть не меньше чем Начальная.")
			{
				if (IsMaskedDateValid(startBox) && IsMaskedDateValid(endBox) && DateTime.Compare(DateTime.Parse(startBox.Text), DateTime.Parse(endBox.Text)) > 0)
				{
					ShowPairError(startBox, endBox, startMessage, endMessage);
				}
			}

			/// <summary>
			/// False when either text is empty or Information.IsDate does not recognise it as a
			/// date.
			/// </summary>
			private bool AreBothDates(Control first, Control second)
			{
				if (Operators.CompareString(first.Text, string.Empty, TextCompare: false) != 0 && Operators.CompareString(second.Text, string.Empty, TextCompare: false) != 0 && Information.IsDate(first.Text) && Information.IsDate(second.Text))
				{
					return true;
				}
				return false;
			}

			/// <summary>
			/// Flags both controls, each with its own message, so both end up in InvalidControls.
			/// </summary>
			private void ShowPairError(Control first, Control second, string firstMessage, string secondMessage)
			{
				ShowError(first, firstMessage);
				ShowError(second, secondMessage);
			}

			/// <summary>
			/// Any text that Information.IsDate accepts passes, whether a date or a time. On
			/// failure, the message shows the current time as an example along with the culture's
			/// short time pattern.
			/// </summary>
			public void ValidateDateTime(Control control)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				if (Information.IsDate(control.Text))
				{
					ClearError(control);
					return;
				}
				ShowError(control, StringTable.cxw() + DateAndTime.Now.ToShortTimeString() + StringTable.VK() + Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern + StringTable.aB());
			}

			/// <summary>
			/// Unlike the date-pair checks, a correct order clears both controls. When either text
			/// is blank or not a date, nothing changes.
			/// </summary>
			public void ValidateTimeOrder(Control startControl, Control endControl, string startMessage = "Начальное время должно быть не больше чем конечное.", string endMessage = "Конечное время должно быть не меньше чем начальное.")
			{
				if (HasBothTimes(startControl, endControl))
				{
					if (DateTime.Compare(DateTime.Parse(startControl.Text), DateTime.Parse(endControl.Text)) > 0)
					{
						ShowPairError(startControl, endControl, startMessage, endMessage);
						return;
					}
					ClearError(startControl);
					ClearError(endControl);
				}
			}

			private bool HasBothTimes(Control first, Control second)
			{
				return Operators.CompareString(first.Text, string.Empty, TextCompare: false) != 0 && Operators.CompareString(second.Text, string.Empty, TextCompare: false) != 0 && Information.IsDate(first.Text) && Information.IsDate(second.Text);
			}

			/// <summary>
			/// Empty text passes. This method and ValidateMatchesAltPattern report the same table
			/// message for different patterns.
			/// </summary>
			public void ValidateMatchesPattern(Control control)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				Regex regex = new Regex(StringTable.CachedString1029());
				if (regex.IsMatch(control.Text))
				{
					ClearError(control);
				}
				else
				{
					ShowError(control, StringTable.CachedString1030());
				}
			}

			public void ValidateMatchesAltPattern(Control control)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				Regex regex = new Regex(StringTable.cxX());
				if (regex.IsMatch(control.Text))
				{
					ClearError(control);
				}
				else
				{
					ShowError(control, StringTable.CachedString1030());
				}
			}

			/// <summary>
			/// A null list throws NullReferenceException with a table message. A disabled list
			/// always passes, since only an enabled list with no selection fails.
			/// </summary>
			public bool ValidateListSelection(ListControl listControl)
			{
				checked
				{
					int num;
					if (Information.IsNothing(listControl))
					{
						throw new NullReferenceException(StringTable.cxx());
					}
					if (listControl.Enabled && listControl.SelectedIndex == -1)
					{
						ShowError(listControl, StringTable.cxY());
						num = 0;
					}
					else
					{
						ClearError(listControl);
						num = 1;
					}
					return (byte)num != 0;
				}
			}

			/// <summary>
			/// Fails when no node is selected or the selected node's Tag is null, and it only adds
			/// the tree to InvalidControls, with no colour or tooltip change. A valid selection
			/// clears nothing, so the result shows only through IsEmpty.
			/// </summary>
			public void ValidateTreeSelection(TreeView treeView)
			{
				TreeNode selectedNode = treeView.SelectedNode;
				if (Information.IsNothing(selectedNode))
				{
					InvalidControls.Add(treeView);
				}
				else if (Information.IsNothing(RuntimeHelpers.GetObjectValue(selectedNode.Tag)))
				{
					InvalidControls.Add(treeView);
				}
			}

			/// <summary>
			/// Empty text passes, and text that fails the table pattern fails. A leading table
			/// prefix is removed by Strings.Mid(text, 2), which drops exactly the first character.
			/// Ten-digit values carry one check digit and twelve-digit values two; any other length
			/// that matched the pattern passes unchecked.
			/// </summary>
			public void ValidateCheckDigitsMod11(Control control)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				Regex regex = new Regex(StringTable.CachedString1031());
				if (!regex.IsMatch(control.Text))
				{
					ShowError(control, StringTable.CachedString1032());
					return;
				}
				string text = control.Text;
				if (text.StartsWith(StringTable.CachedString1033()))
				{
					text = Strings.Mid(text, 2);
				}
				checked
				{
					if (Strings.Len(text) == 10)
					{
						// Weights for digits 1 to 9. The weighted sum mod 11, then mod 10 (so a
						// remainder of 10 becomes 0), must equal digit 10. Example: 123456789
						// gives 2+8+30+12+25+54+28+48+72 = 279, and 279 mod 11 = 4, so 1234567894
						// passes and 1234567890 fails.
						int[] array = new int[9]
						{
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						int num = 0;
						int num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array[num2 - 1];
							num2++;
						}
						while (num2 <= 9);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Right(text, 1), TextCompare: false) != 0)
						{
							ShowError(control, StringTable.CachedString1034());
							return;
						}
					}
					else if (Strings.Len(text) == 12)
					{
						// First check: digits 1 to 10 with these weights give digit 11. The second
						// pass below weighs digits 1 to 11, including that first check digit, to
						// give digit 12.
						int[] array = new int[10]
						{
							7,
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						int num = 0;
						int num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array[num2 - 1];
							num2++;
						}
						while (num2 <= 10);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Mid(text, 11, 1), TextCompare: false) != 0)
						{
							ShowError(control, StringTable.CachedString1034());
							return;
						}
						int[] array2 = new int[11]
						{
							3,
							7,
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						num = 0;
						num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array2[num2 - 1];
							num2++;
						}
						while (num2 <= 11);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Right(text, 1), TextCompare: false) != 0)
						{
							ShowError(control, StringTable.CachedString1034());
							return;
						}
					}
					ClearError(control);
				}
			}

			/// <summary>
			/// Same algorithm as ValidateCheckDigitsMod11 as a pure function, except that empty
			/// text returns false instead of passing. Lengths other than 10 or 12 after the prefix
			/// return true.
			/// </summary>
			public static bool IsCheckDigitsValid(string value)
			{
				if (Operators.CompareString(value, string.Empty, TextCompare: false) == 0)
				{
					return false;
				}
				Regex regex = new Regex(StringTable.CachedString1031());
				if (!regex.IsMatch(value))
				{
					return false;
				}
				string text = value;
				checked
				{
					if (text.StartsWith(StringTable.CachedString1033()))
					{
						text = Strings.Mid(text, 2);
					}
					if (Strings.Len(text) == 10)
					{
						int[] array = new int[9]
						{
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						int num = 0;
						int num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array[num2 - 1];
							num2++;
						}
						while (num2 <= 9);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Right(text, 1), TextCompare: false) != 0)
						{
							return false;
						}
					}
					else if (Strings.Len(text) == 12)
					{
						int[] array = new int[10]
						{
							7,
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						int num = 0;
						int num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array[num2 - 1];
							num2++;
						}
						while (num2 <= 10);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Mid(text, 11, 1), TextCompare: false) != 0)
						{
							return false;
						}
						int[] array2 = new int[11]
						{
							3,
							7,
							2,
							4,
							10,
							3,
							5,
							9,
							4,
							6,
							8
						};
						num = 0;
						num2 = 1;
						do
						{
							num += Conversions.ToInteger(Strings.Mid(text, num2, 1)) * array2[num2 - 1];
							num2++;
						}
						while (num2 <= 11);
						num = num % 11 % 10;
						if (Operators.CompareString(num.ToString(), Strings.Right(text, 1), TextCompare: false) != 0)
						{
							return false;
						}
					}
					return true;
				}
			}

			/// <summary>
			/// Empty text passes and a pattern mismatch fails. With exactly 13 characters, the
			/// first 12 read as a number mod 11, then mod 10, must equal the last digit; for
			/// example 123456789012 mod 11 = 7, so 1234567890127 passes. Any other length takes the
			/// first 14 characters mod 13, then mod 10, against the last digit.
			/// </summary>
			public void ValidateWeightedCheckDigit(Control control)
			{
				checked
				{
					if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
					{
						ClearError(control);
						return;
					}
					Regex regex = new Regex(StringTable.cxy());
					if (!regex.IsMatch(control.Text))
					{
						ShowError(control, StringTable.cxZ());
						return;
					}
					if (control.Text.Length == 13)
					{
						string text = control.Text;
						// A long holds up to 18 digits with room to spare, so the 12- and
						// 14-character prefixes convert without overflow.
						int num = (int)(Conversions.ToLong(Strings.Left(text, 12)) % 11);
						num %= 10;
						if (Conversions.ToInteger(Strings.Right(text, 1)) != num)
						{
							ShowError(control, StringTable.CachedString1040());
							return;
						}
					}
					else
					{
						string text2 = control.Text;
						int num2 = (int)(Conversions.ToLong(Strings.Left(text2, 14)) % 13);
						num2 %= 10;
						if (Conversions.ToInteger(Strings.Right(text2, 1)) != num2)
						{
							ShowError(control, StringTable.CachedString1040());
							return;
						}
					}
					ClearError(control);
				}
			}

			/// <summary>
			/// Only text matching ExtractDigits' table pattern is kept. No collected characters
			/// means a pass, and any count other than 11 fails. The first nine are weighted 9 down
			/// to 1, and the sum mod 101, then mod 100, must equal the last two read as a number.
			/// Example: 123456789 gives 165, and 165 mod 101 = 64, so 12345678964 passes.
			/// </summary>
			public void ValidateTwoDigitChecksum(Control control)
			{
				checked
				{
					string digits = string.Empty;
					ExtractDigits(control.Text, ref digits);
					if (digits.Length == 0)
					{
						ClearError(control);
						return;
					}
					if (digits.Length != 11)
					{
						ShowError(control, StringTable.cxz());
						return;
					}
					int num = 0;
					int num2 = 0;
					do
					{
						num += Conversions.ToInteger(digits[num2].ToString()) * (9 - num2);
						num2++;
					}
					while (num2 <= 8);
					// Substring(9, 2) reads the 10th and 11th characters. "07" converts to 7, and
					// a remainder of 100 becomes 0, which matches "00".
					if (num % 101 % 100 != Conversions.ToInteger(digits.Substring(9, 2)))
					{
						ShowError(control, StringTable.cYA());
						return;
					}
					ClearError(control);
				}
			}

			/// <summary>
			/// Always resets digits first, then appends every regex match in order. Returns true
			/// only when exactly 11 characters have been collected.
			/// </summary>
			public static bool ExtractDigits(string text, [Optional][DefaultParameterValue("")] ref string digits)
			{
				digits = string.Empty;
				checked
				{
					foreach (Match item in Regex.Matches(text, StringTable.cYa()))
					{
						Match match = item;
						digits += match.Value;
					}
					return digits.Length == 11;
				}
			}

			/// <summary>
			/// Shares its pattern with ValidateFixedRangeE and differs only in the failure message;
			/// empty text passes through ValidateRegexPattern.
			/// </summary>
			public void ValidateFixedRangeA(Control control)
			{
				ValidateRegexPattern(control, StringTable.CachedString1041(), StringTable.CachedString1044());
			}

			public void ValidateFixedRangeB(Control control)
			{
				ValidateRegexPattern(control, StringTable.CachedString1045(), StringTable.CachedString1046());
			}

			public void ValidateFixedRangeC(Control control)
			{
				ValidateRegexPattern(control, StringTable.cYB(), StringTable.cYb());
			}

			public void ValidateFixedRangeD(Control control)
			{
				ValidateRegexPattern(control, StringTable.CachedString1047(), StringTable.CachedString1048());
			}

			public void ValidateFixedRangeE(Control control)
			{
				ValidateRegexPattern(control, StringTable.CachedString1041(), StringTable.CachedString1049());
			}

			/// <summary>
			/// Same shape as ValidateMatchesPattern, with its own table pattern and message; empty
			/// text passes.
			/// </summary>
			public void ValidateMatchesFinalPattern(Control control)
			{
				if (Operators.CompareString(control.Text, string.Empty, TextCompare: false) == 0)
				{
					ClearError(control);
					return;
				}
				Regex regex = new Regex(StringTable.cYC());
				if (regex.IsMatch(control.Text))
				{
					ClearError(control);
				}
				else
				{
					ShowError(control, StringTable.cYc());
				}
			}
		}
	}
}
