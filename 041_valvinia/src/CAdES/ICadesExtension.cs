/*
 * Declares one operation, Apply, which receives the shared CadesContext.
 */
namespace CAdES
{
    public interface ICadesExtension
    {
        void Apply(CadesContext ctx);
    }
}
