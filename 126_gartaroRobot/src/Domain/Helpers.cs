using System;
using System.Data;
using System.Globalization;

namespace GARTARO.Robot
{
    /// <summary>The current time, replaceable in tests.</summary>
    public interface ITimeProvider
    {
        DateTime Now { get; }
    }

    public class ActualTimeProvider : ITimeProvider
    {
        public DateTime Now => DateTime.Now;
    }

    public class ActualGuidProvider : IGuidProvider
    {
        public Guid New => Guid.NewGuid();
    }

    /// <summary>Counts the deadlocks one repeated read ran into.</summary>
    public class DeadlockLogger
    {
        public int count;
    }

    public static class DbCommandExtensions
    {
        /// <summary>
        /// Adds a parameter whose type the provider takes from the value; a short-date text is bound as the
        /// date it stands for.
        /// </summary>
        public static void AddWithValue(this IDbCommand command, string name, object value)
        {
            var parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value is string text && DateTime.TryParseExact(text, CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern,
                CultureInfo.CurrentCulture, DateTimeStyles.None, out var date) ? date : value ?? DBNull.Value;
            command.Parameters.Add(parameter);
        }
    }

    /// <summary>
    /// Deadlines as the law words them: за(15).дней_до(date), через(5).рабочих_дней_после(date).
    /// Working days are Monday to Friday.
    /// </summary>
    public static class DateTimeExtensions
    {
        public static За_число За(int число) => new За_число(число);

        public static Через_число Через(int число) => new Через_число(число);

        static DateTime РабочиеДни(DateTime дата, int число, int шаг)
        {
            while (число > 0)
            {
                дата = дата.AddDays(шаг);
                if (дата.DayOfWeek != DayOfWeek.Saturday && дата.DayOfWeek != DayOfWeek.Sunday)
                    число--;
            }
            return дата;
        }

        public struct За_число
        {
            readonly int число;
            public За_число(int число) { this.число = число; }
            public DateTime дней_до(DateTime дата) => дата.AddDays(-число);
            public DateTime рабочих_дней_до(DateTime дата) => РабочиеДни(дата, число, -1);
            public DateTime месяца_до(DateTime дата) => дата.AddMonths(-число);
        }

        public struct Через_число
        {
            readonly int число;
            public Через_число(int число) { this.число = число; }
            public DateTime дней_после(DateTime дата) => дата.AddDays(число);
            public DateTime рабочих_дней_после(DateTime дата) => РабочиеДни(дата, число, 1);
            public DateTime рабочих_дня_после(DateTime дата) => РабочиеДни(дата, число, 1);
            public DateTime месяц_после(DateTime дата) => дата.AddMonths(число);
            public DateTime месяца_после(DateTime дата) => дата.AddMonths(число);
        }
    }
}
