/*
 * Computes a 32-bit FNV-1a hash by XOR-ing each UTF-16 character, then multiplying; null yields 0,
 * empty yields the offset basis.
 */
namespace BankStatementImport
{
    internal sealed class HashHelper
    {
        internal static uint ComputeHash(string text)
        {
            uint fnvOffsetBasis = 2166136261;
            uint fnvPrime = 16777619;

            uint result = default(uint);

            if (text != null)
            {
                result = fnvOffsetBasis;
                for (int i = 0; i < text.Length; i++)
                {
                    result = (text[i] ^ result) * fnvPrime;
                }
            }

            return result;
        }
    }
}
