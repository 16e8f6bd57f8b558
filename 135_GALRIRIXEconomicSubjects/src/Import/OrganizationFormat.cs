/*
 * Stores non-empty cell text as an employee's organization, casting the item to IEmployee; it is
 * tagged NaturalPerson, and an empty cell keeps the earlier value.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;
namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// это только физики
	/// </summary>
	public class OrganizationFormat : ICellParser
	{
		static public OrganizationFormat Instance = new OrganizationFormat ();
		#region ICellParser Members

		public string Name
		{
			get { return "Организация"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return ','; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			if( txt != "" )
				((IEmployee)em).Organization = txt;
		}
		#endregion
	}
}
