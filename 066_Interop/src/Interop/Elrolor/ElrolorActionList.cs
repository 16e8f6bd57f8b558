/*
 * Holds the deserialized actions. It looks actions up by readable or system name and returns the
 * first match or null. It also lists the readable names of visible actions and resets the status
 * of every action.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Interop.Elrolor
{
    public class ElrolorActionList : List<ElrolorAction>
    {
        public ElrolorAction GetActionByReadbleName(string name)
        {
            if (this.Any(d => d.ReadbleName == name)) return this.First(d => d.ReadbleName == name);
            return null;
        }

        public ElrolorAction GetActionBySystemName(string name)
        {
            if (this.Any(d => d.SystemName == name)) return this.First(d => d.SystemName == name);
            return null;
        }

        public string[] GetReadbleNames()
        {
            return this.Where(d => d.VisibleAction).Select(d => d.ReadbleName).ToArray();
        }

        /// <summary>
        /// Assigning NonExecuted does not raise ActionStatusChanged, since only ActionExecuted
        /// does.
        /// </summary>
        public void RldAсtionStatus()
        {
            foreach (var element in this)
            {
                element.Status = ElrolorActionStatus.NonExecuted;
            }
        }

    }
}
