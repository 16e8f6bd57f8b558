/*
 * Data holder for a role: an Id, an AccessLevel, a title and a description.
 */
namespace GARTARO.Domain
{
	public class Role
	{
		public int Id { get; set; }
		public int AccessLevel { get; set; }
		public string Title { get; set; }
		public string Description { get; set; }
	}
}
