/*
 * Plain data holder for a document's date, title, number and category.
 */
using System;

namespace App.CreditorDemands
{
	public class DocumentRecord
	{
		public DateTime Date
		{
			get; set;
		}

		public string Title
		{
			get; set;
		}

		public string Number
		{
			get; set;
		}

		public string Category
		{
			get; set;
		}
	}
}
