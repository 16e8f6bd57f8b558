/*
 * A single call that returns the header preview content as a string.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IHeaderPreviewExternal
    {
        string GetContent();
    }
}
