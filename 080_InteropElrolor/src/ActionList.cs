/*
 * Holds the configured actions and offers lookup by readable or system name, the visible readable
 * names, and a bulk status reset.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Elrolor
{
    public class ActionList : List<Action>
    {
        public Action GetActionByReadbleName(string name)
        {
            // Returns the first action with an exactly equal name, or null when none has it.
            if (this.Any(x => x.ReadbleName == name))
                return this.First(x => x.ReadbleName == name);
            else
                return null;
        }

        public Action GetActionBySystemName(string name)
        {
            if (this.Any(x => x.SystemName == name))
                return this.First(x => x.SystemName == name);
            else
                return null;
        }

        public string[] GetReadbleNames()
        {
            // Only visible actions are listed, in list order.
            return this.Where(x => x.VisibleAction == true).Select(x => x.ReadbleName).ToArray();
        }

        public void RldAсtionStatus()
        {
            foreach (var item in this)
            {
                // NonExecuted does not trigger ActionStatusChanged.
                item.Status = ActionStatus.NonExecuted;
            }
        }

    }
}
