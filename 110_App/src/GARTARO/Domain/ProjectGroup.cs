/*
 * Names a project group by integer Id, title and description.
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
