using System;
using System.IO;
using System.Linq;
using gartaro.datamart;
using Newtonsoft.Json;
using OBVEVO.SharpUtils.Actions;
using Xunit;

public class WorkCalendarTests
{
    /// <summary>The 2024 calendar as the data mart gives it: 1-8 January and 23 February are days off, Saturday 27 April is worked.</summary>
    static Client.Рабочий_календарь Calendar2024(int revision)
    {
        Client.День_рабочего_календаря[] Month(int month) => Enumerable.Range(1, DateTime.DaysInMonth(2024, month)).Select(d =>
        {
            var date = new DateTime(2024, month, d);
            bool work = date.DayOfWeek != DayOfWeek.Saturday && date.DayOfWeek != DayOfWeek.Sunday;
            if (month == 1 && d <= 8 || month == 2 && d == 23) work = false;
            if (month == 4 && d == 27) work = true;
            return new Client.День_рабочего_календаря { день = date.ToString("dd.MM.yyyy"), рабочий = work ? "1" : "0" };
        }).ToArray();
        return new Client.Рабочий_календарь
        {
            Год = 2024, Revision = revision, Регион = new Client.Регион { ОКАТО = "" },
            Дни_календаря = new Client.Дни_рабочего_календаря
            {
                Январь = Month(1), Февраль = Month(2), Март = Month(3), Апрель = Month(4), Май = Month(5), Июнь = Month(6),
                Июль = Month(7), Август = Month(8), Сентябрь = Month(9), Октябрь = Month(10), Ноябрь = Month(11), Декабрь = Month(12)
            }
        };
    }

    [Fact]
    public void Working_day_deadlines_follow_the_stored_calendar_and_the_five_day_week_elsewhere()
    {
        var fmRoot = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var folder = Directory.CreateDirectory(Path.Combine(fmRoot, "Рабочие календари")).FullName;
        File.WriteAllText(Path.Combine(folder, "2024_.json"), JsonConvert.SerializeObject(Calendar2024(3)));

        var manager = new WorkCalendarManager(fmRoot);

        // Five working days after Friday 29 December 2023: the New Year holidays are skipped.
        Assert.Equal(new DateTime(2024, 1, 15), manager.GetLastWorkDateForPeriod(new DateTime(2023, 12, 29), 5));
        // The worked Saturday counts; 2023 has no stored calendar and keeps the five-day week.
        Assert.Equal(new DateTime(2024, 4, 27), manager.GetLastWorkDateForPeriod(new DateTime(2024, 4, 25), 2));
        Assert.True(manager.Years[manager.GetCalendarIndexByYear(2024)].IsDownloadedFromDatamart);
        Assert.False(manager.Years[manager.GetCalendarIndexByYear(2023)].IsDownloadedFromDatamart);
        Assert.Equal(new[] { 3, 4, 10, 11, 17, 18, 23, 24, 25 }, manager.Years[manager.GetCalendarIndexByYear(2024)].GetHolidaysInMonth(2));
    }
}
