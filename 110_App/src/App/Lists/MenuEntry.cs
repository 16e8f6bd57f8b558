/*
 * Describes menu entries and runs scripted actions tied to them. MenuEntry holds an entry's keys,
 * flags and a handler whose change raises an event. MenuEntryList looks entries up and resets
 * their handlers, and NavigationHistory steps through an entry's dependencies followed by the
 * entry itself. ActionRegistry resolves a named delegate in the shared ScriptRegistry and calls it
 * with argument values, some read from SessionValues by name. ScriptRegistry registers those
 * delegates, and its CheckCounter keeps per-key counters in SessionValues.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using App.Efrsb.Messages;
using App.Resources;

namespace App.Lists
{
    public sealed class MenuEntry
    {
        public string entryName;
        public string entryKey;
        public string entryTitle;
        public bool isEnabled;
        public string[] dependencyKeys;
        public string[] requiredKeys;
        StatusCode handler;
        public string entryGroup;
        public string entryLabel;
        public bool isChecked;
        public string[] entryTags;
        public int entryOrder;
        public ActionRegistry[] entryCalls;
        public StatusCode GetHandler()
        {
            return handler;
        }

        /// <summary>
        /// Raises changed on every call, even when the value does not change.
        /// </summary>
        public void SetHandler(StatusCode aa)
        {
            handler = aa;
            changed(null, null);
        }

        /// <summary>
        /// Adds a subscriber without locking. It combines against a snapshot of the field and
        /// retries when Interlocked.CompareExchange shows another thread replaced the field in
        /// between.
        /// </summary>
        public void AddChanged(EventHandler aa)
        {
            EventHandler ab = this.changed;
            EventHandler ac;
            do
            {
                ac = ab;
                EventHandler ad = (EventHandler)Delegate.Combine(ac, aa);
                ab = Interlocked.CompareExchange(ref this.changed, ad, ac);
            } while (ab != ac);
        }

        /// <summary>
        /// Uses the same retry loop as AddChanged but removes the handler; removing a handler that
        /// was never added leaves the list as it was.
        /// </summary>
        public void RemoveChanged(EventHandler aa)
        {
            EventHandler ab = this.changed;
            EventHandler ac;
            do
            {
                ac = ab;
                EventHandler ad = (EventHandler)Delegate.Remove(ac, aa);
                ab = Interlocked.CompareExchange(ref this.changed, ad, ac);
            } while (ab != ac);
        }

        /// <summary>
        /// Starts as a private empty delegate that callers cannot remove, so changed is never null
        /// when raised.
        /// </summary>
        EventHandler changed = delegate(object sender, EventArgs args)
        {
        };

        /// <summary>
        /// Private, so only code inside MenuEntry, or reflection, can create instances.
        /// </summary>
        MenuEntry() { }

        /// <summary>
        /// True when SessionValues holds at least one of requiredKeys with a non-null value; false
        /// when none is found.
        /// </summary>
        public bool HasRequiredEntries()
        {
            return SessionValues.CreateSession().FindAll(requiredKeys).Any(aa => aa.Value != null);
        }
    }
}

namespace App.Efrsb.Messages
{
    using App.Lists;

    /// <summary>
    /// Ordered list of an entry's dependencies followed by the entry, with a cursor kept in
    /// position.
    /// </summary>
    public sealed class NavigationHistory : MenuEntryList
    {
        public int position;
        public MenuEntry current;
        public MenuEntry currentEntry;
        /// <summary>
        /// Subscribes without locking, using the same compare-and-retry loop as
        /// MenuEntry.AddChanged.
        /// </summary>
        public void AddNavigated(EventHandler aa)
        {
            EventHandler ab = navigated;
            EventHandler ac;

            do
            {
                ac = ab;
                EventHandler ad = (EventHandler)Delegate.Combine(ac, aa);
                ab = Interlocked.CompareExchange(ref navigated, ad, ac);
            }
            while (ab != ac);
        }

        public void RemoveNavigated(EventHandler aa)
        {
            EventHandler ab = navigated;
            EventHandler ac;

            do
            {
                ac = ab;
                EventHandler ad = (EventHandler)Delegate.Remove(ac, aa);
                ab = Interlocked.CompareExchange(ref navigated, ad, ac);
            }
            while (ab != ac);
        }

        EventHandler navigated =
            delegate(object sender, EventArgs args) { };

        /// <summary>
        /// Resets every handler in aa, then adds each dependency found by name in dependencyKeys
        /// order, and adds ab last; a name with no match adds null. For example, dependencyKeys [x,
        /// y] give [X, Y, ab] with currentEntry X and position 0, while an entry with no
        /// dependencies makes currentEntry ab itself.
        /// </summary>
        public NavigationHistory(MenuEntryList aa, MenuEntry ab)
        {
            aa.ApplyHandlers();

            if (aa != null && ab != null && ab.dependencyKeys != null)
            {
                foreach (string ae in ab.dependencyKeys)
                {
                    Add(aa.FindByName(ae));
                }
            }

            Add(ab);
            currentEntry = this[0];
            current = ab;
            position = 0;
        }

        /// <summary>
        /// Returns the entry after position without moving the cursor, or null at the end.
        /// </summary>
        public MenuEntry CreateDialogModel()
        {
            if (position + 1 < Count)
            {
                return this[position + 1];
            }

            return null;
        }

        public bool IsAtEnd()
        {
            if (position == Count - 1)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Raises navigated and leaves the list and position unchanged.
        /// </summary>
        public void GetTertiaryRules()
        {
            navigated(null, null);
        }

        /// <summary>
        /// Advances one step and updates currentEntry, and does nothing at the last entry. In the
        /// three-entry example, two calls reach position 2, where IsAtEnd is true.
        /// </summary>
        public void MoveForward()
        {
            if (!IsAtEnd())
            {
                position++;
                currentEntry = this[position];
            }
        }

        /// <summary>
        /// Returns the entry before position, or null at position 0.
        /// </summary>
        public MenuEntry GetPrevious()
        {
            if (position - 1 != -1)
            {
                return this[position - 1];
            }

            return null;
        }
    }
}

namespace App.Lists
{
    public class MenuEntryList : List<MenuEntry>
    {
        /// <summary>
        /// Returns the first entry with a matching key, or null; the list is scanned twice.
        /// </summary>
        public MenuEntry FindByKey(string aa)
        {
            if (this.Any(ad => ad.entryKey == aa))
                return this.First(ae => ae.entryKey == aa);

            return null;
        }

        public MenuEntry FindByName(string aa)
        {
            if (this.Any(ad => ad.entryName == aa))
                return this.First(ae => ae.entryName == aa);

            return null;
        }

        /// <summary>
        /// Returns the keys, not the names, of the enabled entries, in list order.
        /// </summary>
        public string[] ToNameArray()
        {
            return this.Where(aa => aa.isEnabled).Select(aa => aa.entryKey).ToArray();
        }

        /// <summary>
        /// Each SetHandler call raises that entry's changed event.
        /// </summary>
        public void ApplyHandlers()
        {
            foreach (var aa in this)
            {
                aa.SetHandler(StatusCode.Default);
            }
        }

        public MenuEntryList() { }
    }

    public sealed class ActionRegistry
    {
        /// <summary>
        /// Argument values are written in place, so reference arguments keep the last session value
        /// after Invoke.
        /// </summary>
        public Argument[] arguments;
        public string methodName;
        public ResultCode returnKind;
        public ModeKind callMode;
        public PhaseCode callState;

        /// <summary>
        /// Fills each reference argument from the session values by name, then invokes the script
        /// delegate, with its own target, using the argument values in order.
        /// </summary>
        public object Invoke()
        {
            foreach (var ac in arguments)
            {
                if (ac.isReference)
                    ac.Value = SessionValues.CreateSession().FindByName(ac.Name).Value;
            }

            // The delegate's parameter count and types must match the argument list, or
            // DynamicInvoke throws.
            return (ScriptRegistry.CreateSession().FindByName(methodName).Value as Delegate).DynamicInvoke(arguments.Select(aa => aa.Value).ToArray());
        }

        public ActionRegistry() { }
    }
}

namespace App.Efrsb.Messages
{
    using App.Lists;

    public sealed class Argument : NamedValue
    {
        public bool isReference;
        public Argument() { }
    }

    /// <summary>
    /// Named delegates that ActionRegistry finds through methodName.
    /// </summary>
    public class ScriptRegistry : NamedValueList
    {
        static ScriptRegistry instance;

        /// <summary>
        /// The constructor stores itself in instance, so the first call creates the registry and
        /// later calls return that same registry.
        /// </summary>
        public static ScriptRegistry CreateSession()
        {
            return instance ?? new ScriptRegistry();
        }

        ScriptRegistry()
        {
            instance =
                this;

            // Five delegates are registered: two run script resources with one argument, one
            // counts calls, one runs the entry script with two arguments, and one compares two
            // strings and returns a boxed bool.
            Add(
                new NamedValue(
                    StringTable.RunScriptKey(),
                    new Func<WebBrowser, string, object>(
                        delegate(WebBrowser browser, string argument)
                        {
                            return ScriptHelper.Instance().InvokeScript(browser.Document, ScriptHelper.Instance().ReadResourceText(Assembly.Load(StringTable.ScriptAssemblyName()), StringTable.GetString23525()),
                                           StringTable.ScriptFunctionName(), new object[] {argument});
                        })));
            Add(
                new NamedValue(
                    StringTable.RunSecondScriptKey(),
                    new Func<WebBrowser, string, object>(
                        delegate(WebBrowser browser, string argument)
                        {
                            return ScriptHelper.Instance().InvokeScript(browser.Document, ScriptHelper.Instance().ReadResourceText(Assembly.Load(StringTable.ScriptAssemblyName()), StringTable.GetString23526()),
                                           StringTable.ScriptFunctionName(), new object[] {argument});
                        })));
            Add(
                new NamedValue(
                    StringTable.CheckCounterKey(),
                    new Func<string, string, bool>(
                        delegate(string first, string second)
                        {
                            return CheckCounter(first, second);
                        })));
            Add(
                new NamedValue(
                    StringTable.InvokeScriptKey(),
                    new Func<WebBrowser, string, string, object>(
                        delegate(WebBrowser browser, string first, string second)
                        {
                            return InvokeScript(browser, first, second);
                        })));
            Add(
                new NamedValue(
                    StringTable.EqualsKey(),
                    new Func<string, string, object>(
                        delegate(string first, string second)
                        {
                            return first == second;
                        })));
        }

        /// <summary>
        /// Runs the script entry with ab and ac; a null script result becomes false.
        /// </summary>
        public static object InvokeScript(WebBrowser aa, string ab, string ac)
        {
            return ScriptHelper.Instance().InvokeScript(aa.Document, ScriptHelper.Instance().ReadResourceText(Assembly.Load(StringTable.ScriptAssemblyName()), StringTable.ScriptResourceName()), StringTable.ScriptEntryName(), new object[] {ab, ac}) ?? false;
        }

        /// <summary>
        /// Counts calls for a key built from ab and reports whether the count given in aa has been
        /// reached. On first use the stored count is set to 1 while ad starts at 0. With aa "3":
        /// the first call gives 1 and stores 1, the second gives 2 and stores 2, and the third
        /// gives 3 and returns true, leaving 2 stored, so later calls keep returning true. aa must
        /// parse as an integer, or Convert.ToInt32 throws.
        /// </summary>
        public static bool CheckCounter(string aa, string ab)
        {
            string ac = ScriptHelper.Instance().JoinParts(ab, StringTable.CheckCounterKey(), StringTable.CounterSuffix());
            int ad = 0;

            if (SessionValues.CreateSession().ContainsName(ac))
            {
                ad = (int)SessionValues.CreateSession().GetValue(ac);
            }
            else
            {
                SessionValues.CreateSession().Set(ac, 1);
            }
            ad++;

            if (Convert.ToInt32(aa) == ad)
            {
                return true;
            }

            SessionValues.CreateSession().FindByName(ac).Value = ad;

            return false;
        }
    }
}
