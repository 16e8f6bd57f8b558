/*
 * Keeps an undo stack of property changes. The single, lazily created History holds a stack of
 * revisions, each an ArrayList of HistoryItem records holding the object, property name, old value
 * and new value. Setters call AddHistoryItem, and BeginRevision opens a new revision. Rollback
 * undoes the newest non-empty revision by setting each recorded property back to its old value
 * through reflection.
 */
using System.Collections.Generic;
using System.Collections;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
    public class History
    {
        static History _Instance;
        private History()
        {

        }
        public static History Instance
        {
            get
            {
                if (_Instance == null)
                    _Instance = new History();
                return _Instance;
            }
        }
        private Stack _history = new Stack();

        /// <summary>
        /// Set during Rollback so the setters it triggers do not add items to the stack being
        /// undone.
        /// </summary>
        private bool _BeginRollback=false;
        public void AddHistoryItem(object obj, string property, object prev, object curr)
        {
            if (_BeginRollback)
                return;
            // If no revision is open, the first change opens one.
            if (_history.Count == 0)
            {
                BeginRevision();
            }
            (_history.Peek() as ArrayList).Add(new HistoryItem(obj, property, prev, curr));
        }

        /// <summary>
        /// Pushes a new empty revision only if the top one is not already empty, so repeated calls
        /// with no changes between them leave a single empty revision.
        /// </summary>
        public void BeginRevision()
        {
            if (_history.Count != 0)
            {
                if ((_history.Peek() as ArrayList).Count == 0)
                    return;
            }
            _history.Push(new ArrayList());
        }

        public void Rollback()
        {
            if (_history.Count == 0)
                return;
            // Empty revisions have nothing to undo, so they are popped until a non-empty one is
            // found or the stack is empty.
            while ((_history.Peek() as ArrayList).Count == 0)
            {
                _history.Pop();
                if (_history.Count == 0)
                    return;
            }
            if (_history.Count != 0)
            {
                _BeginRollback = true;
                IList hitems = _history.Pop() as IList;
                // Items are undone newest first, so a property changed twice in one revision ends
                // at its earliest value: X set 0→5 and then 5→9 is restored to 5 and then to 0.
                for (int i = hitems.Count - 1; i >= 0; i--)
                {
                    (hitems[i] as HistoryItem).RollBack();
                }
            }
            
            _BeginRollback = false;
        }
    }

    public class HistoryItem
    {
        private object _Object;

        private string _Property;

        private object _Prev;

        private object _Curr;

        public HistoryItem(object obj, string property, object prev, object curr)
        {
            _Object = obj;
            _Property = property;
            _Prev = prev;
            _Curr = curr;
        }

        /// <summary>
        /// Finds the property by name on the runtime type and sets the recorded old value through
        /// its public setter, so that property's own change handling runs.
        /// </summary>
        public void RollBack()
        {
            System.Reflection.PropertyInfo pinfo = _Object.GetType().GetProperty(_Property);
            
            pinfo.SetValue(_Object, _Prev, null);
        }
    }
}
