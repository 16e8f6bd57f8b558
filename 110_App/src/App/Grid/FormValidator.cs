using System;
using System.Drawing;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Collections;
using System.Globalization;
using System.Data.SqlTypes;
using System.IO;
using System.Threading;
using App.CreditorDemands;
using App.Resources;

namespace App.Grid
{
	/// <summary>
	/// Collects failing controls and marks them with a tint and a tooltip. Every check does nothing
	/// until Activate has been called, and ShowError and MarkValid return early while IsActive is
	/// false.
	/// </summary>
	public class FormValidator
	{
		protected ArrayList ValidatedControls;
		protected ToolTip ErrorTips;
		protected Color AlternateBackColor;

		/// <summary>
		/// Starts false in Init and only Activate sets it, so a new validator records no errors and
		/// changes no colours.
		/// </summary>
		protected bool IsActive;  // False (do not show error messages), True (do show messages)

		public const string	EmptyMask = "  .  .";

		public static int DefaultPrecision = 6;

		// constructor with Factory setting
		public FormValidator()
		{
			// Init clears every tooltip on the ToolTip it is given, so a shared ToolTip loses any
			// tips set on it before.
			this.Init(new ToolTip());
		}

		// constructor for Control-Parameter Settings
		public FormValidator(ToolTip t)
		{
			this.Init(t);
		}

		private void Init(ToolTip t)
		{
			ValidatedControls = new ArrayList();
			ErrorTips = t;

			// The ToolTip may be passed in from outside, so tips left from earlier use are removed
			// before this validator adds its own.
			ErrorTips.RemoveAll();	
			AlternateBackColor = GetAlternateColor();

			IsActive = false;
		}


		/// <summary>
		/// Returns the first control having an error.
		/// </summary>
		public Control FirstControl
		{
			// Throws ArgumentOutOfRangeException when no error is recorded, so check IsEmpty
			// first. Controls are kept in the order ShowError added them.
			get { return ValidatedControls[ 0 ] as Control; }
		}


		//-----------------------------------------------------------------------
		// Support routines
		//-----------------------------------------------------------------------

		/// <summary>
		/// Returns an appropriate color for invalid data.
		/// </summary>
		/// <returns></returns>
		public static Color GetAlternateColor()
		{
			Color c = Color.FromKnownColor(KnownColor.Window);

			// The channel sum of the Window colour decides the branch. Above 382 the colour counts
			// as light and is tinted toward red by lowering green and blue. For white
			// (255,255,255) the result is (255,221,196).
			if ( (c.R + c.G + c.B) > 255 + 127 ) //light color
			{
				return Color.FromArgb(c.R, (int)(c.G * .867), (int)(c.B * .77));
			}
			else //dark color
			{
				// On a dark Window colour red is raised by 100 instead, clamped to 255 so FromArgb
				// does not throw.
				int x = c.R + 100;
				if (x > 255)
					x = 255;

				return Color.FromArgb (x, c.G, c.B);
			} //else
		} //GetAlternateColor


		/// <summary>
		/// Returns a summary of the error list.
		/// </summary>
		/// <param name="Prefix">Prefix to place before every tooltip error</param>
		/// <param name="TabName">Section the error is within</param>
		/// <returns></returns>
		public virtual string BuildSummary(string Prefix, string TabName)
		{
			System.Text.StringBuilder	sb = new System.Text.StringBuilder();
			string LastSection;

			// A control with a null Tag is left out of the summary. The same control can appear
			// more than once if ShowError was called for it more than once.
			foreach (Control c in ValidatedControls)
			{
                if (c.Tag != null)
                {
                    // Reads c.Parent.Tag without a null check on Parent, so every tagged control
                    // in the list must have a parent.
                    LastSection = c.Parent.Tag == null ? StringTable.BlankText() : c.Parent.Tag.ToString();

                    // A section heading is written only the first time its text shows up anywhere
                    // in the summary so far. Blank sections get no heading.
                    if (sb.ToString().IndexOf(LastSection) < 0 && LastSection != StringTable.BlankText())
                    {
                        sb.Append(TabName).Append(LastSection).Append(StringTable.CachedString996());
                    }

                    sb.Append(Prefix).Append(c.Tag.ToString()).Append(StringTable.LocalText527());
                }
			}
			return sb.ToString();
		} //BuildSummary


