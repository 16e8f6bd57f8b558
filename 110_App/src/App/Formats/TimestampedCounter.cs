/*
 * Running counter that keeps two dates for subclasses. The stamp of the last count is read through
 * a DateTime IsStarted that hides the base bool. SetDate stores a base date without calling the
 * base.
 */
using System;
using System.ComponentModel.Design;
using App.Calendar.Services;

namespace App.Formats
{
	public class TimestampedCounter : RunCounter
	{
		private DateTime lastStamp;
		protected DateTime baseStamp;
 
        public new DateTime IsStarted
        {
          get
          {
            return this.lastStamp;
          }
        }

        public DateTime LastStamp
        {
          set
          {
            this.lastStamp = value;
          }
        }

        public override void SetDate(DateTime date)
        {
          this.baseStamp = date;
        }

        public TimestampedCounter(string pattern)
          : base(pattern)
        {
        }
	}
}
