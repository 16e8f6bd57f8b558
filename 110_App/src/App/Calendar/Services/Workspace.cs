/*
 * Replacer list that registers four date-based replacers and two counter pairs, eight replacers in
 * all, in a fixed order in the constructor. The constructor then sets the current date through the
 * overriding SetDate, so LastUpdated holds the creation time before any other call. Replace swaps
 * a StringTable string in for null or empty input and then defers to ReplacerList.
 */
using System;
using App.Resources;
using App.Formats;
using App.Lists;
using App.Controls;

namespace App.Calendar.Services
{
  public class Workspace : ReplacerList
  {
    public const string Marker = "%NN%";
    public YearReplacer pageOne = new YearReplacer();
    public ShortYearReplacer pageTwo = new ShortYearReplacer();
    public CyrillicReplacer pageThree = new CyrillicReplacer();
    public AltCyrillicReplacer pageFour = new AltCyrillicReplacer();
    public CounterPair primaryPair = new CounterPair(StringTable.aaW(), StringTable.aaY());
    public CounterPair secondaryPair = new CounterPair(StringTable.GetString23519(), StringTable.GetString23520());
    private DateTime lastUpdated;

    public Workspace()
    {
      // Each CounterPair contributes both of its counters, with first placed before second.
      this.replacers = new IDateSink[8]
      {
        this.pageOne,
        this.pageTwo,
        this.pageThree,
        this.pageFour,
        this.primaryPair.first,
        this.primaryPair.second,
        this.secondaryPair.first,
        this.secondaryPair.second
      };
      this.SetDate(DateTime.Now);
    }

    public override bool Replace(ref string text)
    {
        if (string.IsNullOrEmpty(text))
        {
            text = StringTable.GetString23519();
        }
        
        return base.Replace(ref text);
    }

    public override void SetDate(DateTime date)
    {
      this.lastUpdated = date;
      base.SetDate(date);
    }

    public DateTime LastUpdated
    {
      get
      {
        return this.lastUpdated;
      }
    }
  }
}
