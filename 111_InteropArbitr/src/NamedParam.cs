/*
 * One string key paired with an object value; rule functions, rule arguments and stored parameters
 * all use this pair.
 */
namespace Interop.Arbitr
{
	public class NamedParam
    {
        public NamedParam(string aKey, object aValue)
        {
            this.Key = aKey;
            this.value = aValue;
        }

        public NamedParam()
        {
        }

        public string Key;
        public object value;
	}
}
