/*
 * Form control that shows one EntityHandle in text boxes and an option list and writes edited
 * values back. OnUnbind loads a record through LoadItem and OnBind saves it through SaveItem.
 * Loading also rebuilds the option list so that the record's current option can be selected. While
 * suppressUpdates is false, edits to the description, label or remark boxes regenerate the Note
 * text through BuildTitle. Validation is rebuilt on load and whenever Enabled changes.
 */
using System.Linq;

namespace App.Forms3
{
	public class ItemEditor : global::App.Import2.InputControl
	{
		protected	global::App.Grid.FormValidator	validator;
		
		/// <summary>
		/// False means Note text is regenerated from other fields. It becomes true once the user
		/// clicks Note, or when a loaded record already has receipt text.
		/// </summary>
		protected bool	suppressUpdates;
		
		/// <summary>
		/// Must be assigned before a record is loaded or Enabled changes; LoadItem, validation and
		/// the option helpers all dereference it.
		/// </summary>
		protected	EditorControls	controls;
		
		protected			ItemEditor()
						{
			this.Load += new System.EventHandler(this.HandleLoad);
			this.EnabledChanged += new System.EventHandler(this.HandleEnabledChanged);
		}
		
		private void HandleEnabledChanged(object sender, System.EventArgs e)
		{
			this.InitializeValidation();
		}
		
		private void HandleLoad(object sender, System.EventArgs e)
		{
			// Without controls no handlers are attached, and Note text is then never regenerated.
			if(controls != null)
			{
				controls.Note.Click += new System.EventHandler(this.OnNoteClicked);
				controls.DescriptionBox.TextChanged += new System.EventHandler(this.OnTitlePartChanged);
				controls.Label.TextChanged += new System.EventHandler(this.OnTitlePartChanged);
				controls.Remark.TextChanged += new System.EventHandler(this.OnTitlePartChanged);
			}
		}

		public override void OnUnbind(global::App.Import2.ITypeProvider record)
		{
			if(record is global::App.Adapters2.EntityHandle)
			{
				this.LoadItem(record as global::App.Adapters2.EntityHandle);
			}
		}
		
		public override void OnBind(global::App.Import2.ITypeProvider record)
		{
			if(record is global::App.Adapters2.EntityHandle)
			{
				this.SaveItem(record as global::App.Adapters2.EntityHandle);
			}
		}
		
		protected void LoadItem(global::App.Adapters2.EntityHandle item)
		{
			// Cleared first, so the text assignments below may fire OnTitlePartChanged. Note is
			// set after DescriptionBox, Label and Remark, so the stored receipt overwrites any
			// generated title.
			this.suppressUpdates	=	false;
			this.InitializeValidation();
			this.controls.EndDate.Text	=	base.FormatDate(item.GetDueDate());
			// AmountBox receives the date and NameBox the amount; SaveItem reads each box back
			// into the same field.
			this.controls.AmountBox.Text	=	base.FormatDate(item.GetDate());
			this.controls.DescriptionBox.Text	=	base.ToText(item.GetPayee());
			this.controls.Label.Text	=	base.ToText(item.GetMemo());
			this.controls.Code.Text	=	base.ToText(item.GetReference());
			// Shown as a magnitude: a stored -30 appears as 30, and SaveItem writes back whatever
			// MigrateSection returns for that text.
			this.controls.NameBox.Text	=	base.ToText(System.Math.Abs(item.GetAmount()));
			this.controls.SubtitleBox.Text	=	base.ToText(item.Name3());
			this.controls.Remark.Text	=	base.ToText(item.GetCode());
			this.controls.Memo.Text	=	base.ToText(item.GetNotes());
			this.controls.Note.Text	=	base.ToText(item.GetReceipt());
			this.controls.Tag.Text	=	base.ToText(item.GetOwner());
			// The owner must be null or a SettingsStore; any other object makes this cast throw.
			this.controls.Tag.Tag	=	(global::App.Import2.SettingsStore)item.GetOwner();
			this.PopulateOptions(item.GetOwnerItem());
			// Replaces the record's option with the matching list entry, so SelectOption is given
			// an item the list actually contains.
			item.AssignOwnerItem(this.FindMatchingOption(item.GetOwnerItem()));
			this.SelectOption(item.GetOwnerItem());
			// A record that already has receipt text keeps it: later edits to the title parts will
			// not overwrite Note.
			this.suppressUpdates	=	string.IsNullOrEmpty(item.GetReceipt()) == false;
		}
		
