/*
 * Groups fifteen string lists under a name. Using reflection over its public List<string> fields,
 * it reports whether any list has items and how many items they hold in total.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace App.Data4
{
	[ComVisible(true)]
	public class ValueListHolder
	{
		/// <summary>
		/// All fifteen lists start empty and not null, which both reflection-based methods depend
		/// on.
		/// </summary>
		public ValueListHolder(string name)
		{
			PrimaryItems = new List<string>();
			SecondaryItems = new List<string>();
			TertiaryItems = new List<string>();
			QuaternaryItems = new List<string>();
			QuinaryItems = new List<string>();
			SenaryItems = new List<string>();
			SeptenaryItems = new List<string>();
			OctonaryItems = new List<string>();
			NonaryItems = new List<string>();
			DenaryItems = new List<string>();
			UndenaryItems = new List<string>();
			DuodenaryItems = new List<string>();
			TredenaryItems = new List<string>();
			QuattuordenaryItems = new List<string>();
			QuindenaryItems = new List<string>();
			Name = name;
		}

		public bool HasAnyItems()
		{
			// GetType() also covers fields declared on a derived type. Only fields whose type is
			// exactly List<string> are examined, so Name is skipped. A list field set to null
			// makes Any throw.
			return GetType().GetFields(BindingFlags.Instance | BindingFlags.Public).Where(delegate(FieldInfo field)
			{
				return field.FieldType == typeof(List<string>);
			}).ToArray<FieldInfo>().Any(delegate(FieldInfo field)
			{
				return ((List<string>)field.GetValue(this)).Any<string>();
			});
		}

		public int CountItems()
		{
			int totalCount = 0;
			GetType().GetFields(BindingFlags.Instance | BindingFlags.Public).Where(delegate(FieldInfo field)
			{
				return field.FieldType == typeof(List<string>);
			}).ToList<FieldInfo>().ForEach(delegate(FieldInfo field)
			{
				// The checked addition throws OverflowException if the total exceeds int.MaxValue.
				// A null list field throws when its Count is read.
				totalCount = checked(totalCount + ((List<string>)field.GetValue(this)).Count);
			});
			return totalCount;
		}

		public string Name;

		public List<string> PrimaryItems;

		public List<string> SecondaryItems;

		public List<string> TertiaryItems;

		public List<string> QuaternaryItems;

		public List<string> QuinaryItems;

		public List<string> SenaryItems;

		public List<string> SeptenaryItems;

		public List<string> OctonaryItems;

		public List<string> NonaryItems;

		public List<string> DenaryItems;

		public List<string> UndenaryItems;

		public List<string> DuodenaryItems;

		public List<string> TredenaryItems;

		public List<string> QuattuordenaryItems;

		public List<string> QuindenaryItems;
	}
}
