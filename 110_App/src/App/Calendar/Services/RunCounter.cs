using System.ComponentModel.Design;
using App.Controls;

namespace App.Calendar.Services
{
	/// <summary>
	/// Counter that replaces its pattern with a running number; the count starts at 0 and is
	/// advanced before each use, so the first replacement yields 1.
	/// </summary>
	public class RunCounter : Replacer
	{
		private bool started;
        private int count;

        public bool IsStarted
        {
          get
          {
            return this.started;
          }
        }
 
        public int Count
        {
          get
          {
            return this.count;
          }
          set
          {
            this.count = value;
          }
        }

        /// <summary>
        /// Marks the counter as started only after a value has been produced, so IsStarted tells
        /// whether any number was handed out.
        /// </summary>
        public override string GetReplacement()
        {
          this.AdvanceCount();
          string str = this.Count.ToString();
          this.started = true;
          return str;
        }

        protected virtual void AdvanceCount()
        {
          int num = this.Count;
          this.Count = num + 1;
        }

        public RunCounter(string pattern)
          : base(pattern)
        {
          this.Count = 0;
        }
	}
}
