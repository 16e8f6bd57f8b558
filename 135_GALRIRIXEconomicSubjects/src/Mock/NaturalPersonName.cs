/*
 * Holds first, middle and last name as auto-properties, each null until set; ChiefInfo builds on
 * it.
 */
using System.ComponentModel;
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class NaturalPersonName : INaturalPersonName
	{
		#region INaturalPersonName Members
		[Localizable(true)]
		public string FirstName { get; set; }

		[Localizable(true)]
		public string MiddleName { get; set; }
         
		[Localizable(true)]
		public string LastName { get; set; }

		#endregion
	}
}
