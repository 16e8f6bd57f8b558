/*
 * Restarts at 1 when the last stamp's year differs from the year SetDate stored, and otherwise
 * adds one, so 41 becomes 42.
 */
using App.Formats;

namespace App.Items
{
  public class YearRolloverCounter : TimestampedCounter
  {
    public YearRolloverCounter(string pattern)
      : base(pattern)
    {
    }

    protected override void AdvanceCount()
    {
      if (this.IsStarted.Year != this.baseStamp.Year)
      {
        this.Count = 1;
      }
      else
      {
        int num = this.Count;
        this.Count = num + 1;
      }
    }
  }
}
