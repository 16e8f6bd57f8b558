/*
 * Evaluates one named check: it refreshes its flagged parameters from ParamsVault, then calls the
 * delegate registered under Name in ActionRulesFuncs with the parameter values.
 */
using System;
using System.Linq;

namespace Interop.Arbitr
{
	public sealed class ActionRule
	{
        public ActionRuleParam[] RuleParams;
        public string Name;
        public LaunchMonent LaunchTime;
        public LaunchCount LaunchCount;
        public RuleState State;

        public object Invoke()
        {
            foreach (ActionRuleParam param in this.RuleParams)
            {
                if (param.IsSingleParam)
                {
                    param.value = ParamsVault.Instance.GetParamByName(param.Key).value;
                }
            }
            // Values are passed in RuleParams order, so their count and order must match the
            // delegate's parameters; unflagged parameters keep whatever value they already hold.
            return (ActionRulesFuncs.Instance.GetParamByName(Name).value as Delegate).DynamicInvoke(RuleParams.Select(param => param.value).ToArray());
        }
	}
}
