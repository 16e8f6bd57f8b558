using System;
using App.Calendar2;
using App.Resources;

namespace App.Clients
{
  /// <summary>
  /// Объектное представление рабочего календаря конкретного региона
  /// </summary>
  public
  class YearRecord:
    CalendarYear
  {
    /// <summary>
    /// Собственно рабочий календарь субъекта РФ
    /// </summary>
    private int CalendarYearValue;
    private gartaro.datamart.Client.Регион CalendarRegion;
    private int CalendarRevision;
    private CalendarMonths CalendarDaysCollection;

    /// <summary>
    /// Делегированное свойство CalendarYear собственно рабочего 
    /// календаря субъекта РФ
    /// </summary>
    public
    override
    int
    Year
    {
        get { return CalendarYearValue; }
        internal set { CalendarYearValue = value; }
    }
    /// <summary>
    /// Делегированное свойство CalendarRegion собственно рабочего 
    /// календаря субъекта РФ
    /// </summary>
    public
    override
    gartaro.datamart.Client.Регион
    Region
    {
        get { return CalendarRegion; }
        internal set { CalendarRegion = value; }
    }
    /// <summary>
    /// Делегированное свойство CalendarRevision собственно рабочего 
    /// календаря субъекта РФ
    /// </summary>
    public
    override
    int
    Revision
    {
        get { return CalendarRevision; }
        internal set { CalendarRevision = value; }
    }

    /// <summary>
    /// Делегированное свойство CalendarDaysCollection собственно рабочего 
    /// календаря субъекта РФ
    /// </summary>
    public
    override
    CalendarMonths
    Months
    {
      get { return CalendarDaysCollection; }
      internal set { CalendarDaysCollection = value; }
    }

    /// <summary>
    /// Конструктор YearRecord
    /// </summary>
    /// <param name="weekar">Представление календаря для 
    /// конкретного субъекта РФ</param>
    internal
    YearRecord(gartaro.datamart.Client.Рабочий_календарь weekar)
    {
      // Copies the source fields; the months are converted day by day and each day's date text is
      // parsed here, so a malformed date throws during construction.
      this.Year = weekar.Год;
      this.Region = weekar.Регион;
      this.Revision = weekar.Revision;
      this.Months =
        new MonthsRecord(weekar.Дни_календаря);
    }

    /// <summary>
    /// Функция, складывающая календарь в бинарный массив
    /// </summary>
    /// <returns>Массив дней календаря</returns>
    public
    override
    bool[]
    ToDayFlags()
    {
        // Length follows February: 29 days gives 366 flags, any other count gives 365.
        bool[]
            result =
                new bool[(29 == CalendarDaysCollection.February.Length) ? 366 : 365];
        // Running position shared by all months, so January's days take indexes 0–30, February
        // starts at 31, and so on.
        int ic = 0;
        fillCalendar(result, CalendarDaysCollection.January, ref ic);
        fillCalendar(result, CalendarDaysCollection.February, ref ic);
        fillCalendar(result, CalendarDaysCollection.March, ref ic);
        fillCalendar(result, CalendarDaysCollection.April, ref ic);
        fillCalendar(result, CalendarDaysCollection.May, ref ic);
        fillCalendar(result, CalendarDaysCollection.June, ref ic);
        fillCalendar(result, CalendarDaysCollection.July, ref ic);
        fillCalendar(result, CalendarDaysCollection.August, ref ic);
        fillCalendar(result, CalendarDaysCollection.September, ref ic);
        fillCalendar(result, CalendarDaysCollection.October, ref ic);
        fillCalendar(result, CalendarDaysCollection.November, ref ic);
        fillCalendar(result, CalendarDaysCollection.December, ref ic);
        return result;
    }

    /// <summary>
    /// Writes the month's flags from position initial onward and leaves initial just past the last
    /// one; more days than the array holds throw IndexOutOfRangeException.
    /// </summary>
    private void fillCalendar(bool[] result, CalendarDay[] cd, ref int initial)
    {
      foreach (CalendarDay element in cd)
        result[initial++] = element.IsWorkday;
    }

    /// <summary>
    /// Конкретный день рабочего календаря
    /// </summary>
    public
    class DayRecord :
      CalendarDay
    {
      private
      DateTime rawDate;

      private
      bool rawWork;

      /// <summary>
      /// Делегированное свойство rawDate собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      DateTime Date
      {
        get { return rawDate; }
        internal set { rawDate = value; }
      }

      /// <summary>
      /// Делегированное свойство rawWork собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      bool IsWorkday
      {
        get { return rawWork; }
        internal set { rawWork = value; }
      }

      /// <summary>
      /// Конструктор DayRecord
      /// </summary>
      /// <param name="weekday">День рабочего календаря субъекта РФ</param>
      internal
      DayRecord(gartaro.datamart.Client.День_рабочего_календаря weekday)
      {
        // DateTime.Parse uses the current culture, so the source date text must match it.
        this.Date = DateTime.Parse(weekday.день);
        // A day is a workday only when its flag text equals the string-table value exactly; any
        // other value, null included, means a day off.
        this.IsWorkday = StringTable.o() == weekday.рабочий;
      }
    }

    /// <summary>
    /// Дни рабочего календаря по месяцам
    /// </summary>
    public
    class MonthsRecord :
      CalendarMonths
    {
      private
      CalendarDay[] forJanuary;

      private
      CalendarDay[] forFebruary;

      private
      CalendarDay[] forMarch;

      private
      CalendarDay[] forApril;

      private
      CalendarDay[] forMay;

      private
      CalendarDay[] forJune;

      private
      CalendarDay[] forJuly;

      private
      CalendarDay[] forAugust;

      private
      CalendarDay[] forSeptember;

      private
      CalendarDay[] forOctober;

      private
      CalendarDay[] forNovember;

      private
      CalendarDay[] forDecember;

      /// <summary>
      /// Делегированное свойство January собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] January
      {
        get { return forJanuary; }
        internal set { forJanuary = value; }
      }

      /// <summary>
      /// Делегированное свойство February собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] February
      {
        get { return forFebruary; }
        internal set { forFebruary = value; }
      }

      /// <summary>
      /// Делегированное свойство March собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] March
      {
        get { return forMarch; }
        internal set { forMarch = value; }
      }

      /// <summary>
      /// Делегированное свойство April собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] April
      {
        get { return forApril; }
        internal set { forApril = value; }
      }

      /// <summary>
      /// Делегированное свойство May собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] May
      {
        get { return forMay; }
        internal set { forMay = value; }
      }

      /// <summary>
      /// Делегированное свойство June собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] June
      {
        get { return forJune; }
        internal set { forJune = value; }
      }

      /// <summary>
      /// Делегированное свойство July собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] July
      {
        get { return forJuly; }
        internal set { forJuly = value; }
      }

      /// <summary>
      /// Делегированное свойство August собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] August
      {
        get { return forAugust; }
        internal set { forAugust = value; }
      }

      /// <summary>
      /// Делегированное свойство September собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] September
      {
        get { return forSeptember; }
        internal set { forSeptember = value; }
      }

      /// <summary>
      /// Делегированное свойство October собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] October
      {
        get { return forOctober; }
        internal set { forOctober = value; }
      }

      /// <summary>
      /// Делегированное свойство November собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] November
      {
        get { return forNovember; }
        internal set { forNovember = value; }
      }

      /// <summary>
      /// Делегированное свойство December собственно рабочего 
      /// календаря субъекта РФ
      /// </summary>
      public
      override
      CalendarDay[] December
      {
        get { return forDecember; }
        internal set { forDecember = value; }
      }

      /// <summary>
      /// Конструктор MonthsRecord
      /// </summary>
      /// <param name="days">Представление календаря для 
      /// конкретного субъекта РФ</param>
      internal
      MonthsRecord(gartaro.datamart.Client.Дни_рабочего_календаря days)
      {
        this.January =
          this.fillRawDays(days.Январь);
        this.February =
          this.fillRawDays(days.Февраль);
        this.March =
          this.fillRawDays(days.Март);
        this.April =
          this.fillRawDays(days.Апрель);
        this.May =
          this.fillRawDays(days.Май);
        this.June =
          this.fillRawDays(days.Июнь);
        this.July =
          this.fillRawDays(days.Июль);
        this.August =
          this.fillRawDays(days.Август);
        this.September =
          this.fillRawDays(days.Сентябрь);
        this.October =
          this.fillRawDays(days.Октябрь);
        this.November =
          this.fillRawDays(days.Ноябрь);
        this.December =
          this.fillRawDays(days.Декабрь);
      }

      /// <summary>
      /// Функция, создающая объектное представление дня рабочего календаря для
      /// конкретного субъекта РФ
      /// </summary>
      /// <param name="fromSource">Представление календаря для 
      /// конкретного субъекта РФ</param>
      /// <returns>Объектное представление дня за текущий период</returns>
      private
      DayRecord[]
      fillRawDays(gartaro.datamart.Client.День_рабочего_календаря[] fromSource)
      {
        // Output keeps the source length and order; a null month array throws.
        DayRecord[] objDays = new DayRecord[fromSource.Length];

        int _icIn = 0;
        foreach (gartaro.datamart.Client.День_рабочего_календаря s in fromSource)
          objDays[_icIn++] = new DayRecord(s);

        return objDays;
      }
    }
  }
}
