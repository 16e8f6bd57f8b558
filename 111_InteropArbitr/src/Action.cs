/*
 * Describes one configured step of a chain: the script it runs, the stored parameters it needs,
 * where to navigate and which rules gate it. Setting Status raises ActionStatusChanged, and
 * CheckParams tells whether every needed parameter already has a value.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.Arbitr
{
	public sealed class Action
	{
        public string SystemName;
        public string ReadbleName;
        public string ProcScriptName;
        public bool VisibleAction;
        public string[] ActionSysNamesToConnect;
        public string[] ScriptParamsNames;
        private ActionStatus status;
        public string UrlForProcess;
        public string CheckUrl;

        public bool WillNavigateAfterProcess;
        public string[] Behavior;
        public int pageLoadCount;
        public ActionRule[] rules;

        public ActionStatus Status
        {
            get => status;
            set
            {
                status = value;
                // Raised on every assignment, even when the value does not change, with a null
                // sender and null arguments.
                ActionStatusChanged(null, null);
            }
        }
        /// <summary>
        /// Starts with an empty handler, so raising the event needs no null check.
        /// </summary>
        public event EventHandler ActionStatusChanged = delegate { };

        private Action()
        {
        }

        public bool CheckParams()
        {
            List<NamedParam> buf = ParamsVault.Instance.GetParamsByNames(ScriptParamsNames);

            return buf.All(b => b.value != null);
        }
    }
}