		protected global::App.Import2.SettingsStore FindMatchingOption(global::App.Import2.SettingsStore option)
		{
			NameMatchFilter	filter = new NameMatchFilter();
			filter.Target	=	option;
			global::App.Import2.SettingsStore	first = this.controls.OptionList.Items.OfType<global::App.Import2.SettingsStore>().FirstOrDefault();
			if(filter.Target == null)
			{
				return first;
			}
			if(this.controls.OptionList.Items.Contains(filter.Target) == true)
			{
				return filter.Target;
			}
			// Case-insensitive text match: a target "Rent" finds a list entry "rent".
			if(string.IsNullOrEmpty(filter.Target.ReadPrimaryText()) == false)
			{
				global::App.Import2.SettingsStore	match = this.controls.OptionList.Items.OfType<global::App.Import2.SettingsStore>().FirstOrDefault(filter.MatchesName);
				if(match != null)
				{
					return match;
				}
			}
			return first;
		}
		
		protected void SelectOption(global::App.Import2.SettingsStore option)
		{
			if(option == null)
			{
				this.SelectFirstOption();
				return;
			}
			this.controls.OptionList.SelectedItem	=	option;
		}
		
		protected void SaveItem(global::App.Adapters2.EntityHandle item)
		{
			item.SetDueDate(this.ParseDate(this.controls.EndDate.Text));
			item.SetDate(this.ParseDate(this.controls.AmountBox.Text));
			item.SetPayee(this.controls.DescriptionBox.Text);
			item.SetMemo(this.controls.Label.Text);
			item.SetReference(this.controls.Code.Text);
			item.SetAmount(this.MigrateSection(this.controls.NameBox.Text));
			item.ReplaceCode(this.controls.Remark.Text);
			item.SetNotes(this.controls.Memo.Text);
			item.SetReceipt(this.controls.Note.Text);
			((global::App.Import2.INameHolder)item).Name4(this.controls.SubtitleBox.Text);
			item.AssignOwnerKey(this.controls.Tag.Tag);
			// A null or non-SettingsStore selection leaves the record's existing option untouched.
			if(this.controls.OptionList.SelectedItem is global::App.Import2.SettingsStore)
			{
				item.AssignOwnerItem((global::App.Import2.SettingsStore)(this.controls.OptionList.SelectedItem));
			}
		}
		
		private void SelectFirstOption()
		{
			if(this.controls.OptionList.Items.Count > 0)
			{
				this.controls.OptionList.SelectedIndex	=	0;
			}
		}
		
		private void InitializeValidation()
		{
			this.validator	=	new global::App.Grid.FormValidator();
			this.validator.Activate();
			this.controls.AmountBox.TextChanged += new System.EventHandler(this.ValidateFields);
			this.controls.EndDate.TextChanged += new System.EventHandler(this.ValidateFields);
			this.controls.NameBox.TextChanged += new System.EventHandler(this.ValidateFields);
			// Runs once immediately, so the current field states are shown before any text
			// changes.
			this.ValidateFields(null, null);
		}
		
		public void ValidateFields(object sender, System.EventArgs e)
		{
			this.validator.MarkValid(this.controls.AmountBox);
			this.validator.RequireValue(this.controls.AmountBox);
			this.validator.CheckDateNotOutOfRange(this.controls.AmountBox);
			this.validator.MarkValid(this.controls.EndDate);
			this.validator.RequireValue(this.controls.EndDate);
			this.validator.CheckDateNotOutOfRange(this.controls.EndDate);
			this.validator.MarkValid(this.controls.OptionList);
			if(this.controls.OptionList.SelectedItem == null)
			{
				this.validator.ShowError(this.controls.OptionList, global::App.Resources.StringTable.doD());
			}
			this.validator.MarkValid(this.controls.NameBox);
			this.validator.RequireValue(this.controls.NameBox);
			// Passes 0.01 to double.MaxValue as the allowed range, so a zero amount falls outside
			// it.
			this.validator.CheckMoneyRange(this.controls.NameBox, 0.01, double.MaxValue);
		}
		
		private void OnNoteClicked(object sender, System.EventArgs e)
		{
			// Marks Note as the user's own text; title parts stop overwriting it until the next
			// LoadItem.
			this.suppressUpdates = true;
		}
		
