/*
 * Pairs one CaseData with a free-text note, both as public fields.
 */
namespace Reports2;

public class CaseHolder
{
	public CaseData Data;

	public string note;
}
