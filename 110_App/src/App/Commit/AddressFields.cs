/*
 * Edits the address columns of a contact row in place. Each setter ignores null or empty input, so
 * a blank value never clears what is stored: City("") leaves the old city in the row.
 */
using System.Runtime.InteropServices;
using App.Adapters2;
using CreditorRegistry;

namespace App.Commit
{
	[ComVisible( true )]
	public class AddressFields : IDetailItem
	{

		BankContactCollection.ContactRow entry;
		public AddressFields( BankContactCollection.ContactRow aa )
		{
			entry = aa;
		}

		public string Street()
		{
			return entry.f;
		}

		public void Street( string aa )
		{
			if( !string.IsNullOrEmpty( aa ) )
				entry.f = aa;
		}
		public string City()
		{
			return entry.g;
		}

		public void City( string aa )
		{
			if( !string.IsNullOrEmpty( aa ) )
				entry.g = aa;
		}

		public string PostCode()
		{
			return  entry.G;
		}
		
			public void PostCode( string aa )
		{
			if( !string.IsNullOrEmpty( aa ) )
				entry.G = aa;
		}

			public string Country()
		{
			return entry.F;
		}
		
		public void Country( string aa )
		{
			if( !string.IsNullOrEmpty( aa ) )
				entry.F = aa;
		}
	}
}
