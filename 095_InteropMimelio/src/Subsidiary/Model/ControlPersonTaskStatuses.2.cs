/*
 * Task states from Create to Delete, explicitly numbered 0 through 5.
 */
namespace Interop.Mimelio.Subsidiary.Model
{
  public enum ControlPersonTaskStatuses
  {
    Create = 0,
    Wait = 1,
    Work = 2,
    Error = 3,
    Complete = 4,
    Delete = 5,
  }
}
