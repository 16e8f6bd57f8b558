/*
 * Builds a working copy of a StatefulRuleSet whose candidates act on BufferedControlHost wrappers
 * around the source's hosts. SetRightState copies the state back to the source set and calls
 * Commit on each wrapper.
 */
using DB=GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using System.Globalization;	//for (number format - floatingpoint number (cultureinfo) format stuff)

using System.Windows.Forms;

using Core=GARTARO.FileStore.Forms.Interfaces;
using ICSharpCode.SharpZipLib.Zip;

namespace App.Commit
{
    public class CommittingRuleSet : App.Adapters2.StatefulRuleSet
    {

        private App.Adapters2.StatefulRuleSet Original;

        /// <summary>
        /// Takes the source's selectors but not its candidates; each candidate is rebuilt with this
        /// set as owner, over a wrapper made from the source host and the right selector.
        /// </summary>
        public CommittingRuleSet(App.Adapters2.StatefulRuleSet source) : base(source.Key(), source.Left(), source.Right())
        {
            this.Original = source;
            this.State = this.Original.State;
            foreach (object item in this.Original.GetItems())
            {
                App.Forms3.BufferedControlHost host = new App.Forms3.BufferedControlHost(((App.Access.Candidate)item).Item(), this.Right());
                this.CandidateList.Add(new App.Access.Candidate(this, host));
            }
        }

        /// <summary>
        /// This method hides the base version rather than overriding it. A call through a
        /// StatefulRuleSet reference, such as the static SetRight, runs the base method, which only
        /// sets State to Right. This version copies State to the original and then commits each
        /// host, leaving State itself unchanged.
        /// </summary>
        public new void SetRightState()
        {
            this.Original.State = this.State;
            foreach (object item in this.GetItems())
            {
                ((App.Forms3.BufferedControlHost)((App.Access.Candidate)item).Item()).Commit();
            }
        }
    }
}
