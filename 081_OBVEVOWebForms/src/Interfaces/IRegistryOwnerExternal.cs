/*
 * Registry owner form calls: read the content and save the content JSON.
 */
namespace OBVEVO.WebForms.Interfaces
{
    public interface IRegistryOwnerExternal
    {
        string GetContent();
        void Save(string contentJson);
    }
}
