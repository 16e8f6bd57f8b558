/*
 * A list of actions with lookups by display name and by system name. Each lookup returns the first
 * match, or null when none matches. The list also lists the visible display names and resets every
 * status.
 */
using System.Collections.Generic;
using System.Linq;

namespace Interop.Elrolor
{
	public class ElrolorActionList : List<ElrolorAction>
	{
		public ElrolorAction GetActionByReadbleName(string name)
		{
			bool flag = this.Any((ElrolorAction d) => d.ReadbleName == name);
			if (flag)
			{
				return this.First((ElrolorAction a) => a.ReadbleName == name);
			}
			return null;
		}

		public ElrolorAction GetActionBySystemName(string name)
		{
			bool flag = this.Any((ElrolorAction d) => d.SystemName == name);
			if (flag)
			{
				return this.First((ElrolorAction d) => d.SystemName == name);
			}
			return null;
		}

		public string[] GetReadbleNames()
		{
			// Only actions marked VisibleAction contribute names, in list order.
			return (from d in this
					where d.VisibleAction
					select d.ReadbleName).ToArray<string>();
		}

		/// <summary>
		/// Goes through the Status setter, so NonExecuted raises no ActionStatusChanged.
		/// </summary>
		public void RldAсtionStatus()
		{
			foreach (ElrolorAction elrolorAction in this)
			{
				elrolorAction.Status = ElrolorActionStatus.NonExecuted;
			}
		}
	}
}
