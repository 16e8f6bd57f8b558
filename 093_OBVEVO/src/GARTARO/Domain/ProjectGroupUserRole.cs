/*
 * Pairs a ProjectGroup with a Role; neither has an initializer, so both are null until assigned.
 */
namespace GARTARO.Domain
{
	public class ProjectGroupUserRole
	{
		public ProjectGroup ProjectGroup {get; set;}
		public Role Role {get; set;}
	}
}
