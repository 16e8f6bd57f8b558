/*
 * A TextBox that reformats numeric input while it is typed and selects all text on the first click
 * after gaining focus. Each change is normalised, parsed as a decimal and rewritten with one of
 * two format patterns. The caret is then placed again by matching the typed prefix against the new
 * text. Text that doesn't parse is left as entered.
 */
using System;
using System.Windows.Forms;
using System.Resources;
using System.Drawing.Drawing2D;
using System.Text.RegularExpressions;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.InteropServices;
using App.Resources;

namespace AmaCore
{
	[ComVisible(true)]
	public class FormattedTextBox : TextBox
	{
		public FormattedTextBox()
		{
			this.TextChanged += this.OnTextChangedFormat;
			this.Click += this.OnClickSelectAll;
			this.LostFocus += this.OnLostFocusReset;
			this.selectedOnClick = false;
			this.updatingText = false;
		}

		/// <summary>
		/// Returns the decimal's plain rendering when the text parses under the current culture.
		/// For example, "1,234.50" under en-US gives "1234.50". Otherwise it returns the raw text.
		/// </summary>
		public string NormalizedText
		{
			get
			{
				decimal num;
				string result;
				bool flag = decimal.TryParse(base.Text, out num);
				if (flag)
				{
					result = num.ToString();
				}
				else
				{
					result = base.Text;
				}
				return result;
			}
		}

		private void OnTextChangedFormat(object sender, EventArgs e)
		{
			bool flag = !this.updatingText;
			if (flag)
			{
				string text = base.Text.Replace(StringTable.BJ(), StringTable.Pf());
				decimal num;
				bool flag2 = decimal.TryParse(text.Replace(StringTable.d(), StringTable.ao()), out num);
				if (flag2)
				{
					// The caret position is read before the text is replaced. The prefix up to it
					// gets the same replacement that was applied before parsing.
					int num2 = base.SelectionStart;
					string input = Strings.Mid(text, 1, num2).Replace(StringTable.d(), StringTable.ao());
					int length = input.Length;
					string text2;
					bool flag3 = text.Contains(StringTable.Pf()) || text.Contains(StringTable.BJ());
					if (flag3)
					{
						text2 = Strings.Format(num, StringTable.ss());
					}
					else
					{
						text2 = Strings.Format(num, StringTable.sT());
					}
					// The flag keeps the Text assignment below from re-entering this handler
					// through TextChanged.
					this.updatingText = true;
					base.Text = text2;
					this.updatingText = false;
					num2 = length;
					// Splitting with no separators breaks the formatted text on whitespace. Each
					// piece is used as a regex whose first match in the prefix is replaced, and
					// the caret moves one step per piece until the prefix is empty or the lengths
					// consumed pass its original length.
					string[] array = text2.Split(new char[0]);
					int num3 = 0;
					int num4 = input.Length;
					foreach (string pattern in array)
					{
						bool flag4 = string.IsNullOrEmpty(input) || num3 > num4;
						if (flag4)
						{
							break;
						}
						num3 += pattern.Length;
						Regex regex = new Regex(pattern);
						input = regex.Replace(input, StringTable.ao(), 1);
						num2++;
					}
					base.SelectionStart = Conversions.ToInteger(Interaction.IIf(num2 > 0, num2 - 1, 0));
					base.SelectionLength = 0;
				}
			}
		}

		private void OnClickSelectAll(object sender, EventArgs e)
		{
			bool flag = string.IsNullOrEmpty(base.Text);
			if (flag)
			{
				base.SelectionStart = 0;
				base.SelectionLength = 0;
			}
			else
			{
				// Only the first click after focus arrives selects everything. Later clicks place
				// the caret normally until LostFocus clears the flag.
				bool flag2 = !this.selectedOnClick;
				if (flag2)
				{
					base.SelectionStart = 0;
					base.SelectionLength = base.Text.Length;
				}
			}
			this.selectedOnClick = true;
		}

		private void OnLostFocusReset(object sender, EventArgs e)
		{
			this.selectedOnClick = false;
		}

		private bool selectedOnClick;
		private bool updatingText;
	}
}
