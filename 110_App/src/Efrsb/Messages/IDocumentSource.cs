/*
 * Loads a source, title and description, and reads the title and description back.
 */
namespace Efrsb.Messages
{
	public interface IDocumentSource
	{
		void Load(string source, string title, string description);
		string ReadTitle();
		string ReadDescription();
	}
}
