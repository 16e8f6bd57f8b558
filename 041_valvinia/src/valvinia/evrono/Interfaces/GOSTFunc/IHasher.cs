/*
 * Computes a GOST hash of a byte array, returned as a string.
 */
namespace valvinia.evrono.Interfaces.GOSTFunc
{
    public interface IHasher
    {
        string ComputeGostHash(byte[] data);
    }
}
