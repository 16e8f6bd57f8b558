/*
 * Base item collection that holds key, left and right selector objects and a list of Candidate
 * objects, one per control host. Each candidate is built with this set as its owner, so it reads
 * and writes through these selectors. IsResolved runs TryResolve on every candidate, and
 * ResolveAllRight and ResolveAllLeft apply the matching per-candidate method to each one. The copy
 * constructor shares the hosts but makes new candidates owned by the copy.
 */
using System.Collections.Generic;

using DB=GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using System.Collections;
using System.Globalization;	//for (number format - floatingpoint number (cultureinfo) format stuff)

using System.Windows.Forms;

using Core=GARTARO.FileStore.Forms.Interfaces;
using ICSharpCode.SharpZipLib.Zip;

namespace App.Forms3
{
    public class RuleSet : App.Access.IItemCollection
    {
        protected object KeyObject;

        protected object LeftObject;

        protected object RightObject;

        /// <summary>
        /// Returns true when every candidate's host gives equal strings for the two selectors,
        /// where null equals only null. An empty sequence returns true, and a non-Candidate item
        /// throws on the cast.
        /// </summary>
        public static bool AllMatch(object first, object second, System.Collections.IEnumerable candidates)
        {
            foreach (App.Access.Candidate candidate in candidates)
            {
                string firstValue = candidate.Item().ReadValue(first);
                string secondValue = candidate.Item().ReadValue(second);
                if (firstValue != secondValue)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// GetItems returns this list itself, so a caller that adds or removes items changes this
        /// set.
        /// </summary>
        protected System.Collections.ArrayList CandidateList = new System.Collections.ArrayList();

        /// <summary>
        /// Starts with no candidates; CommittingRuleSet, for example, fills CandidateList itself.
        /// </summary>
        public RuleSet(object key, object left, object right)
        {
            this.KeyObject = key;
            this.LeftObject = left;
            this.RightObject = right;
        }

        public RuleSet(object key, object left, object right, App.Access.IControlHost[] hosts)
        {
            this.KeyObject = key;
            this.LeftObject = left;
            this.RightObject = right;
            foreach (App.Access.IControlHost host in hosts)
            {
                this.CandidateList.Add(new App.Access.Candidate(this, host));
            }
        }

        public RuleSet(RuleSet other)
        {
            this.KeyObject = other.KeyObject;
            this.LeftObject = other.LeftObject;
            this.RightObject = other.RightObject;
            foreach (App.Access.Candidate candidate in other.CandidateList)
            {
                // Each new candidate is owned by this copy and reads through its selectors, while
                // the hosts stay shared with the other set.
                this.CandidateList.Add(new App.Access.Candidate(this, candidate.Item()));
            }
        }

        public System.Collections.IList GetItems()
        {
            return this.CandidateList;
        }

        public object Key()
        {
            return this.KeyObject;
        }

        public object Left()
        {
            return this.LeftObject;
        }

        public object Right()
        {
            return this.RightObject;
        }

        /// <summary>
        /// TryResolve writes right values as it goes, so this check also changes the hosts. The
        /// loop continues after a false, so every candidate gets its attempt.
        /// </summary>
        public bool IsResolved()
        {
            bool resolved = true;
            foreach (object candidate in this.CandidateList)
            {
                if (!((App.Access.Candidate) candidate).TryResolve())
                {
                    resolved = false;
                }
            }
            return resolved;
        }

        public virtual void ResolveAllRight()
        {
            foreach (object candidate in this.CandidateList)
            {
                ((App.Access.Candidate) candidate).ResolveAsRight();
            }
        }

        public virtual void ResolveAllLeft()
        {
            foreach (object candidate in this.CandidateList)
            {
                ((App.Access.Candidate) candidate).ResolveAsLeft();
            }
        }

        public virtual string FormatKey(object value)
        {
            // ToString throws on null; the method is virtual so subclasses can format values
            // differently.
            return value.ToString();
        }
    }
}
