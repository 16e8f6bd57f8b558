/*
 * Pairs a plain running counter with a year-rollover counter and moves their values to and from an
 * ICounterSource.
 */
using System;
using System.Linq;
using App.Calendar.Services;
using App.Items;

namespace App.Lists
{
  public class CounterPair
  {
    public RunCounter first;
    public YearRolloverCounter second;

    public CounterPair(string firstPattern, string secondPattern)
    {
      this.first = new RunCounter(firstPattern);
      this.second = new YearRolloverCounter(secondPattern);
    }

    public bool AnyStarted
    {
      get
      {
        // The casts select RunCounter's bool IsStarted, which TimestampedCounter hides with a
        // DateTime property.
        if (!this.first.IsStarted)
          return ((RunCounter)this.second).IsStarted;
        return true;
      }
    }

    public void Apply(ICounterSource source)
    {
      this.first.Count = source.GetCount();
      this.second.Count = source.Height;
      this.second.LastStamp = source.Timestamp;
    }

    /// <summary>
    /// Writes back only the counters that have produced a replacement. The second counter's stamp
    /// comes from the argument, not from LastStamp.
    /// </summary>
    public void ApplyWithStamp(ICounterSource target, DateTime stamp)
    {
      if (this.first.IsStarted)
        target.SetWidth(this.first.Count);
      if (!((RunCounter)this.second).IsStarted)
        return;
      target.SetHeight(this.second.Count);
      target.SetTimestamp(stamp);
    }
  }
}
