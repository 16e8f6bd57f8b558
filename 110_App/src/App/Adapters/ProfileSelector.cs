/*
 * Lets the user pick a contact from the default source in a search dialog and turns it into an
 * AddressRecord named after the contact. The record's primary text is the contact's four address
 * lines joined by TextUtils in Standard mode. CreateRecord does not use the stored profile Guid.
 */
using AmaCore;
using App.Forms3;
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
	public class ProfileSelector : AddressEditor
	{
		private Guid profileId;

		[SpecialName]
		public Guid GetProfileId()
		{
			return profileId;
		}

		[SpecialName]
		public void SetProfileId(Guid value)
		{
			profileId = value;
		}

		public ProfileSelector(Guid id)
		{
			SetProfileId(id);
		}

		protected override AddressRecord CreateRecord()
		{
			SearchForm form = new SearchForm(new ColumnSpec(StringTable.ProfileSearchTitle(), new ListSource[1] { SourceRegistry.DefaultSource }, RecordState.Clean));
			if (form.ShowDialog() == DialogResult.OK)
			{
				BankContactCollection.ContactRow contact = (BankContactCollection.ContactRow)form.CurrentPresenter().GetSelectedItem();
				string name = contact.Name;
				string text = TextUtils.JoinParts(contact.AddressLine1, contact.AddressLine2, contact.AddressLine3, contact.AddressLine4, TextUtils.JoinMode.Standard);
				AddressRecord record = new AddressRecord(name);
				record.WritePrimaryText(text);
				return record;
			}
			// Any dialog result other than OK falls back to the base record.
			return base.CreateRecord();
		}
	}
}
