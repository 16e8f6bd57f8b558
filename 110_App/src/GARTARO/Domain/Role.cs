/*
 * Defines a role by Id, title, description and integer access level.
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
