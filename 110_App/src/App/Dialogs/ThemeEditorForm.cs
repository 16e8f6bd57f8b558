/*
 * Opens the theme settings dialog. DefaultTheme is built once, when the class is first used, by
 * CreateDefaultTheme, which wires six limiters into a LimitApplier and sets length limits.
 * CreateDialogModel gives that shared builder to every dialog as the validator, along with a
 * DocumentBridge owner and a ConfigurationProvider formatter. ShowDialog shows the settings in
 * AppSettings2 with a mapper that returns null.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using App.Storage;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class ThemeEditorForm : DialogHostBase
	{
		internal static global::App.Controls.MessageBuilder DefaultTheme = CreateDefaultTheme();

		public ThemeEditorForm(Form owner)
			: base(owner)
		{
		}

		protected override global::App.Formats2.ReportSettings CreateDialogModel()
        {
            // Removes every exported entry that is not a ProfileFormatter, editing the list in
            // place.
            ArrayList di = global::App.Controls.AppSettings2.Exported();
            int i = 0;
            while (i < di.Count)
            {
                if (!(di[i] is global::App.Processing.ProfileFormatter))
                {
                    // The index stays put after a removal because later entries shift down. For
                    // [P, X, P] it keeps index 0, removes X at index 1, then checks the second P,
                    // which is now at index 1.
                    di.RemoveAt(i);
                }
                else
                {
                    i = checked(i + 1);
                }
            }
            global::App.Formats2.ReportSettings collection = new global::App.Formats2.ReportSettings();
            collection.SetOwner(new global::App.Commit.DocumentBridge(global::App.Data4.DbConnectionManager.Connection));
            collection.SetFormatter(new global::App.Addressing.ConfigurationProvider());
            collection.SetValidator(DefaultTheme);
            collection.SetFooter(global::App.Resources.StringTable.ThemeEditorTitle());
            return collection;
        }

		protected override DialogResult ShowDialog(global::App.Formats2.ReportSettings settings)
        {
            global::App.Controls.AppSettings2 dialog = new global::App.Controls.AppSettings2(settings);
            dialog.SetMapper(new EmptyResultHandler());
            return dialog.ShowDialog(Owner);
        }

		public static  global::App.Controls.MessageBuilder CreateDefaultTheme()
        {
            global::App.Forms3.DetailLimiter detailLimiter = new global::App.Forms3.DetailLimiter();
            global::App.Forms3.EntryLimiter entryLimiter = new global::App.Forms3.EntryLimiter();
            global::App.Forms3.ItemLimiter itemLimiter = new global::App.Forms3.ItemLimiter();
            global::App.Forms3.RecordLimiter recordLimiter = new global::App.Forms3.RecordLimiter();
            global::App.Forms3.ExtendedRecordLimiter extendedLimiter = new global::App.Forms3.ExtendedRecordLimiter();
            global::App.Forms3.NameLimiter nameLimiter = new global::App.Forms3.NameLimiter();
            // The record, extended record and name limiters keep their default limits; only the
            // detail, entry and item limiters and the applier itself get the values set below.
            global::App.Forms3.LimitApplier applier = new global::App.Forms3.LimitApplier(detailLimiter, entryLimiter, itemLimiter, extendedLimiter, recordLimiter, nameLimiter);
            global::App.Controls.MessageBuilder builder = new global::App.Controls.MessageBuilder(applier);

            detailLimiter.primaryLimit = 255;
            detailLimiter.secondaryLimit = 100;
            detailLimiter.tertiaryLimit = 255;
            detailLimiter.quaternaryLimit = 6;
            
            entryLimiter.titleLimit = 255;
            entryLimiter.valueLimit = 200;
            
            itemLimiter.keyLimit = 50;
            itemLimiter.summaryLimit = 50;
            itemLimiter.labelLimit = 50;
            
            applier.noteLimit = 255;
            applier.maxLength = 255;
            applier.shortLimit = 100;

            return builder;
        }
	}
}
