/*
 * Holds three independent flags; as a struct, its default value leaves all three false.
 */
namespace GARTARO.Domain
{
	public struct CheckBoxStates
	{
		public bool isInnChecked { get; set; }

		public bool isOgrnChecked { get; set; }

		public bool isBankDetailsChecked { get; set; }
	}
}
