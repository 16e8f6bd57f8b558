/*
 * Simple holder of a birth place and an optional birth date; both are auto-properties with no
 * checks, and BirthDate stays null until set.
 */
using System; 
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Subjects.NumberingProcessor;
using System.ComponentModel;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class Born : IBorn
	{
		#region IBorn Members
		[Localizable(true)]
		public string BirthPlace 
		{
            get;
            set;
		}

		[Localizable(true)]
        public Nullable<DateTime> BirthDate
		{
            get;
            set;
		}

        #endregion
	}
}