		/// <summary>
		/// If the control has a valid date return true; false otherwise.
		/// </summary>
		/// <param name="t">Control to check</param>
		/// <param name="ic">If true only the first date format is accepted, otherwise both formats.</param>
		/// <returns></returns>
		public static bool IsFilledDate(MaskedTextBox t, bool ic = false)
		{
			// Empty text, or text matching the given string, counts as not filled, and no parse is
			// attempted.
			if (String.IsNullOrEmpty(t.Text) || t.Text == StringTable.CachedString997())
			{
				return false;
			}
			else
			{
				return IsValidDate(t.Text, ic);
			}
		} //IsFilledDate


		/// <summary>
		/// If the string has a valid date return true; false otherwise.
		/// </summary>
		/// <param name="t">String to check</param>
		/// <param name="ic">If true only the first date format is accepted, otherwise both formats.</param>
		/// <returns></returns>
		public static bool IsValidDate(string t, bool ic = false)
		{
			string[] formats;
			
			// When ic is true only the first format is accepted. Parsing uses the invariant
			// culture, so the result does not depend on the user's locale.
			if (ic)
			{
				formats = new string[] { StringTable.CachedString947() };
			}
			else
			{
				formats = new string[] { StringTable.CachedString947(), StringTable.CachedString948() };
			}

			DateTime value = default(DateTime);
			return DateTime.TryParseExact(t, formats,
				CultureInfo.InvariantCulture,
				DateTimeStyles.None, out value);
		} //IsValidDate


		/// <summary>
		/// Turns the internal "Show..." messages flag on.
		/// </summary>
		public void Activate()
		{
			IsActive = true;
		} //Activate

		/// <summary>
		/// Clears all controls and the tooltips.
		/// </summary>
		public void ClearAll()
		{
			this.Clear();
			ErrorTips.RemoveAll();	
		}


		/// <summary>
		/// True if no controls have problems, false otherwise.
		/// </summary>
		public bool IsEmpty
		{
			get { return ValidatedControls.Count == 0; }
		}


		/// <summary>
		/// Clears all controls and the internal error list.
		/// </summary>
		private void Clear()
		{
			// MarkValid does nothing while inactive. In that case the list is still emptied but
			// the colours are left as they are.
			foreach (Control c in ValidatedControls)
			{ 
				MarkValid(c); 
			}
			ValidatedControls.Clear();
		} //Clear


		private void ClearErrorProvider(Control c)
		{
			ClearErrorProvider(c, true);
		}


		/// <summary>
		/// Sets the background color of a control.
		/// </summary>
		/// <param name="c">Control to clear error from.</param>
		/// <param name="initialclear">True if setting to window color; false if setting to AlternateBackColor background.</param>
		private void ClearErrorProvider(Control c, bool initialclear)
		{
			// A disabled or read-only text box always gets the Control colour, whether the caller
			// is setting the error tint or clearing it.
			if(!c.Enabled || (c is TextBoxBase && ((TextBoxBase)c).ReadOnly))
			{ //DISABLE
				c.BackColor = Color.FromKnownColor(KnownColor.Control);
			}
			else //ENABLE
			{
				Color BackclrGray = Color.FromKnownColor(KnownColor.Window);

				string typeName = c.GetType().Name;
				// Only controls whose runtime type name matches one of these strings get their
				// colour changed. Any other enabled control keeps its current colour.
				if (typeName == StringTable.CachedString907()
					|| typeName == StringTable.CachedString998()
					|| typeName == StringTable.CachedString999()
					|| typeName == StringTable.CachedString1000()
					|| typeName == StringTable.CachedString1001()
					|| typeName == StringTable.CachedString1002()
					|| typeName == StringTable.CachedString1003())
				{
					// initialclear is true when clearing, which restores the Window colour. It is
					// false when ShowError marks an error, which applies the error tint.
					c.BackColor = (initialclear ? BackclrGray : this.AlternateBackColor);
				}
			} //else ENABLE
          
		} //ClearErrorProvider

		/// <summary>
		/// Concrete implementation of error reporting function
		/// Uses ToolTip.
		/// </summary>
		/// <param name="c">Control with error.</param>
		/// <param name="tt">Error message.</param>
		public virtual void ShowError(Control c, string tt)
		{
			if (!IsActive)
				return;

			// Nothing stops the same control being added more than once, so it may appear
			// repeatedly in BuildSummary.
			ValidatedControls.Add(c);

			ClearErrorProvider(c, false);
			ErrorTips.SetToolTip(c, tt);

		} //ShowError


		/// <summary>
		/// Concrete implementation for the removal of the error reporting functionality
		/// </summary>
		/// <param name="c">Control being turned ok.</param>
		public virtual void MarkValid(Control c)
		{
			if (!IsActive)
				return;

			// Only the colour is reset. The tooltip text stays until ClearAll removes every tip,
			// and the control stays in ValidatedControls.
			ClearErrorProvider(c);
		} //MarkValid


