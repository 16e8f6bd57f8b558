/*
 * Contract for sources that return one object of gathered content.
 */
namespace OBVEVO.Model.Assembly.Interfaces
{
	public interface IContentCollector
	{
		object GetContent();
	}
}
