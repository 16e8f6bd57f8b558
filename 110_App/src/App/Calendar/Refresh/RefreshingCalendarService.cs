using System;
using App.Calendar.Services;
using App.Calendar2;

namespace App.Calendar.Refresh
{
  /// <summary>
  /// Контроллер календаря с собственными хранилищами календарей и даты обновления
  /// </summary>
  public
  class RefreshingCalendarService :
    CalendarService, CalendarYear.IRefreshableCalendarService, CalendarYear.ICalendarService
  {
    private CalendarYear.ICalendarCache calendarCache;
    private CalendarYear.ICalendarReader calendarReader;

    public RefreshingCalendarService(
        CalendarYear.ICalendarCache calendarDate,
        CalendarYear.ICalendarReader calendarGetter)
    {
      calendarCache = calendarDate;
      calendarReader = calendarGetter;
    }

    /// <summary>
    /// Загрузка календарей из хранилища
    /// </summary>
    public
    void
    Refresh()
    {
      // Load clears the current set, so a refresh from storage drops anything downloaded since the
      // last write.
      Load(calendarReader.ReadAll());
    }

    /// <summary>
    /// Обновление календарей с сервера через собственные хранилища
    /// </summary>
    public
    string
    GetReport(
        gartaro.datamart.Client sqlclient,
        DateTime? now,
        int allowableDaysNum = 24)
    {
      return BuildReport(sqlclient, calendarReader, calendarCache, now, allowableDaysNum);
    }
  }
}