		/// <summary>
		/// Shows the error when the condition applies.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="bEnableCondition">If true Condition applies; Otherwise Condition does not apply.</param>
		/// <param name="ttErrMessage">Message to display when Condition applies.</param>
		public virtual void ShowErrorIf(Control c, bool bEnableCondition, string ttErrMessage)
		{
			if (!IsActive)
				return;

			// An error condition on a disabled control is never reported.
			if (!c.Enabled)  //must be enabled.
				return;

			if (bEnableCondition == true)
			{ 
				this.ShowError(c, ttErrMessage);
			} //if
		} //ShowErrorIf


		/// <summary>
		/// Ensures that the incoming Text property is non-blank.  
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void RequireValue(Control c)
		{
			// A minimum of -1 turns off the length test, leaving only the blank and empty-mask
			// test.
			this.CheckMinLength(c, -1);
		}


		/// <summary>
		/// Ensures that the incoming Text property is non-blank.  
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckNotBlank(Control c)
		{
			if (!IsActive)
				return;

			// Unlike CheckMinLength, this never calls MarkValid, so an earlier error tint stays on
			// the control.
			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			//Then check for null string.
			if (c.Text.Trim() == string.Empty)
			{
				this.ShowError(c, StringTable.CachedString1004());
				return;
			}
			//else ok.
		} //CheckNotBlank


		/// <summary>
		/// Ensures that the incoming Text property is non-blank and not shorter than specified number of characters.  
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="iMinimumCharacters">Length of string to test.</param>
		public virtual void CheckMinLength(Control c, int iMinimumCharacters)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //first check for enable status.  If this control is disabled, then return.
				return;

			//Then check for null string.
			if (c.Text.Trim() == string.Empty || c.Text == StringTable.CachedString997())
			{
				this.ShowError(c, StringTable.CachedString1005());
				return;
			}

			// The length test runs on the untrimmed text, so leading or trailing spaces count
			// toward the minimum.
			if (iMinimumCharacters > 0 && c.Text.Length < iMinimumCharacters)
			{
				this.ShowError(c, string.Format(StringTable.CachedString1006(), iMinimumCharacters));
				return;
			}

			// Only this method and a few others reset the colour on success. Most other checks
			// leave an earlier error tint in place.
			this.MarkValid(c);
		} //CheckMinLength


		/// <summary>
		/// Ensures that the incoming Text property conforms to a specified regular expression.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="rx">regx string.</param>	
		/// <param name="t">Error message if error.</param>
		public virtual void CheckPattern(Control c, string rx, string t)
		{
			if (!IsActive)
				return;

			//First check for enable status.  If this control is disabled, then return.
			if (!c.Enabled)
				return;

			//Then check for null string.
			if (c.Text == string.Empty)
				return;

			//Then perform the given errorChecks.
			Regex r = new Regex(rx);

			if (!r.IsMatch(c.Text))
			{
				this.ShowError(c, t);
			}

			//else ok.
		} //CheckPattern
	    

		/// <summary>
		/// Ensures that the incoming Text property is an integer.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckInteger(Control c)
		{
			this.CheckIntegerRange(c, int.MinValue, int.MaxValue);
		}


		/// <summary>
		/// Ensures that a number is 'between' the given parameters, based on the incoming Text property.  Assumes correct format.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckIntegerRange(Control c, int ibMin, int ieMax)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //must be enabled.
				return;

			if (c.Text == string.Empty)
				return;

			int iNumberToTest;

			//Trap and report any parsing (lexical) errors on the assumption of a valid integer format input.
			try
			{
				// Parses with the current culture. Overflow or bad format lands in the catch and
				// gives the same message.
				iNumberToTest = int.Parse(c.Text);
			}

