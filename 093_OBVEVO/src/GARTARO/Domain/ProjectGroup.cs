/*
 * Plain data holder for a group: an integer Id with a title and description.
 */
namespace GARTARO.Domain
{
	public class ProjectGroup
	{
		public int Id { get; set; }
		public string Title { get; set; }
		public string Description { get; set; }
	}
}
