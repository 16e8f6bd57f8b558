/*
 * Case values run from zero to five without gaps, with Nominative first.
 */
namespace OBVEVO.Domain.Declension
{
	/// <summary>
	/// Перечень падежей
	/// </summary>
	public enum Padezh
	{
		Nominative = 0,
		Genitive = 1,
		Ablative = 2,
		Dative = 3,
		PrepositionalNoPreposition = 4,
		Accusative = 5
	}
}
