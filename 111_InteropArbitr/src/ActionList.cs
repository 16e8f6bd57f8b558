/*
 * A list of actions filled from the XML configuration. Lookups by readable or system name return
 * the first match, or null when nothing matches. GetReadbleNames lists the readable names of
 * visible actions only, and RldAсtionStatus resets every status.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Arbitr
{
    public class ActionList : List<Action>
    {
        public Action GetActionByReadbleName(string name)
        {
            if (this.Any(s => s.ReadbleName == name))
            {
                return this.First(s => s.ReadbleName == name);
            }

            return null;
        }
        public Action GetActionBySystemName(string name)
        {
            if (this.Any(s => s.SystemName == name))
            {
                return this.First(s => s.SystemName == name);
            }

            return null;
        }

        public string[] GetReadbleNames()
        {
            return this.Where(s => s.VisibleAction).Select(s => s.ReadbleName).ToArray();
        }

        public void RldAсtionStatus()
        {
            var list = this;
            foreach (var action in list)
            {
                // Each assignment goes through the Status setter, so it raises that action's
                // ActionStatusChanged.
                action.Status = ActionStatus.NonExecuted;
            }
        }
    }
}
