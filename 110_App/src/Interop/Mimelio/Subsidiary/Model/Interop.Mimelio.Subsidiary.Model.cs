/*
 * Declares two enums, a contact type and a task status list, in two blocks of the same namespace.
 */
namespace Interop.Mimelio.Subsidiary.Model
{
    public enum ControlPersonContactTypes
    {
        /// <summary>
        /// Person
        /// </summary>
        Person,
        /// <summary>
        /// Organization
        /// </summary>
        Organization
    }
}
namespace Interop.Mimelio.Subsidiary.Model
{
    /// <summary>
    /// Create is 0, so an unset value reads as Create.
    /// </summary>
    public enum ControlPersonTaskStatuses
    {
        Create,
        Wait,
        Work,
        Error,
        Complete,
        Delete,

    }
}
