/*
 * Keeps loaded working calendars both in a list and in an index keyed first by year and then by
 * region code. Load clears both structures through CreateSession and then feeds the new calendars
 * in. FindYear and GetContext consider only calendars whose region code equals one fixed
 * StringTable value. BuildReport fetches newer revisions from the server once enough hours have
 * passed since the stored last-update time, adds them to the existing data without clearing it,
 * writes them through the reader and records the time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using App.Calendar2;
using App.Clients;
using App.Resources;

namespace App.Calendar.Services
{
  /// <summary>
  /// Объектная обертка колекции рабочих календарей субъектов РФ
  /// </summary>
  public
  class CalendarService:
    CalendarYear.ICalendarService
  {
    /// <summary>
    /// Holds calendars in the order they were fed. It is null until the first calendar arrives and
    /// again after CreateSession.
    /// </summary>
    private List<CalendarYear> storedWeekdaysСalendarCollection;
    /// <summary>
    /// Maps year to region code to calendar. If two calendars share a year and a code, the list
    /// keeps both and the index keeps only the later one.
    /// </summary>
    private Dictionary<int, Dictionary<string, CalendarYear>> storedWeekdaysСalendarCollectionIndex;

    /// <summary>
    /// Бизнес - логика формирования объектов календаря
    /// </summary>
    /// <param name="calendars">Массив рабочих календарей</param>
    public
    void
    Load(IEnumerable<gartaro.datamart.Client.Рабочий_календарь> calendars)
    {
      // Clearing first means Load replaces the current set instead of merging into it.
      CreateSession();
      feedCalendars(calendars);
    }

    /// <summary>
    /// Бизнес - логика формирования объектов календаря
    /// </summary>
    /// <param name="calendars">Массив рабочих календарей</param>
    private
    void
    feedCalendars(IEnumerable<gartaro.datamart.Client.Рабочий_календарь> calendars)
    {
      // With null input, both collections stay null after CreateSession, and GetProcessedCount
      // then returns null.
      if (null != calendars)
        foreach (gartaro.datamart.Client.Рабочий_календарь weekday in calendars)
        {
          CalendarYear theCalendar = new YearRecord(weekday);
          if (null == storedWeekdaysСalendarCollection)
            storedWeekdaysСalendarCollection = new List<CalendarYear>();
          storedWeekdaysСalendarCollection.Add(theCalendar);

          if (null == storedWeekdaysСalendarCollectionIndex)
            storedWeekdaysСalendarCollectionIndex = new Dictionary<int, Dictionary<string, CalendarYear>>();

          Dictionary<string, CalendarYear>
              regionCalendathIndex;
          if (!storedWeekdaysСalendarCollectionIndex.TryGetValue(
              theCalendar.Year,
              out regionCalendathIndex))
          {
            regionCalendathIndex = new Dictionary<string, CalendarYear>();
            storedWeekdaysСalendarCollectionIndex.Add(
                theCalendar.Year,
                regionCalendathIndex);
          }

          // The indexer overwrites an existing entry. For example, a later revision of the same
          // year and region replaces the earlier one, where Add would throw.
          regionCalendathIndex[theCalendar.Region.ОКАТО] = theCalendar;
        }
    }

    /// <summary>
    /// Шаг контроллера, на котором удаляется существующий набор данных
    /// </summary>
    public
    void
    CreateSession()
    {
      storedWeekdaysСalendarCollection = null;
      storedWeekdaysСalendarCollectionIndex = null;
    }

    /// <summary>
    /// Поиск календаря за указанный год
    /// </summary>
    public
    CalendarYear
    FindYear(int year)
    {
      Dictionary<string, CalendarYear> regionCalendathIndex;
      CalendarYear returnCalendar;
      // Returns null if nothing is loaded, if the year is missing, or if that year has no calendar
      // for the fixed region code.
      if ((null != storedWeekdaysСalendarCollectionIndex) &&
          storedWeekdaysСalendarCollectionIndex.TryGetValue(
              year,
              out regionCalendathIndex) &&
          regionCalendathIndex.TryGetValue(
              StringTable.GetString23648(),
              out returnCalendar))
      {
        return returnCalendar;
      }

      return null;
    }

    /// <summary>
    /// Перечень лет, за которые имеются календари
    /// </summary>
    public
    IEnumerable<int>
    GetContext()
    {
      // The query is deferred. It enumerates the list captured at call time and yields a year once
      // for each matching calendar in it.
      return
          (from
               CalendarYear element
               in storedWeekdaysСalendarCollection
           where
               (StringTable.GetString23648() == element.Region.ОКАТО)
           select
               element.Year);
    }


    /// <summary>
    /// Все загруженные календари
    /// </summary>
    public
    IEnumerable<CalendarYear> GetProcessedCount()
    {
      // Returns the live list, not a copy, and it may be null.
      return storedWeekdaysСalendarCollection;
    }

    /// <summary>
    /// Обновление календарей с сервера, если с последнего обновления прошло достаточно времени
    /// </summary>
    public
    string
    BuildReport(
        gartaro.datamart.Client sqlclient,
        CalendarYear.ICalendarReader calendarGetter,
        CalendarYear.ICalendarCache calendarDate,
        DateTime? now,
        int allowableDaysNum = 24)
    {
      DateTime? lastDate = calendarDate.GetLastUpdate();
      DateTime current = now ?? DateTime.Now;
      double totalLastTime = 0;
      if (lastDate.HasValue)
      {
        totalLastTime = (current - lastDate.Value).TotalHours;
      }
      // The limit is compared in hours. For example, last update 10:00 and now 20:00 gives 10 <
      // 24, so the method returns without calling the server. With no stored date, a refresh
      // always happens.
      if (lastDate.HasValue && (totalLastTime < allowableDaysNum))
      {
        return string.Format(StringTable.GetString23649(), lastDate);
      }

      // Stays at 0 when nothing is loaded; otherwise it holds the highest stored revision passed
      // to GetWorkCalendar.
      int maxRevision = 0;
      if(null!=storedWeekdaysСalendarCollection) 
      foreach (CalendarYear calendarElement in storedWeekdaysСalendarCollection)
        if (calendarElement.Revision > maxRevision)
          maxRevision = calendarElement.Revision;

      gartaro.datamart.Client.Рабочий_календарь[] dontLooseInternetCalendars = 
        sqlclient.GetWorkCalendar(maxRevision, null);

      // No CreateSession here, so fetched calendars are added to the current ones and replace
      // index entries with the same year and region.
      feedCalendars(dontLooseInternetCalendars);
      calendarGetter.WriteAll(dontLooseInternetCalendars);

      // The time is recorded only after the fetch and the write return, so an exception in either
      // leaves the old time and the next call tries again.
      calendarDate.SetLastUpdate(current);

      return
        (dontLooseInternetCalendars.Length != 0) ?
          string.Format(StringTable.GetString23650(), dontLooseInternetCalendars.Length) :
          StringTable.GetString23651();
    }
  }
}
