/*
 * Hashes a string to 32 bits by XOR-ing each UTF-16 character into the running value and
 * multiplying; null gives 0.
 */
namespace ClaimReceiptEstimates
{
  internal static class Fnv1aHasher
  {
    internal static uint Hash(string value)
    {
      uint hash = default(uint);
      if (value != null)
      {
        hash = 2166136261u;
        for (int i = 0; i < value.Length; i++)
        {
          hash = ((uint)value[i] ^ hash) * 16777619u;
        }
      }
      return hash;
    }
  }
}
