/*
 * Seven kinds from zero to six; each base kind is followed by its alternate, except Fourth.
 */
namespace Efrsb.Messages
{
	public enum ItemKind
	{
		First = 0,
		FirstAlternate = 1,
		Second = 2,
		SecondAlternate = 3,
		Third = 4,
		ThirdAlternate = 5,
		Fourth = 6
	}
}
