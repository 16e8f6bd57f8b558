/*
 * Orders the actions to run for one user choice: the connected actions in their configured order,
 * then the chosen action last. A cursor index and CurrentAction walk through this list, and the
 * current action's parameter values can be read from the vault.
 */
using System;

namespace Interop.Elrolor
{
    public class ActionChain : ActionList
    {
        public int CurrentActionIndexInChain;
        public Action UserSecelctedAction;
        public Action CurrentAction;
        public event EventHandler ActionChainCompleted = delegate { };

        public ActionChain(ActionList avlblActions, Action aAction)
        {
            // Resets every available action to NonExecuted before the chain is built.
            avlblActions.RldAсtionStatus();
            if (avlblActions != null && aAction != null)
            {

                if (aAction.ActionSysNamesToConnect != null)
                {
                    foreach (var item in aAction.ActionSysNamesToConnect)
                    {
                        Add(avlblActions.GetActionBySystemName(item));
                    }
                }
            }

            Add(aAction);

           
            // Execution starts from the first connected action, or from the chosen action when it
            // has none.
            CurrentAction = this[0];
            UserSecelctedAction = aAction;
            CurrentActionIndexInChain = 0;
        }

       
        public Action GetNextAction()
        {
            if (CurrentActionIndexInChain  + 1 < Count)
                return this[CurrentActionIndexInChain+1];
                      

            return null;

        }

        /// <summary>
        /// CurrentAction moves only while the index stays in range. For a chain of three, the index
        /// goes 0→1→2→3 and CurrentAction stays on the last action, where GetNextAction returns
        /// null. A single-action chain only moves the index to 1.
        /// </summary>
        public void SetNextAction()
        {
            if (CurrentActionIndexInChain < Count && Count>1)
            {
                CurrentActionIndexInChain++;
                if (CurrentActionIndexInChain < Count)
                    CurrentAction = this[CurrentActionIndexInChain];
            }
            else
            {
                CurrentActionIndexInChain++;
            } 
           
        }
        public Action GetPrevAction()
        {
            if (CurrentActionIndexInChain > 0 && CurrentActionIndexInChain - 1 < Count)
            {
                    return this[CurrentActionIndexInChain - 1];

            }
                      

            return null;
        }

        /// <summary>
        /// Values come back in the same order as the current action's ScriptParamsNames, with ""
        /// for missing ones.
        /// </summary>
        public string[] GetCurActionParams( ActionParams vault)
        {
            return vault.GetParamsDataByNames(CurrentAction.ScriptParamsNames);
            
        }
    }
}
