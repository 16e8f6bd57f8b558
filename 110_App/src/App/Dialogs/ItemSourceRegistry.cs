/*
 * Holds the four input controls built for one registry Guid: the line item provider and the
 * customer, contact and profile selectors. Find returns the first control whose
 * GetExposureRecipients equals the given type, or null when none matches.
 */
using App.Adapters;
using App.Import2;
using System;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Dialogs
{
	[ComVisible(true)]
	public class ItemSourceRegistry : IComponentLookup
	{
		private Guid registryId;

		private InputControl[] components;

		[SpecialName]
		public Guid GetRegistryId()
		{
			return registryId;
		}

		[SpecialName]
		public void SetRegistryId(Guid value)
		{
			registryId = value;
		}

		public ItemSourceRegistry(Guid id)
		{
			// The Guid is set first so each control built below receives it.
			SetRegistryId(id);
			components = new InputControl[4]
			{
				new LineItemProvider(this.GetRegistryId()),
				new CustomerSelector(this.GetRegistryId()),
				new ContactSelector(this.GetRegistryId()),
				new ProfileSelector(this.GetRegistryId())
			};
		}

		[SpecialName]
		public InputControl[] Components()
		{
			return components;
		}

		public InputControl Find(Type type)
		{
			return Components().FirstOrDefault((InputControl control) => control.GetExposureRecipients() == type);
		}
	}
}
