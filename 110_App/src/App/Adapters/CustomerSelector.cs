/*
 * Address editor that only stores the Guid given at construction and exposes it through a getter
 * and setter; all editing behaviour comes from CompactAddressEditor.
 */
using App.Forms3;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Adapters
{
	[ComVisible(true)]
	public class CustomerSelector : CompactAddressEditor
	{
		private Guid customerId;

		[SpecialName]
		public Guid GetCustomerId()
		{
			return customerId;
		}

		[SpecialName]
		public void SetCustomerId(Guid value)
		{
			customerId = value;
		}

		public CustomerSelector(Guid id)
		{
			SetCustomerId(id);
		}
	}
}
