/*
 * Orders the actions that make up one user request: prerequisite actions first and the chosen
 * action last, with an index that steps through them.
 */
using System;
using System.Linq;
using System.Xml.Serialization;

namespace Interop.Elrolor
{
    public class ElrolorActionChain : ElrolorActionList
    {
        public int CurrentActionIndexInChain;
        public ElrolorAction UserSelectedAction;
        public ElrolorAction CurrentAction;
        public event EventHandler ActionChainCompleted = delegate { };
        /// <summary>
        /// First resets every available action to NonExecuted. Then it adds each connected action
        /// in listed order, adding null for any unknown name, and adds the chosen action last, so
        /// this[0] always exists. Example: a chosen action A that connects "login" gives the list
        /// [login, A], with CurrentAction login and UserSelectedAction A.
        /// </summary>
        public ElrolorActionChain(ElrolorActionList avlblActions, ElrolorAction aAction)
        {
            avlblActions?.RldAсtionStatus();
            if (avlblActions != null && aAction != null)
            {
                if (aAction.ActionSysNamesToConnect != null)
                {
                    foreach (string s in aAction.ActionSysNamesToConnect)
                    {
                        Add(avlblActions.GetActionBySystemName(s));
                    }
                }
            }
            Add(aAction);
            CurrentAction = this[0];
            UserSelectedAction = aAction;
            CurrentActionIndexInChain = 0;

        }
        public ElrolorAction GetNextAction()
        {
            if (CurrentActionIndexInChain + 1 < Count)
            {
                return this[CurrentActionIndexInChain + 1];
            }
            return null;
        }

        /// <summary>
        /// With three actions, the index moves 0→1→2 and CurrentAction follows it. The next call
        /// sets the index to 3 but leaves CurrentAction on the last action, and later calls keep
        /// raising the index. With one action, only the index moves.
        /// </summary>
        public void SetNextAction()
        {
            if (CurrentActionIndexInChain < Count && Count > 1)
            {
                CurrentActionIndexInChain++;
                if (CurrentActionIndexInChain < Count) CurrentAction = this[CurrentActionIndexInChain];
            }
            else
            {
                CurrentActionIndexInChain++;
            }
        }

        /// <summary>
        /// Returns null at the start and also once the index has run past Count through repeated
        /// SetNextAction calls.
        /// </summary>
        public ElrolorAction GetPrevAction()
        {
            if (CurrentActionIndexInChain > 0 && CurrentActionIndexInChain <= this.Count)
            {
                return this[CurrentActionIndexInChain - 1];
            }
            return null;
        }

        public string[] GetCurActionParams(ElrolorActionParams vault)
        {
            return vault.GetParamsDataByNames(CurrentAction.ScriptParamsNames);
        }

    }
}
