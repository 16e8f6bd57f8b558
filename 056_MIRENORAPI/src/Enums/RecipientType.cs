using System.Runtime.CompilerServices;

namespace MIRENOR.API.Enums;

/// <summary>
/// Типы получателей
/// </summary>
public enum RecipientType
{
	/// <summary>
	/// Физическое лицо
	/// </summary>
	Individual,

	/// <summary>
	/// Юридическое лицо
	/// </summary>
	LegalEntity
}
