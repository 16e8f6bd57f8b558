/*
 * Pairs a ProjectGroup with the Role a user holds in it.
 */
namespace GARTARO.Domain
{
    public class ProjectGroupUserRole
    {
        public ProjectGroup ProjectGroup { get; set; }
        public Role Role { get; set; }
    }
}
