/*
 * Adds a document base and a position to a natural person's name parts, describing a chief.
 */
using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using System.ComponentModel;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class ChiefInfo : NaturalPersonName, IChiefInfo
	{
		[Localizable(true)]
		public string DocumentBase { get; set; }

		[Localizable(true)]
		public string Position { get; set; }
	}
}