			catch
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != int.MinValue && iNumberToTest < ibMin) || (ieMax != int.MaxValue && iNumberToTest > ieMax))
			{
				string t = string.Empty;
				if (ibMin != int.MinValue && ieMax != int.MaxValue)
				{
					t = string.Format(StringTable.CachedString1008(), ibMin, ieMax);
				}
				else if (ibMin != int.MinValue)
				{
					t = string.Format(StringTable.CachedString1009(), ibMin);
				}
				else if (ieMax != int.MaxValue)
				{
					t = string.Format(StringTable.CachedString1010(), ieMax);
				}
				this.ShowError(c, t);
			}
			//else ok.
		} //CheckIntegerRange


		/// <summary>
		/// Ensures that the incoming Text property is a decimal number.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckDecimal(Control c)
		{
			// These constructor arguments give decimal.MinValue and decimal.MaxValue, which
			// CheckDecimalRange treats as no bound.
			this.CheckDecimalRange(
				c,
				new decimal(-1, -1, -1, true, 0),
				new decimal(-1, -1, -1, false, 0));
		}


		/// <summary>
		/// Ensures that a number is 'between' the given parameters, based on the incoming Text property.  Assumes correct format.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckDecimalRange(Control c, decimal ibMin, decimal ieMax)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //must be enabled.
				return;

			if (c.Text == string.Empty)
				return;

			// Text the helper rejects is reported before decimal.Parse runs. Both failures show
			// the same message.
			if (!ConversionHelper.IsNumber(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			decimal iNumberToTest;

			//Trap and report any parsing (lexical) errors.
			try
			{
				iNumberToTest = decimal.Parse(c.Text);
			}

			catch
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != new decimal(-1, -1, -1, true, 0) && iNumberToTest < ibMin) || (ieMax != new decimal(-1, -1, -1, false, 0) && iNumberToTest > ieMax))
			{
				string t = string.Empty;
				if (ibMin != new decimal(-1, -1, -1, true, 0) && ieMax != new decimal(-1, -1, -1, false, 0))
				{
					t = string.Format(StringTable.CachedString1011(), ibMin, ieMax);
				}
				else if (ibMin != new decimal(-1, -1, -1, true, 0))
				{
					t = string.Format(StringTable.CachedString1012(), ibMin);
				}
				else if (ieMax != new decimal(-1, -1, -1, false, 0))
				{
					t = string.Format(StringTable.CachedString1013(), ieMax);
				}
				this.ShowError(c, t);
			}
			//else ok.
		} //CheckDecimalRange


		/// <summary>
		/// Ensures that the incoming Text property is a number.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckDouble(Control c)
		{
			this.CheckDoubleRange(c, double.MinValue, double.MaxValue);
		}


		/// <summary>
		/// Ensures that a number is 'between' the given parameters, based on the incoming Text property.  Assumes correct format.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckDoubleRange(Control c, double ibMin, double ieMax)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //must be enabled.
				return;

			if (c.Text == string.Empty)
				return;

			if (!ConversionHelper.IsNumber(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			double iNumberToTest;

			//Trap and report any parsing (lexical) errors.
			try
			{
				// Parses with the current culture, so the decimal separator follows the user's
				// settings.
				iNumberToTest = double.Parse(c.Text);
			}

			catch
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != double.MinValue && iNumberToTest < ibMin) || (ieMax != double.MaxValue && iNumberToTest > ieMax))
			{
				string t = string.Empty;
				if (ibMin != double.MinValue && ieMax != double.MaxValue)
				{
					t = string.Format(StringTable.CachedString1011(), ibMin, ieMax);
				}
				else if (ibMin != double.MinValue)
				{
					t = string.Format(StringTable.CachedString1012(), ibMin);
				}
				else if (ieMax != double.MaxValue)
				{
					t = string.Format(StringTable.CachedString1013(), ieMax);
				}
				this.ShowError(c, t);
			}
			//else ok.
		} //CheckDoubleRange



		public virtual void CheckCurrency(Control c)
		{
			this.CheckPattern(c, StringTable.CachedString1014(), StringTable.CachedString1015());
		}


		/// <summary>
		/// Ensures that a currency amount is 'between' the given parameters, based on the incoming Text property.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckCurrencyRange(Control c, decimal ibMin, decimal ieMax)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //must be enabled.
				return;

			if (c.Text == string.Empty)
				return;

			// Uses the same pattern and message as CheckCurrency, so text failing here reports the
			// same error as that check.
			Regex r = new Regex(StringTable.CachedString1014());
			if (!r.IsMatch(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1015());
				return;
			}

			decimal iNumberToTest;

			try
			{
				// The helper parses instead of decimal.Parse, so currency text accepted by the
				// pattern may carry symbols or separators.
				iNumberToTest = ConversionHelper.ParseDecimal(c.Text);
			}

			catch
			{
				this.ShowError(c, StringTable.CachedString1015());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != new decimal(-1, -1, -1, true, 0) && iNumberToTest < ibMin) || (ieMax != new decimal(-1, -1, -1, false, 0) && iNumberToTest > ieMax))
			{
				string t = string.Empty;
				if (ibMin != new decimal(-1, -1, -1, true, 0) && ieMax != new decimal(-1, -1, -1, false, 0))
				{
					t = string.Format(StringTable.CachedString1011(), ibMin, ieMax);
				}
				else if (ibMin != new decimal(-1, -1, -1, true, 0))
				{
					t = string.Format(StringTable.CachedString1012(), ibMin);
				}
				else if (ieMax != new decimal(-1, -1, -1, false, 0))
				{
					t = string.Format(StringTable.CachedString1013(), ieMax);
				}
				this.ShowError(c, t);
			}
			//else ok.
		} //CheckCurrencyRange


		public virtual void CheckMoney(Control c)
		{
			this.CheckMoneyRange(c, double.MinValue, double.MaxValue);
		}


		/// <summary>
		/// Ensures that the incoming Text property can become a valid currency value.  	
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckNumeric(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled) //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			if (!ConversionHelper.IsCurrency(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1016());
				return;
			}
		} //CheckNumeric


		/// <summary>
		/// Ensures that the incoming Text property is a money amount within the given range.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckMoneyRange(Control c, double ibMin = Double.MinValue, double ieMax = Double.MaxValue)
		{
			// Unlike the other checks, this does not test IsActive or Enabled first. A disabled
			// control is still checked, but ShowError and MarkValid still do nothing while
			// inactive.
			if (c.Text == string.Empty)
			{
				this.MarkValid(c);
				return;
			}

			if (!ConversionHelper.IsCurrency(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			double iNumberToTest;

			try
			{
				// NumberStyles.Currency accepts the current culture's currency symbol, group
				// separators and parentheses for negatives.
				iNumberToTest = double.Parse(c.Text, NumberStyles.Currency);
			}

			catch
			{
				this.ShowError(c, StringTable.CachedString1007());
				return;
			}

			// The size limit applies to the absolute value, so -1000000000000 fails here before
			// any range test.
			if (Math.Abs(iNumberToTest) > 999999999999.99)
			{
				this.ShowError(c, StringTable.CachedString1017());
				return;
			}

			// The fractional part is taken in decimal to avoid binary rounding. For 12.345, y is
			// 0.345, y*100 is 34.5 and the floor is 34, so more than two decimals is rejected.
			// 12.34 passes.
			decimal x = Convert.ToDecimal(iNumberToTest);
			decimal y = Math.Abs(x) - Convert.ToDecimal(Math.Floor(Convert.ToDouble(Math.Abs(x))));
			if (y * 100 - Math.Floor(y * 100) > 0)
			{
				this.ShowError(c, StringTable.CachedString1018());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != double.MinValue && iNumberToTest < ibMin) || (ieMax != double.MaxValue && iNumberToTest > ieMax))
			{
				string t = string.Empty;

				// When the bounds are reversed, a fixed message is shown instead of naming the
				// bounds.
				if (ieMax < ibMin)
				{
					t = StringTable.CachedString1019();
				}
				else if (ibMin != double.MinValue && ieMax != double.MaxValue)
				{
					t = StringTable.CachedString1020() + ConversionHelper.FormatDouble(ibMin)
						+ StringTable.CachedString1021() + ConversionHelper.FormatDouble(ieMax);
				}
				else if (ibMin != double.MinValue)
				{
					t = StringTable.CachedString1022() + ConversionHelper.FormatDouble(ibMin);
				}
				else if (ieMax != double.MaxValue)
				{
					t = StringTable.CachedString1023() + ConversionHelper.FormatDouble(ieMax);
				}

				this.ShowError(c, t);
				return;
			}

			// Reached only when every check passes, clearing any tint left from an earlier
			// failure.
			this.MarkValid(c);
		} //CheckMoneyRange


		/// <summary>
		/// Ensures that the incoming Text property can become a valid DateTime.  	
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckDateNotOutOfRange(Control c)
		{
			// Limits the range to what a SQL Server datetime can hold, which starts in 1753, so an
			// earlier date is rejected even though DateTime could store it.
			CheckDateRange(
				c,
				SqlDateTime.MinValue.Value,
				SqlDateTime.MaxValue.Value
			);
		} //CheckDateNotOutOfRange


		public void CheckFilled(MaskedTextBox maskBox, bool ic = false)
		{

			// An empty mask counts as valid here. Use RequireValue when the date is mandatory.
			if (String.IsNullOrEmpty(maskBox.Text) || maskBox.Text == StringTable.CachedString997())
			{
				this.MarkValid(maskBox as Control);
				return;
			}

			if (IsFilledDate(maskBox, ic))
			{
				this.MarkValid(maskBox as Control);
				return;
			}

			this.ShowError(maskBox as Control, StringTable.CachedString1024());
		}


		/// <summary>
		/// Ensures that the incoming Text property is a valid date not before the given one.  	
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="d">Minimum DateTime.</param>
		public void CheckDateNotBefore(MaskedTextBox c, DateTime d, string message = "")
		{

			// Both formats are always accepted here. A blank mask counts as not filled and gets
			// the invalid-date message, so unlike CheckFilled this makes the date required.
			if (IsFilledDate(c, false))
			{
				DateTime o = DateTime.ParseExact(c.Text, new string[] { 
						StringTable.CachedString947(), StringTable.CachedString948() },
						CultureInfo.InvariantCulture,
						DateTimeStyles.None);

				// The comparison includes the time part of d, so a date entered on the same day as
				// d with a later time in d counts as before it.
				if (o < d)
				{
					if (string.IsNullOrEmpty(message))
					{
						message = string.Format(StringTable.CachedString1025(), d.ToShortDateString());
					}
					this.ShowError(c, message);
				}
				else
				{
					this.MarkValid(c);
				}
			}
			else
			{
				this.ShowError(c, StringTable.CachedString1024());
			}
		}
	



		/// <summary>
		/// Ensures that the incoming Text property is a valid date not after the given one.  	
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="d">Maximum DateTime.</param>
		public void CheckDateNotAfter(MaskedTextBox c, DateTime d, string message = "")
		{

			if (IsFilledDate(c, false))
			{
				DateTime o = DateTime.ParseExact(c.Text, new string[] { 
						StringTable.CachedString947(), StringTable.CachedString948() },
						CultureInfo.InvariantCulture,
						DateTimeStyles.None);

				// o has no time part, so a date on the same day as d always passes.
				if (o > d)
				{
					if (string.IsNullOrEmpty(message))
					{
						message = string.Format(StringTable.CachedString1026(), d.ToShortDateString());
					}
					this.ShowError(c, message);
				}
				else
				{
					this.MarkValid(c);
				}
			}
			else
			{
				this.ShowError(c, StringTable.CachedString1024());
			}
		}
	
		/// <summary>
		/// Ensures that the incoming Text property can become a valid DateTime within the given range.  	
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="ibMin">Minimum value.</param>
		/// <param name="ieMax">Maximum value.</param>
		public virtual void CheckDateRange(Control c, DateTime ibMin, DateTime ieMax)
		{
			if (!IsActive)
				return;

			if (!c.Enabled) //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			DateTime dateToTest;

			//Trap and report any parsing (lexical) errors.
			try
			{
				// Only FormatException is caught. Any other exception from the helper goes up to
				// the caller.
				dateToTest = ConversionHelper.ParseDateOrDefault(c.Text, false);
			}
			catch (FormatException)
			{
				this.ShowError(c, StringTable.CachedString1027());
				return;
			}

			//Then perform the given errorChecks.
			if ((ibMin != DateTime.MinValue && dateToTest < ibMin) || (ieMax != DateTime.MaxValue && dateToTest > ieMax))
			{
				string t = string.Empty;
				if (ibMin != DateTime.MinValue && ieMax != DateTime.MaxValue)
				{
					t = string.Format(StringTable.CachedString1011(),
						ConversionHelper.ToShortDateOrEmpty(ibMin),
						ConversionHelper.ToShortDateOrEmpty(ieMax));
				}
				else if (ibMin != DateTime.MinValue)
				{
					t = string.Format(StringTable.CachedString1012(),
						ConversionHelper.ToShortDateOrEmpty(ibMin));
				}
				else if (ieMax != DateTime.MaxValue)
				{
					t = string.Format(StringTable.CachedString1013(),
						ConversionHelper.ToShortDateOrEmpty(ieMax));
				}
				this.ShowError(c, t);
			}
			//else ok.
		} //CheckDateRange


		/// <summary>
		/// Ensures that the date entered in the first control is before the date entered in the second control.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="c2">Control.</param>
		/// <param name="message"></param>
		public virtual void CheckDateOrder(Control c, Control c2, string message)
		{
			if (!IsActive)
				return;

			if(!c.Enabled) //test still required because the parent form may not be disabled.
				return;

			if(!c2.Enabled) //test still required because the parent form may not be disabled.
				return;

			// The order is checked only when both controls are enabled and both hold text. A
			// missing date is left to other checks.
			if (c.Text == null || c.Text.Length == 0)
				return;

			if (c2.Text == null || c2.Text.Length == 0)
				return;


			if (ConversionHelper.IsValidDate(c.Text) && ConversionHelper.IsValidDate(c2.Text))
			{
				// Parses with the current culture. The helper is assumed to accept the same text,
				// or Parse throws.
				DateTime dateControl1 = DateTime.Parse(c.Text);
				DateTime dateControl2 = DateTime.Parse(c2.Text);
				// Equal dates fail too, so the first date must be strictly earlier. Both controls
				// are marked.
				if (dateControl1 >= dateControl2)
				{
					this.ShowError(c, message);
					this.ShowError(c2, message);
				}
			}
		} //CheckDateOrder

		/// <summary>
		/// Ensures that the incoming Text property conforms to the time format.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckTime(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			if (ConversionHelper.IsValidTime(c.Text, true))
				return;

			// The message shows the current time in the short pattern as an example of valid
			// input.
			this.ShowError(c, string.Format(StringTable.CachedString1028(),
				DateTime.Now.ToShortTimeString(), Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortTimePattern));
		}


		/// <summary>
		/// Ensures that the incoming Text property conforms to the e-mail format.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckEmail(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			Regex r = new Regex(StringTable.CachedString1029());
			if (r.IsMatch(c.Text))
				return;

			this.ShowError(c, StringTable.CachedString1030());
		}


		/// <summary>
		/// Ensures that the identification number in the incoming Text property matches the control digit of the algorithm.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckNationalId(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			Regex r = new Regex(StringTable.CachedString1031());
			if (!r.IsMatch(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1032());
				return;
			}

			string sIcoToCheck = c.Text;

			// The prefix is removed by skipping the first two characters, so the prefix is taken
			// to be two characters long.
			if (sIcoToCheck.StartsWith(StringTable.CachedString1033())) //remove the leading prefix
			{
				sIcoToCheck = ConversionHelper.MidFrom(sIcoToCheck, 2);
			}

			int[] weights;
			int total;

			// Lengths other than 10 or 12, after removing the prefix, get no digit test once the
			// pattern matches.
			if (sIcoToCheck.Length == 10)
			{
				// Digits 1 to 9 are weighted and summed, then mod 11 and mod 10 gives the check
				// digit. A remainder of 10 becomes 0. Digits 1..9 with these weights sum to 251,
				// 251 % 11 = 9, so the last digit must be 9.
				weights = new int[] { 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				total = 0;
				for (int i = 1; i <= 9; i++)
				{
					// int.Parse throws on a non-digit, so the pattern must allow only digits in
					// these positions.
					total += int.Parse(ConversionHelper.Mid(sIcoToCheck, i, 1)) * weights[i - 1];
				}
				total = ((total % 11) % 10);

				//Make sure that the control digit matches what we calculated.
				if (total.ToString() != ConversionHelper.Right(sIcoToCheck, 1))
				{
					this.ShowError(c, StringTable.CachedString1034());
					return;
				}
			}
			else if (sIcoToCheck.Length == 12)
			{
				// The 12-character form has two check digits. The eleventh is computed from the
				// first ten, and the twelfth from the first eleven, including the eleventh.
				int[] weights2 = new int[] { 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				total = 0;
				for (int i = 1; i <= 10; i++)
				{
					total += int.Parse(ConversionHelper.Mid(sIcoToCheck, i, 1)) * weights2[i - 1];
				}

				total %= 11;
				total %= 10;

				if (total.ToString() != ConversionHelper.Mid(sIcoToCheck, 11, 1))
				{
					this.ShowError(c, StringTable.CachedString1034());
					return;
				}

				int[] weights3 = new int[] { 3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 };
				total = 0;
				for (int i = 1; i <= 11; i++)
				{
					total += int.Parse(ConversionHelper.Mid(sIcoToCheck, i, 1)) * weights3[i - 1];
				}
				total %= 11;
				total %= 10;

				if (total.ToString() != ConversionHelper.Right(sIcoToCheck, 1))
				{
					this.ShowError(c, StringTable.CachedString1034());
					return;
				}
			}
		} //CheckNationalId


		/// <summary>
		/// Ensures that the code in the incoming Text property matches its two-digit checksum.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckChecksumCode(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			string s = c.Text;
			Regex r = new Regex(StringTable.CachedString1035());
			if (!r.IsMatch(s))
			{
				this.ShowError(c, StringTable.CachedString1036());
				return;
			}

			// Separators are removed only from text longer than 11 characters. Shorter text must
			// already be all digits for long.Parse.
			if (s.Length > 11)
			{
				s = s.Replace(StringTable.CodeSeparator(), StringTable.BlankText()).Replace(StringTable.CodeSeparatorAlt(), StringTable.BlankText());
			}

			// Values up to this number skip the checksum test and pass once they match the
			// pattern.
			if (long.Parse(s) > 1001998L)
			{
				int length = s.Length - 2;
				int checksum = ConversionHelper.ParseInt(ConversionHelper.Right(s, 2));
				s = ConversionHelper.Left(s, length);
				int total = 0;
				for (int i = 1; i <= length; i++)
				{
					// Weights count from the right: the digit next to the checksum has weight 1.
					// For "123" the total is 3*1 + 2*2 + 1*3 = 10.
					total += i * ConversionHelper.ParseInt(s.Substring(length - i, 1));
				}
				// Modulo 101 gives 0..100. 100 is mapped to 0 so the result fits the two-digit
				// checksum.
				total %= 101;
				if (total == 100)
				{
					total = 0;
				}
				if (total != checksum)
				{
					this.ShowError(c, StringTable.CachedString1037());
					return;
				}
			}
		} //CheckChecksumCode


		/// <summary>
		/// Ensures that the barcode in the incoming Text property matches its control digit.
		/// </summary>
		/// <param name="c">Control.</param>
		public virtual void CheckBarcode(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			if (c.Text == string.Empty)
				return;

			Regex r = new Regex(StringTable.CachedString1038());
			if (!r.IsMatch(c.Text))
			{
				this.ShowError(c, StringTable.CachedString1039());
				return;
			}

			string s = c.Text;
			// Check digit = (the first 12 digits read as one number) mod 11 mod 10. For
			// 000000000015 that is 15 % 11 = 4, so the 13th digit must be 4.
			int total = (int)(long.Parse(ConversionHelper.Left(s, 12)) % 11);
			total %= 10;
			if (int.Parse(ConversionHelper.Right(s, 1)) != total)
			{
				this.ShowError(c, StringTable.CachedString1040());
				return;
			}
		} //CheckBarcode


		/// <summary>
		/// The same test as CheckBarcode, but it returns a result instead of marking a control. It
		/// also requires exactly 13 characters.
		/// </summary>
		public bool IsValidBarcode(string s)
		{
			if (string.IsNullOrEmpty(s))
			{
				return false;
			}

			if (s.Length != 13 || !Regex.IsMatch(s, StringTable.CachedString1038()))
			{
				return false;
			}

			int total = (int)(long.Parse(ConversionHelper.Left(s, 12)) % 11);
			total %= 10;
			if (int.Parse(ConversionHelper.Right(s, 1)) != total)
			{
				return false;
			}
			//else we are OK
			return true;
		}


		/// <summary>
		/// Display error to user if the value has more decimal places than allowed.
		/// </summary>
		/// <param name="c">The control</param>
		public virtual void CheckPrecision(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			string s = StringTable.CachedString1041();
			// A precision outside 0..6 falls back to a fixed pattern instead of one built from
			// DefaultPrecision.
			if (DefaultPrecision >= 0 && DefaultPrecision <= 6)
			{
				s = StringTable.CachedString1042() + DefaultPrecision.ToString() + StringTable.CachedString1043();
			}
			// The pattern only runs on non-empty text, since CheckPattern lets empty text pass.
			this.CheckPattern(c, s, StringTable.CachedString1044());
		} //CheckPrecision


		/// <summary>
		/// Display error to user if the phone number is not in valid format.
		/// </summary>
		/// <param name="c">The control</param>
		public virtual void CheckPhoneNumber(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			this.CheckPattern(c, StringTable.CachedString1045(), StringTable.CachedString1046());
		} //CheckPhoneNumber


		/// <summary>
		/// Display error to user if the mobile phone number is not in valid format.
		/// </summary>
		/// <param name="c">The control</param>
		public virtual void CheckMobilePhone(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			this.CheckPattern(c, StringTable.CachedString1047(), StringTable.CachedString1048());
		} //CheckMobilePhone


		/// <summary>
		/// Display error to user if the postal code is not in valid format.
		/// </summary>
		/// <param name="c">The control</param>
		public virtual void CheckPostalCode(Control c)
		{
			if (!IsActive)
				return;

			if (!c.Enabled)  //test still required because the parent form may not be disabled.
				return;

			this.CheckPattern(c, StringTable.CachedString1041(), StringTable.CachedString1049());
		} //CheckPostalCode
		

		/// <summary>
		/// Ensures that the given file exists.
		/// </summary>
		/// <param name="c">Control.</param>
		/// <param name="sFilename">Filename.</param>
		public virtual void CheckFileExists(Control c, string sFilename)
		{
			if (!IsActive)
				return;

			if (!c.Enabled) //test still required because the parent form may not be disabled.
				return;

			// The file name is checked, not the control text. An empty or invalid path makes
			// File.Exists return false, which is reported as an error.
			if (!File.Exists(sFilename))
			{
				this.ShowError(c, StringTable.CachedString1050());
			} //if
		} // CheckFileExists

	}

}
