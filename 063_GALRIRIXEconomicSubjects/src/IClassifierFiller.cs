/*
 * Receives classifier entries one at a time as a code and name pair.
 */
namespace GALRIRIX.Economic.Subjects
{
	public interface IClassifierFiller
	{
		void Add(string code, string name);
	}
}
