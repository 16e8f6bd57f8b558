/*
 * Decides whether an imported row describes a natural person. It uses a person-type text when that
 * check is enabled, and otherwise requires the name parts selected by its flags.
 */
using System;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Summary description for NaturalPerson_Checker.
	/// </summary>
	public class NaturalPerson_Checker
	{
		public bool ParseTypePerson = true;
		public bool MustHaveFirstName = true;
		public bool MustHaveMiddleName = true;
		public bool MustHaveLastName = true;

    public NaturalPerson_Checker()
    {
    }

		/// <summary>
		/// If ParseTypePerson is on and TypePerson is not empty, the answer rests only on an exact
		/// match with the fixed literal, and the names are not checked. A null TypePerson also
		/// reaches the comparison and gives false. An empty TypePerson, or ParseTypePerson off,
		/// falls through to the name checks.
		/// </summary>
		public bool IsRightNaturalPerson(string TypePerson, INaturalPerson np)
		{
			if (ParseTypePerson)
			{
				if (TypePerson != "")
				{
					return (0 == String.Compare(TypePerson, "ЧастноеЛицо"));
				}
			}
      // np must also implement INaturalPersonName, or the cast throws. Null and empty names both
      // count as missing.
      if (MustHaveFirstName && (((INaturalPersonName)np).FirstName == null || ((INaturalPersonName)np).FirstName == string.Empty)) return false;
      if (MustHaveMiddleName && (((INaturalPersonName)np).MiddleName == null || ((INaturalPersonName)np).MiddleName == string.Empty)) return false;
      if (MustHaveLastName && (((INaturalPersonName)np).LastName == null || ((INaturalPersonName)np).LastName == string.Empty)) return false;
			return true;
		}
	}
}
