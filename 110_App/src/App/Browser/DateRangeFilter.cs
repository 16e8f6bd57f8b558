/*
 * Holds names, four optional dates and an active flag, shadowing ContactRecord's name fields with
 * its own. Of its members, only the four dates are public properties, so default Newtonsoft.Json
 * serialization includes them, each read and written through DateConverter.
 */
using System;
using Newtonsoft.Json;
using OBVEVO.Domain.Converters.JsonConverters;

namespace App.Browser
{
	public class DateRangeFilter : Reports2.ContactRecord
	{
		private string firstName;

		private DateTime? startDate;

		private DateTime? endDate;

		private DateTime? createdDate;

		private DateTime? updatedDate;

		private bool isActive;

		private string lastName;

		private string title;

		/// <summary>
		/// Hides the base accessor of the same name, so a call through a ContactRecord reference
		/// reaches the base field instead of this one.
		/// </summary>
		public string FirstName()
		{
			return firstName;
		}

		public void FirstName(string value)
		{
			firstName = value;
		}

		[JsonConverter(typeof(DateConverter))]
		public DateTime? StartDate
		{
			get
			{
				return startDate;
			}
			set
			{
				startDate = value;
			}
		}

		[JsonConverter(typeof(DateConverter))]
		public DateTime? EndDate
		{
			get
			{
				return endDate;
			}
			set
			{
				endDate = value;
			}
		}

		[JsonConverter(typeof(DateConverter))]
		public DateTime? CreatedDate
		{
			get
			{
				return createdDate;
			}
			set
			{
				createdDate = value;
			}
		}

		[JsonConverter(typeof(DateConverter))]
		public DateTime? UpdatedDate
		{
			get
			{
				return updatedDate;
			}
			set
			{
				updatedDate = value;
			}
		}

		/// <summary>
		/// Returns false until IsActive(bool) is called.
		/// </summary>
		public bool IsActive()
		{
			return isActive;
		}

		public void IsActive(bool value)
		{
			isActive = value;
		}

		/// <summary>
		/// Reads the field that LastName(string) below sets, not the base class's last name.
		/// </summary>
		public string Owner()
		{
			return lastName;
		}

		public void LastName(string value)
		{
			lastName = value;
		}

		/// <summary>
		/// Returns what Title(string) stored.
		/// </summary>
		public string Notes()
		{
			return title;
		}

		public void Title(string value)
		{
			title = value;
		}
	}
}
