/*
 * Supplies the input controls for the account editor: a PrimaryPickerSource and a
 * SecondaryPickerSource for the same id, both created once in the constructor. Find returns the
 * first control whose GetExposureRecipients equals the given type, or null.
 */
using System;
using System.Linq;
using System.Runtime.InteropServices;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class ItemEditorProvider : global::App.Import2.IComponentLookup
	{
		private Guid providerId;

		private global::App.Import2.InputControl[] components;

		public Guid GetProviderId()
		{
			return providerId;
		}

		public void SetProviderId(Guid id)
		{
			providerId = id;
		}

		public ItemEditorProvider(Guid id)
		{
			// The id is set first because both controls read it when they are built.
			SetProviderId(id);
			components = new global::App.Import2.InputControl[2]{
				new global::App.Commit.PrimaryPickerSource(GetProviderId()),
				new global::App.Commit.SecondaryPickerSource(GetProviderId())
			};
		}

		public global::App.Import2.InputControl[] Components()
		{
			return components;
		}

		public global::App.Import2.InputControl Find(Type type)
		{
			return Components().FirstOrDefault((global::App.Import2.InputControl T) => T.GetExposureRecipients() == type);
		}
	}
}