		protected virtual void PopulateOptions(global::App.Import2.SettingsStore option)
		{
			ItemMatchFilter	filter = new ItemMatchFilter();
			filter.Candidate	=	option;
			this.controls.OptionList.Items.Clear();
			global::App.Import2.SettingsStore[]	options = this.GetOptions();
			// The record's current option goes at the top only when no option has the same
			// non-empty text or the same non-null ReadPrimary value. It stays selectable without
			// duplicating a built-in entry.
			if(filter.Candidate != null && options.FirstOrDefault(filter.MatchesNameExactly) == null && options.FirstOrDefault(filter.MatchesCode) == null)
			{
				this.controls.OptionList.Items.Add(filter.Candidate);
			}
			foreach(global::App.Import2.SettingsStore entry in options)
			{
				this.controls.OptionList.Items.Add(entry);
			}
		}
		
		public virtual global::App.Import2.SettingsStore[] GetOptions()
		{
			return new global::App.Import2.SettingsStore[]{new global::App.Import2.SettingsStore(global::App.Resources.StringTable.dod()), new global::App.Import2.SettingsStore(global::App.Resources.StringTable.doE())};
		}
		
		protected virtual string DefaultTitle()
		{
			return global::App.Resources.StringTable.avc();
		}
		
		protected virtual string DefaultSubtitle()
		{
			return global::App.Resources.StringTable.doe();
		}
		
		protected virtual object DefaultValue()
		{
			return global::App.Resources.StringTable.cgo();
		}
		
		private void OnTitlePartChanged(object sender, System.EventArgs e)
		{
			if(this.suppressUpdates == true)
			{
				return;
			}
			this.controls.Note.Text = this.BuildTitle(this.controls.DescriptionBox.Text, this.controls.Label.Text, this.controls.Remark.Text);
		}
		
		/// <summary>
		/// Prefix and main appear only when main is non-blank. The prefix is added whenever it is
		/// non-null, even if blank, followed by d(); and() and the trimmed main come next.
		/// </summary>
		protected string BuildTitle(string main, string prefix, string suffix)
		{
			string	title = global::App.Resources.StringTable.ao();
			if(main != null && main.Trim().Length > 0)
			{
				if(prefix != null)
				{
					title = title + prefix.Trim() + global::App.Resources.StringTable.d();
				}
				title = title + global::App.Resources.StringTable.and() + main.Trim();
			}
			if(suffix != null && suffix.Trim().Length > 0)
			{
				// The separator is added only when the title so far differs from string.Empty. The
				// suffix is appended untrimmed, unlike prefix and main.
				if(title != string.Empty)
				{
					title += global::App.Resources.StringTable.LocalText487();
				}
				title += suffix;
			}
			return title;
		}
		
		public class EditorControls
		{
			public System.Windows.Forms.TextBox NameBox;
			
			public System.Windows.Forms.TextBox SubtitleBox;
			
			public System.Windows.Forms.TextBox AmountBox;
			
			public System.Windows.Forms.TextBox Memo;
			
			public System.Windows.Forms.TextBox DescriptionBox;
			
			public System.Windows.Forms.TextBox Label;
			
			public System.Windows.Forms.TextBox Code;
			
			public System.Windows.Forms.TextBox EndDate;
			
			public System.Windows.Forms.TextBox Note;
			
			public System.Windows.Forms.TextBox Remark;
			
			public System.Windows.Forms.TextBox Tag;
			
			public System.Windows.Forms.ComboBox OptionList;
			
			
			public EditorControls()
			{
			}
		}
		
		private sealed class NameMatchFilter
		{
			public global::App.Import2.SettingsStore Target;
			
			internal bool MatchesName(global::App.Import2.SettingsStore option)
			{
				// Both sides are lowered before comparing. FindMatchingOption calls this only when
				// the target text is non-empty.
				return option.ReadPrimaryText().ToLower() == Target.ReadPrimaryText().ToLower();
			}
		}
		
		private sealed class ItemMatchFilter
		{
			public global::App.Import2.SettingsStore Candidate;
			
			internal bool MatchesNameExactly(global::App.Import2.SettingsStore option)
			{
				return string.IsNullOrEmpty(option.ReadPrimaryText()) == false && option.ReadPrimaryText() == Candidate.ReadPrimaryText();
			}
			
			internal bool MatchesCode(global::App.Import2.SettingsStore option)
			{
				// Compares with == and needs a non-null value on the option side.
				return option.ReadPrimary() != null && option.ReadPrimary() == Candidate.ReadPrimary();
			}
		}
	}
}
