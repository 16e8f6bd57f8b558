/*
 * Contact kinds, person or organization, with their numeric values fixed explicitly.
 */
namespace Interop.Mimelio.Subsidiary.Model
{
  public enum ControlPersonContactTypes
  {
    Person = 0,
    Organization = 1,
  }
}
