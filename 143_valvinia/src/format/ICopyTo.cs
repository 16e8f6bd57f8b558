/*
 * Generic contract for a type that copies its own state into a given T.
 */
namespace valvinia.format
{
    public interface ICopyTo<T>
    {
        void CopyTo(T to);
    }
}
