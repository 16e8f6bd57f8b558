/*
 * Handles commands for a selector form. A command that passes Exists runs under a wait cursor:
 * either accept command closes the form with an OK result, the commands in IsPassiveCommand do
 * nothing, and every other command goes to the base controller. An exception is shown in a message
 * box, and the cursor is restored in every case. Items starts with one default search entry.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AmaCore;
using App.GridRules;
using App.Quarters;
using App.Resources;
using App.Search;
using Dialogs2;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Adapters
{
	[ComVisible(true)]
	public class SearchDialog : MainController
	{
		public MenuEntry[] Items;

		public SearchDialog(INodeContainer container) : base(container)
		{
			this.Items = new MenuEntry[]
			{
				SearchItemDefaults.DefaultItem
			};
		}

		public new UserSelectorForm GetInstance()
		{
			return (UserSelectorForm)this.Parent();
		}

		public override bool Exists(string command)
		{
			return base.Exists(command);
		}

		public override void Path(string command)
		{
			if (this.Exists(command))
			{
				this.GetInstance().Cursor = System.Windows.Forms.Cursors.WaitCursor;
				try
				{
					// CompareString with false compares by binary value, so case matters. Either
					// of the two accept strings closes the dialog.
					if (Operators.CompareString(command, StringTable.AcceptCommand(), false) == 0 || Operators.CompareString(command, StringTable.AcceptCommandAlt(), false) == 0)
					{
						this.CloseWithOk();
					}
					else if (!SearchDialog.IsPassiveCommand(command))
					{
						base.Path(command);
					}
				}
				catch (Exception ex)
				{
					MessageDisplay.ShowExceptionMessage(ex, null);
				}
				finally
				{
					// This runs even after an exception was shown, so the form never stays on the
					// wait cursor.
					this.GetInstance().Cursor = System.Windows.Forms.Cursors.Default;
				}
			}
		}

		/// <summary>
		/// True when the command exactly equals the search command text or one of the four passive
		/// command strings.
		/// </summary>
		private static bool IsPassiveCommand(string command)
		{
			return Operators.CompareString(command, StringTable.SearchCommandText(), false) == 0
				|| Operators.CompareString(command, StringTable.PassiveCommand1(), false) == 0
				|| Operators.CompareString(command, StringTable.PassiveCommand2(), false) == 0
				|| Operators.CompareString(command, StringTable.PassiveCommand3(), false) == 0
				|| Operators.CompareString(command, StringTable.PassiveCommand4(), false) == 0;
		}

		private void CloseWithOk()
		{
			// DialogResult is set before Close so the code that opened the form reads OK.
			this.GetInstance().DialogResult = DialogResult.OK;
			this.GetInstance().Close();
		}

		public class CommandNames
		{
			public const string SearchCommand = "Search";
		}

		public class SearchItemDefaults
		{
			public static MenuEntry DefaultItem = new MenuEntry(StringTable.SearchCommandText(), StringTable.DefaultText(), StringTable.DefaultText(), ShapeKind.Maximum);
		}
	}
}
