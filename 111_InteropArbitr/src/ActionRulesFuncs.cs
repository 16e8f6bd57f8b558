/*
 * A registry of the check functions that rules can name, kept as one shared NamedParamList. Most
 * checks run an embedded script in the page and return its result. CheckLoadsCount instead counts
 * its calls in ParamsVault, and CheckUrl compares two strings for equality.
 */
using System;
using System.Reflection;
using System.Windows.Forms;

namespace Interop.Arbitr
{
	public class ActionRulesFuncs : NamedParamList
	{
        private static ActionRulesFuncs i;

        /// <summary>
        /// The first access builds the instance, and its constructor stores itself in i, so later
        /// accesses return that same registry.
        /// </summary>
        public static ActionRulesFuncs Instance { get => i == null ? new ActionRulesFuncs() : i; }

        private ActionRulesFuncs()
        {
            ActionRulesFuncs.i = this;
            Add(new NamedParam("CheckExistID", (Func<WebBrowser, string, object>)
                ((brwsr, elId) => Utils.Instance.ExecScriptInPage(brwsr.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("Interop.Arbitr"), "CheckExistID.js"), "check", new object[] { elId }))));
            Add(new NamedParam("CheckExistElByClass", (Func<WebBrowser, string, object>)
                ((brwsr, elclass) => Utils.Instance.ExecScriptInPage(brwsr.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("Interop.Arbitr"), "CheckExistClass.js"), "check", new object[] { elclass }))));
            Add(new NamedParam("CheckLoadsCount", (Func<string, string, bool>)
                ((countShoud, sender) => LoadCountCheck(countShoud, sender))));
            Add(new NamedParam("CheckHtmlInAtrByClassName", (Func<WebBrowser, string, string, object>)
                ((brwsr, classname, innerHTML) => CheckHtmlInAtrByClassName(brwsr, classname, innerHTML))));
            Add(new NamedParam("CheckUrl", (Func<string, string, object>)
                ((target, formatedStr) => string.Equals(target, formatedStr))));
        }

        public static object CheckHtmlInAtrByClassName(WebBrowser brsr, string className, string innerHTML)
        {
            // A null script result becomes false.
            return Utils.Instance.ExecScriptInPage(brsr.Document, Utils.Instance.LoadFileFromAssmblyByFName(Assembly.Load("Interop.Arbitr"), "CheckHtmlInAtrByClassName.js"), "checkHTML", new object[] { className, innerHTML }) ?? false;
        }

        static public bool LoadCountCheck(string countShoud, string sender)
        {
            // Counts calls under a key built from sender and fixed names, and returns true once
            // the count equals countShoud.
            var key = Utils.Instance.GetFuncParamName(sender, "CheckLoadsCount", "LoadCount");

            int count = 0;

            if (ParamsVault.Instance.CheckExistParam(key))
            {
                count = (int)ParamsVault.Instance.GetParamValueByName(key);
            }
            else
            {
                // On the first call this stores 1 while count is still 0, so the increment below
                // makes this call count as 1.
                ParamsVault.Instance.AddData(key, 1);
            }
            count++;
            // Example with countShoud "2": the first call stores 1 and returns false; the second
            // reads 1, counts 2 and returns true without storing, so the stored value stays 1 and
            // later calls also return true.
            if (Convert.ToInt32(countShoud) == count)
            {
                return true;
            }
            ParamsVault.Instance.GetParamByName(key).value = count;
            return false;
        }
    }
}
