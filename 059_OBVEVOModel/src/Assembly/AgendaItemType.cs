/*
 * Agenda item categories; Unknown is 0, the default for an unset field.
 */
namespace OBVEVO.Model.Assembly
{
	public enum AgendaItemType
	{
		Unknown = 0,
		MainQuestion = 1,
		AdditionalQuestions = 2,
		RequestQuestion = 3
	}
}
