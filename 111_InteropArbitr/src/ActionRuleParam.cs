/*
 * A rule argument; IsSingleParam makes Invoke reload its value from ParamsVault by Key.
 */
namespace Interop.Arbitr
{
	public sealed class ActionRuleParam : NamedParam
	{
        public bool IsSingleParam;
	}
}
