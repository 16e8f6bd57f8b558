/*
 * Orders the actions to run for one user choice and keeps a cursor over them. The constructor adds
 * each connected action in the order its system name is listed, then the chosen action last. The
 * cursor starts at index 0 and only SetNextAction moves it, while GetNextAction and GetPrevAction
 * just look at a neighbour.
 */
using System;

namespace Interop.Arbitr
{
	public sealed class ActionChain : ActionList
	{
        public int CurrentActionIndexInChain;
        public Action UserSecelctedAction;
        public Action CurrentAction;
        public event EventHandler LastActionInChainComplete = delegate { };

        public ActionChain(ActionList avlblActions, Action aAction)
        {
            // Resets every available action to NonExecuted so that steps already run in an earlier
            // chain execute their scripts again.
            avlblActions.RldAсtionStatus();
            if (avlblActions != null && aAction != null && aAction.ActionSysNamesToConnect != null)
            {
                foreach (var name in aAction.ActionSysNamesToConnect)
                {
                    // A name with no match adds null, because GetActionBySystemName returns null
                    // in that case.
                    this.Add(avlblActions.GetActionBySystemName(name));
                }
            }
            this.Add(aAction);
            CurrentAction = base[0];
            UserSecelctedAction = aAction;
            CurrentActionIndexInChain = 0;
        }

        public Action GetNextAction()
        {
            // Example: names {"A","B"} plus the chosen S give [A,B,S] with Count 3; from index 1
            // this returns S, and from index 2 it returns null.
            if (CurrentActionIndexInChain + 1 < Count)
            {
                return base[CurrentActionIndexInChain + 1];
            }

            return null;
        }
        public bool IsLastActionInChain()
        {
            if (CurrentActionIndexInChain == Count - 1)
            {
                return true;
            }

            return false;
        }
        public void RaiseChainComplete() => LastActionInChainComplete(null, null);
        public void SetNextAction()
        {
            if (!IsLastActionInChain())
            {
                CurrentActionIndexInChain++;
                CurrentAction = base[CurrentActionIndexInChain];
            }
        }

        public Action GetPrevAction()
        {
            if (CurrentActionIndexInChain - 1 != -1)
            {
                return base[CurrentActionIndexInChain - 1];
            }

            return null;
        }
    }
}
