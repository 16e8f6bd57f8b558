using System;
using System.Collections.Generic;

namespace App.Calendar2
{
  /// <summary>
  /// Абстрактный класс, соответствующий рабочему календарю
  /// </summary>
  public
  abstract class CalendarYear
  {
    /// <summary>
    /// Свойство производного класса, отвечающее за год рабочего календаря
    /// </summary>
    public
    abstract
    int
    Year
    { get; internal set; }

    /// <summary>
    /// Свойство производного класса, отвечающее за регион рабочего календаря
    /// </summary>
    public
    abstract
    gartaro.datamart.Client.Регион
    Region
    { get; internal set; }

    /// <summary>
    /// Свойство производного класса, отвечающее за ревизию рабочего календаря
    /// </summary>
    public
    abstract
    int
    Revision
    { get; internal set; }

    /// <summary>
    /// Свойство производного класса, отвечающее за дни календаря по месяцам
    /// </summary>
    public
    abstract
    CalendarMonths
    Months
    { get; internal set; }

    /// <summary>
    /// Метод, зависящий от производного класса, формирующий массив рабочих дней календаря
    /// </summary>
    public
    abstract
    bool[]
    ToDayFlags();

    /// <summary>
    /// Абстрактный класс, реализующий функции календарного дня
    /// </summary>
    public
    abstract class CalendarDay
    {
      /// <summary>
      /// Свойство, реализуемое производным классом 
      /// и отвечающее за дату календарного дня
      /// </summary>
      public
      abstract
      DateTime
      Date
      { get; internal set; }

      /// <summary>
      /// Свойство, реализуемое производным классом 
      /// и отвечающее за рабочесть дня
      /// </summary>
      public
      abstract
      bool
      IsWorkday
      { get; internal set; }
    }

    /// <summary>
    /// Абстрактный класс, отвечающий за колекцию дней календаря
    /// </summary>
    public
    abstract class CalendarMonths
    {
      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за январь
      /// </summary>
      public
      abstract
      CalendarDay[]
      January
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за февраль
      /// </summary>
      public
      abstract
      CalendarDay[]
      February
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за март
      /// </summary>
      public
      abstract
      CalendarDay[]
      March
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за апрель
      /// </summary>
      public
      abstract
      CalendarDay[]
      April
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за май
      /// </summary>
      public
      abstract
      CalendarDay[]
      May
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за июнь
      /// </summary>
      public
      abstract
      CalendarDay[]
      June
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за июль
      /// </summary>
      public
      abstract
      CalendarDay[]
      July
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за август
      /// </summary>
      public
      abstract
      CalendarDay[]
      August
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за сентябрь
      /// </summary>
      public
      abstract
      CalendarDay[]
      September
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за октябрь
      /// </summary>
      public
      abstract
      CalendarDay[]
      October
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за ноябрь
      /// </summary>
      public
      abstract
      CalendarDay[]
      November
      { get; internal set; }

      /// <summary>
      /// Свойство, понятное пользователю, возвращающее массив рабочих дней календаря за декабрь
      /// </summary>
      public
      abstract
      CalendarDay[]
      December
      { get; internal set; }
    }

    /// <summary>
    /// Обязательства "слоев" стратегии получения календаря
    /// </summary>
    public
    interface ICalendarReader
    {
      /// <summary>
      /// Метод ищет в своем "слое" список рабочих 
      /// календарей из соответствующей среды
      /// </summary>
      /// <returns>Массив рабочих календарей субъектов РФ</returns>
      IEnumerable<gartaro.datamart.Client.Рабочий_календарь>
      ReadAll();

      /// <summary>
      /// Метод, осуществляющий сохранение рабочих 
      /// календарей в соответствующие системы хранилищ
      /// </summary>
      /// <param name="calendars">Массив рабочих 
      /// календарей для сохранения</param>
      void
      WriteAll(IEnumerable<gartaro.datamart.Client.Рабочий_календарь> calendars);
    }

    /// <summary>
    /// Обязательства, которые имеют все варианты контроллеров календаря
    /// </summary>
    public
    interface ICalendarService
    {
      /// <summary>
      /// Шаг контроллера, на котором удаляется существующий набор календарей
      /// </summary>
      void CreateSession();

      /// <summary>
      /// Замена набора календарей контроллера
      /// </summary>
      /// <param name="calendars">Массив рабочих календарей</param>
      void Load(IEnumerable<gartaro.datamart.Client.Рабочий_календарь> calendars);

      /// <summary>
      /// Обновление календарей с сервера, если с последнего обновления прошло достаточно времени
      /// </summary>
      /// <returns>Сообщение о результате обновления</returns>
      string BuildReport(
          gartaro.datamart.Client sqlclient,
          ICalendarReader calendarGetter,
          ICalendarCache calendarDate,
          DateTime? now = null,
          int allowableDaysNum = 24);

      /// <summary>
      /// Returns the calendar for the given year, or null when nothing is loaded for that year.
      /// </summary>
      CalendarYear FindYear(int year);
      /// <summary>
      /// Lists the years for which calendars are loaded.
      /// </summary>
      IEnumerable<int> GetContext();
      /// <summary>
      /// Returns every loaded calendar object.
      /// </summary>
      IEnumerable<CalendarYear> GetProcessedCount();
    }

    /// <summary>
    /// Обязательства, которые имеют средства "последней-даты-расчета-календаря"
    /// </summary>
    public
    interface ICalendarCache
    {
      /// <summary>
      /// Returns null when no update has been recorded yet, which forces the next update check to
      /// go to the server.
      /// </summary>
      DateTime? GetLastUpdate();

      /// <summary>
      /// Records the moment of the last successful server update, so later calls within the allowed
      /// interval skip the download.
      /// </summary>
      void SetLastUpdate(DateTime lastDate);
    }

    /// <summary>
    /// Контроллер календаря, имеющий собственные хранилища календарей и даты обновления
    /// </summary>
    public
    interface IRefreshableCalendarService : ICalendarService
    {
      /// <summary>
      /// Replaces the loaded calendars with those read from the service's own storage.
      /// </summary>
      void Refresh();

      /// <summary>
      /// Same as BuildReport but with the service's own reader and timestamp store;
      /// allowableDaysNum is compared with elapsed hours, so the default 24 means one day.
      /// </summary>
      string GetReport(
          gartaro.datamart.Client sqlclient,
          DateTime? now,
          int allowableDaysNum = 24);
    }
  }
}
