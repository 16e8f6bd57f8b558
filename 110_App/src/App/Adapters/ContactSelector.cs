/*
 * Lets the user pick a contact in a search dialog and wraps the chosen row as a SettingsStore
 * item. The item's display text is the contact name and its primary value is the contact Id. The
 * Guid given to the constructor is only stored and returned by the accessors; CreateNewItem never
 * reads it.
 */
using App.Forms3;
using App.Import2;
using App.Resources;
using App.Search;
using CreditorRegistry;
using Dialogs2;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace App.Adapters
{
	[ComVisible(true)]
	public class ContactSelector : ItemEditorForm
	{
		private Guid contactId;

		[SpecialName]
		public Guid GetContactId()
		{
			return contactId;
		}

		[SpecialName]
		public void SetContactId(Guid value)
		{
			contactId = value;
		}

		public ContactSelector(Guid id)
		{
			SetContactId(id);
		}

		protected override SettingsStore CreateNewItem()
		{
			SearchForm form = new SearchForm(new ColumnSpec(StringTable.ContactSearchTitle(), new ListSource[1] { SourceCatalog.Source16 }, RecordState.Clean));
			if (form.ShowDialog() == DialogResult.OK)
			{
				BankContactCollection.ContactRow contact = (BankContactCollection.ContactRow)form.CurrentPresenter().GetSelectedItem();
				SettingsStore item = new SettingsStore(contact.Name);
				item.WritePrimary(contact.Id);
				return item;
			}
			// Cancel, or any result other than OK, leaves the choice of return value to the base
			// editor.
			return base.CreateNewItem();
		}
	}
}
