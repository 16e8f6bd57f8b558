/*
 * Extends RuleSet with a State value that records whether the set was marked left, marked right or
 * resolved, and turns that state into display text. The static SetRight, SetLeft, ResolveLeft and
 * ResolveRight methods match StateHandler, so a caller can pass one of them as the action to run
 * on a set. Each static method forwards to a virtual instance method that subclasses may override.
 * Resolving first sets State to Resolved and then resolves every candidate through RuleSet.
 */
using DB = GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using System.Globalization; //for (number format - floatingpoint number (cultureinfo) format stuff)

using System.Windows.Forms;

using Core = GARTARO.FileStore.Forms.Interfaces;
using ICSharpCode.SharpZipLib.Zip;

namespace App.Adapters2
{
    public class StatefulRuleSet : App.Forms3.RuleSet
    {
        public delegate void StateHandler(StatefulRuleSet item);

        /// <summary>
        /// Starts as None, so RightText returns the fixed string until the state changes.
        /// </summary>
        public App.Access.ItemKind State = App.Access.ItemKind.None;

        public StatefulRuleSet(object key, object left, object right, App.Access.IControlHost[] hosts) : base(key, left, right, hosts)
        {
        }

        /// <summary>
        /// The base copy constructor gives the copy new candidates over the same hosts; the state
        /// is carried over here.
        /// </summary>
        public StatefulRuleSet(StatefulRuleSet other) : base((App.Forms3.RuleSet)other)
        {
            this.State = other.State;
        }

        /// <summary>
        /// No hosts are given, so the set starts without candidates.
        /// </summary>
        public StatefulRuleSet(object key, object left, object right) : base(key, left, right)
        {
        }

        public static void SetRight(StatefulRuleSet item)
        {
            item.SetRightState();
        }

        public static void SetLeft(StatefulRuleSet item)
        {
            item.SetLeftState();
        }

        public static void ResolveLeft(StatefulRuleSet item)
        {
            item.ResolveLeftState();
        }

        public static void ResolveRight(StatefulRuleSet item)
        {
            item.ResolveRightState();
        }

        public virtual void SetRightState()
        {
            this.State = App.Access.ItemKind.Right;
        }

        public virtual void SetLeftState()
        {
            this.State = App.Access.ItemKind.Left;
        }

        public virtual void ResolveLeftState()
        {
            this.State = App.Access.ItemKind.Resolved;
            // State changes before the candidates are written, so an override of ResolveAllLeft
            // already sees Resolved.
            this.ResolveAllLeft();
        }

        public virtual void ResolveRightState()
        {
            this.State = App.Access.ItemKind.Resolved;
            this.ResolveAllRight();
        }

        public virtual string KeyText()
        {
            // With the base FormatKey, which calls ToString, a null key object throws
            // NullReferenceException.
            return this.FormatKey(this.KeyObject);
        }

        public virtual string RightText()
        {
            // The right object is formatted only for states other than Excluded, None and Right,
            // such as Left or Resolved.
            if (((this.State != App.Access.ItemKind.Excluded) && (this.State != App.Access.ItemKind.None)) && (this.State != App.Access.ItemKind.Right))
            {
                return this.FormatKey(this.RightObject);
            }
            return App.Resources.StringTable.GetString23481();
        }

        /// <summary>
        /// Left, Right, Resolved and None each map to their own string; any other state, Excluded
        /// included, falls through to the last string.
        /// </summary>
        public string StateText()
        {
            App.Access.ItemKind state = this.State;
            if (state == App.Access.ItemKind.Left)
            {
                return App.Resources.StringTable.LeftStateText();
            }
            if (state == App.Access.ItemKind.Right)
            {
                return App.Resources.StringTable.GetString23482();
            }
            if (state == App.Access.ItemKind.Resolved)
            {
                return App.Resources.StringTable.GetString23483();
            }
            if (state == App.Access.ItemKind.None)
            {
                return App.Resources.StringTable.GetString23484();
            }
            return App.Resources.StringTable.GetString23485();
        }
    }
}
