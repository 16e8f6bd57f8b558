/*
 * Marks objects that carry a readable and writable group name.
 */
namespace GALRIRIX.Economic.Import
{
	public interface IGroupName
	{
		string GroupName {get; set;}
	}
}
