/*
 * Dispatches by DocumentKind: the first four alternate kinds use IEnumOptions flags, while
 * TypeFiveAlt and TypeSix use ViewFlags. BuildText shows the matching modal dialog,
 * CreateTextBuilder picks the matching formatter, and FormatText uses that formatter to render a
 * stored value. Any other kind throws.
 */
using System;
using System.Windows.Forms;
using App.DocumentScanning;
using App.Resources;

namespace App.Dialogs2
{
	public static class ReportDialogs
	{
		public static string FormatText(DatabaseHelpers.DocumentKind kind, Enum value, string text = null, string separator = ", ")
		{
			return ReportDialogs.CreateTextBuilder(kind).FormatEnum(value, text, separator);
		}

		public static IDialogResultHost BuildText(DatabaseHelpers.DocumentKind kind, Enum value = null, string text = "", IWin32Window owner = null)
		{
			IDialogResultHost host;
			switch (kind)
			{
				case DatabaseHelpers.DocumentKind.TypeOneAlt:
				case DatabaseHelpers.DocumentKind.TypeTwoAlt:
				case DatabaseHelpers.DocumentKind.TypeThreeAlt:
				case DatabaseHelpers.DocumentKind.TypeFourAlt:
				{
					// A null value is replaced by the none member, because unboxing null in the
					// cast below would throw.
					value = (value ?? IEnumOptions.NoneOption);
					OptionsDialog optionsDialog = new OptionsDialog((IEnumOptions)value, text);
					// ShowDialog blocks until the dialog closes, so the returned host already
					// holds the user's choice and its DialogResult.
					optionsDialog.ShowDialog(owner);
					host = optionsDialog;
					break;
				}
				case DatabaseHelpers.DocumentKind.TypeFiveAlt:
				case DatabaseHelpers.DocumentKind.TypeSix:
				{
					value = (value ?? ViewFlags.None);
					ExtensionReasonForm extensionReasonForm = new ExtensionReasonForm((ViewFlags)value, text);
					extensionReasonForm.ShowDialog(owner);
					host = extensionReasonForm;
					break;
				}
				default:
					throw new Exception(StringTable.CnB());
			}
			return host;
		}

		public static IEnumFormatter CreateTextBuilder(DatabaseHelpers.DocumentKind kind)
		{
			IEnumFormatter result;
			switch (kind)
			{
				case DatabaseHelpers.DocumentKind.TypeOneAlt:
				case DatabaseHelpers.DocumentKind.TypeTwoAlt:
				case DatabaseHelpers.DocumentKind.TypeThreeAlt:
				case DatabaseHelpers.DocumentKind.TypeFourAlt:
					result = new ExtensionReasonText();
					break;
				case DatabaseHelpers.DocumentKind.TypeFiveAlt:
				case DatabaseHelpers.DocumentKind.TypeSix:
					result = new ExtensionReasonBuilder();
					break;
				default:
					// Unsupported kinds throw instead of returning null, so callers get either a
					// formatter or an exception.
					throw new Exception(StringTable.CnB());
			}
			return result;
		}
	}
}
