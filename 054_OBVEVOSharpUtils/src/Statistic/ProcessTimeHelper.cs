/*
 * Collects timings of typed subprocesses and writes per-type totals to a semicolon-separated file.
 * One lazily created instance reads the output path from the TimeMeterPath app setting; when it is
 * missing or empty, every method does nothing. StartSubprocess starts a shared stopwatch and
 * returns an id, and EndSubprocess stamps that id's end time. RecordResult sums the finished
 * timings by type, writes them, resets the stopwatch and clears all records. A measuring round is
 * therefore start/end pairs followed by one RecordResult.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;

namespace OBVEVO.SharpUtils.Statistic
   {
   using Domain;

   public class ProcessTimeHelper
      {
      private readonly string m_Path;

      private readonly Stopwatch _watch;

      private StreamWriter _write;

      private List<ProcessTimeRecord> meters;

      /// <summary>
      /// Lazy builds the single instance on the first read of Instance.
      /// </summary>
      private static Lazy<ProcessTimeHelper> instance = new Lazy<ProcessTimeHelper>(() => new ProcessTimeHelper());

      public static ProcessTimeHelper Instance
         {
         get
            {
            return instance.Value;
            }
         }

      private ProcessTimeHelper()
         {
         var path = ConfigurationManager.AppSettings["TimeMeterPath"];
         m_Path = path;
         _watch = new Stopwatch();
         meters = new List<ProcessTimeRecord>();
         }

      public Guid StartSubprocess(Domain.ProcessTimeHelper.ProcessType type = Domain.ProcessTimeHelper.ProcessType.None)
         {
         if (string.IsNullOrEmpty(m_Path))
            {
            // Guid.Empty comes back when timing is off; EndSubprocess then returns before looking
            // the id up.
            return Guid.Empty;
            }

         // Start on a running stopwatch keeps it running, so all records after a reset share one
         // time base.
         _watch.Start();
         var id = Guid.NewGuid();
         meters.Add(new ProcessTimeRecord()
                       {
                       Id = id,
                       Type = type,
                       StartTime = _watch.ElapsedMilliseconds
                       });
         return id;
         }

      public void EndSubprocess(Guid callbackId)
         {
         if (string.IsNullOrEmpty(m_Path))
            {
            return;
            }

         var meter = meters.Find(item => item.Id == callbackId);
         // Ending the same id twice keeps the later time.
         meter.EndTime = _watch.ElapsedMilliseconds;
         }

      public void RecordResult()
         {
         if (string.IsNullOrEmpty(m_Path))
            {
            return;
            }

         // Reset stops and zeroes the stopwatch, so the next StartSubprocess counts from zero
         // again.
         _watch.Reset();
         var resultsStatistic = new Dictionary<Domain.ProcessTimeHelper.ProcessType, double>();
         foreach (var meter in meters)
            {
            // An EndTime of zero is read as never ended, so unfinished records add nothing to the
            // sums. A record ended at exactly 0 ms is also left out.
            if (meter.EndTime != 0)
               {
               // Milliseconds become seconds: two finished records of one type taking 1500 ms and
               // 500 ms sum to 2.0.
               var result = (meter.EndTime - meter.StartTime) / 1000.0;
               if (!resultsStatistic.ContainsKey(meter.Type))
                  {
                  resultsStatistic.Add(meter.Type, result);
                  }
               else
                  {
                  resultsStatistic[meter.Type] += result;
                  }
               }
            }

            // The file is overwritten on every call and written in code page 1251.
            using (_write = new StreamWriter(m_Path, false, Encoding.GetEncoding(1251)))
               {
               _write.WriteLine("Подпроцесс;Количество вызовов;Суммарное затраченное время(в секундах)");
               foreach (Domain.ProcessTimeHelper.ProcessType type in Enum.GetValues(typeof(Domain.ProcessTimeHelper.ProcessType)))
                  {
                  // Every enum member must carry ProcessTypeAttribute, or First throws.
                  var attr = typeof (Domain.ProcessTimeHelper.ProcessType).GetField(type.ToString()).GetCustomAttributes<Domain.ProcessTimeHelper.ProcessTypeAttribute>().First();
                  // The call count includes unfinished records, while the time sums only finished
                  // ones. A type with no finished record gets no row.
                  var count = meters.Count(i => i.Type == type);
                  if (resultsStatistic.ContainsKey(type))
                     {
                     _write.WriteLine(string.Format("{0};{1};{2}", attr.ViewName, count, resultsStatistic[type]));
                     }
                  }
               }

            meters.Clear();
         }
      }
   }

/// <summary>
/// One timing entry; StartTime and EndTime are stopwatch milliseconds, and EndTime stays zero until
/// the entry is ended.
/// </summary>
internal class ProcessTimeRecord
   {
   public Guid Id { get; set; }

   public OBVEVO.Domain.ProcessTimeHelper.ProcessType Type { get; set; }

   public long StartTime { get; set; }

   public long EndTime { get; set; }
   }
