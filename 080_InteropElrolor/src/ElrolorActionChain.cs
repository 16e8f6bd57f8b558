/*
 * Builds an ordered run of actions for one user choice and walks a cursor through it. The
 * constructor first resets every available action to NonExecuted. It then appends the actions
 * named in the chosen action's ActionSysNamesToConnect, in that order, and adds the chosen action
 * last. CurrentActionIndexInChain and CurrentAction mark the step in progress. SetNextAction moves
 * the cursor forward, while GetNextAction and GetPrevAction only look at neighbours and return
 * null past either end.
 */
using System;

namespace Interop.Elrolor
{
    public class ElrolorActionChain : ElrolorActionList
    {
        public ElrolorActionChain(ElrolorActionList avlblActions, ElrolorAction aAction)
        {
            // Setting NonExecuted does not raise ActionStatusChanged, because the Status setter
            // fires only for ActionExecuted.
            avlblActions.RldAсtionStatus();
            bool flag = avlblActions != null && aAction != null && aAction.ActionSysNamesToConnect != null;
            if (flag)
            {
                foreach (string sysName in aAction.ActionSysNamesToConnect)
                {
                    base.Add(avlblActions.GetActionBySystemName(sysName));
                }
            }
            base.Add(aAction);
            // The first item is either the first connected action or, when there are none, the
            // chosen action itself.
            this.CurrentAction = this[0];
            this.UserSelectedAction = aAction;
            this.CurrentActionIndexInChain = 0;
        }

        /// <summary>
        /// Starts with an empty handler, so it can be invoked without a null check.
        /// </summary>
        public event EventHandler ActionChainCompleted = delegate (object d, EventArgs e)
        {
        };

        public ElrolorAction GetNextAction()
        {
            bool flag = this.CurrentActionIndexInChain + 1 < base.Count;
            if (flag)
            {
                return this[this.CurrentActionIndexInChain + 1];
            }
            return null;
        }

        public void SetNextAction()
        {
            // Example with two items: from index 0 the cursor moves to 1 and CurrentAction becomes
            // the chosen action. From index 1 it moves to 2, which is out of range, so
            // CurrentAction stays on the last item.
            bool flag = this.CurrentActionIndexInChain < base.Count && base.Count > 1;
            if (flag)
            {
                int num = this.CurrentActionIndexInChain;
                this.CurrentActionIndexInChain = num + 1;
                bool flag2 = this.CurrentActionIndexInChain < base.Count;
                if (flag2)
                {
                    this.CurrentAction = this[this.CurrentActionIndexInChain];
                }
            }
            else
            {
                // With a single item, or when the index is already past the end, only the counter
                // advances and CurrentAction is left unchanged.
                int num = this.CurrentActionIndexInChain;
                this.CurrentActionIndexInChain = num + 1;
            }
        }

        public ElrolorAction GetPrevAction()
        {
            bool flag = this.CurrentActionIndexInChain - 1 >= 0 && this.CurrentActionIndexInChain - 1 < base.Count;
            if (flag)
            {
                return this[this.CurrentActionIndexInChain - 1];
            }
            return null;
        }

        public string[] GetCurActionParams(ElrolorActionParams vault)
        {
            return vault.GetParamsDataByNames(this.CurrentAction.ScriptParamsNames);
        }

        public int CurrentActionIndexInChain;
        public ElrolorAction UserSelectedAction;
        public ElrolorAction CurrentAction;
    }
}
