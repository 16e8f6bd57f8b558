/*
 * GOST 2012-256 hashing of text or bytes, and signing by directory path and thumbprint.
 */
namespace valvinia.evrono.Interfaces.GOSTFunc
{
    public interface IGOSTService
    {
        string GOSTHashString_2012_256(string text);
        string GOSTHashBytes_2012_256(byte[] byteArray);
        bool SignFile(string directoryPath, string thumbprint);
    }
}
