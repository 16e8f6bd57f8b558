/*
 * Holds one named value, a string Key and object value, set by constructor or later.
 */
namespace Interop.Arbitr
{
    public class NamedParam
    {
        public string Key;
        public object value;

        public NamedParam(string aKey, object aValue)
        {
            Key=aKey;
            value=aValue;
        }

        public NamedParam()
        {
        }
    }
}
