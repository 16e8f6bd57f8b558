/*
 * Holds one process-wide calendar service backed by file stores in a subfolder of the given
 * directory. Initialize must run before the other static methods, because they call through
 * Instance without checking it.
 */
using System;
using System.IO;
using App.Calendar.Refresh;
using App.Calendar2;
using App.Resources;

namespace App.Items
{
  /// <summary>
  /// Единая точка доступа к рабочим календарям приложения
  /// </summary>
  public
  class CalendarFacade :
    RefreshingCalendarService
  {
    /// <summary>
    /// Both stores use the same folder, so the timestamp file and the calendar files sit side by
    /// side.
    /// </summary>
    public CalendarFacade(string globalDirectory)
      : base(
          new CalendarStorage.FileTimestampStore(globalDirectory),
          new CalendarStorage.FileCalendarReader(globalDirectory))
    {
    }

    public static CalendarYear.IRefreshableCalendarService Instance
    { get; private set; }

    public static
    void
    Initialize(string globalDirectory)
    {
      // Each call replaces Instance, so calendars loaded into the previous instance are dropped.
      Instance = new CalendarFacade(Path.Combine(globalDirectory, StringTable.eah()));
    }

    public static
    void
    RefreshCalendars()
    {
      Instance.Refresh();
    }

    public static
    string
    GetReportFor(
        gartaro.datamart.Client sqlclient,
        DateTime? now = null,
        int allowableDaysNum = 24)
    {
      // Uses the stores wired in by Initialize, so refreshed data is saved to that folder.
      return Instance.GetReport(sqlclient, now, allowableDaysNum);
    }

    public static
    CalendarYear
    FindYearRecord(int year)
    {
      return Instance.FindYear(year);
    }
  }
}
