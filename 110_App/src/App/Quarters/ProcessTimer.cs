/*
 * Measures how long tagged operations take and writes per-type totals to a report file whose path
 * comes from the application settings. A single instance, built on first use of Instance, keeps
 * one stopwatch and a list of records. StartProcess adds a record with the current elapsed time,
 * StopProcess sets its end, and WriteReport sums the records, writes the report and clears them.
 * When no path is configured, all three methods return at once.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using App.Resources;

namespace App.Quarters
{
	public class ProcessTimer
	{
		private readonly string _reportPath;
		private readonly Stopwatch _stopwatch;
		private StreamWriter _writer;
		/// <summary>
		/// Records are matched by Id; their start and end hold stopwatch milliseconds.
		/// </summary>
		private List<ProcessRecord> _records;

		public static ProcessTimer Instance
		{
			get { return _instance.Value; }
		}

		private ProcessTimer()
		{
			string path = ConfigurationManager.AppSettings[StringTable.BNY()];
			_reportPath = path;
			_stopwatch = new Stopwatch();
			_records = new List<ProcessRecord>();
		}

		public Guid StartProcess(OBVEVO.Domain.ProcessTimeHelper.ProcessType type = OBVEVO.Domain.ProcessTimeHelper.ProcessType.None)
		{
			if (String.IsNullOrEmpty(_reportPath))
				return Guid.Empty;

			// Start has no effect on a running stopwatch, so every record shares one timeline
			// until WriteReport resets it.
			_stopwatch.Start();
			Guid id = Guid.NewGuid();
			_records.Add(new ProcessRecord { Id = id, Type = type, StartTicks = _stopwatch.ElapsedMilliseconds });
			return id;
		}

		public void StopProcess(Guid id)
		{
			if (string.IsNullOrEmpty(_reportPath))
				return;
			// The id must come from a StartProcess call made after the last WriteReport;
			// Guid.Empty or an unknown id finds no record, and the call throws
			// NullReferenceException.
			_records.Find(m => m.Id == id).EndTicks = _stopwatch.ElapsedMilliseconds;
		}

		public void WriteReport()
		{
			if (String.IsNullOrEmpty(_reportPath))
				return;
			_stopwatch.Reset();

			var elements = new Dictionary<OBVEVO.Domain.ProcessTimeHelper.ProcessType, Double>();
			foreach (var item in _records)
			{
				// Unfinished records are left out of the sums but are still counted in each line
				// below.
				if (item.EndTicks == 0)
					continue;

				// Milliseconds become seconds: a start of 1500 and an end of 4000 give 2.5, which
				// is added to the total for that type.
				var time = (item.EndTicks - item.StartTicks) / 1000d;

				if (!elements.ContainsKey(item.Type))
					elements.Add(item.Type, time);
				else
					elements[item.Type] += time;
			}

			// Each report overwrites the file and is written in code page 1251.
			using (_writer = new StreamWriter(_reportPath, false, Encoding.GetEncoding(1251)))
			{
				_writer.WriteLine(StringTable.BNy());
				foreach (OBVEVO.Domain.ProcessTimeHelper.ProcessType item in Enum.GetValues(typeof (OBVEVO.Domain.ProcessTimeHelper.ProcessType)))
				{
					// Every enum value must carry a ProcessTypeAttribute, because First throws on
					// a value without one; its ViewName labels the line.
					var attr = item.GetType().GetField(item.ToString()).GetCustomAttributes(typeof(OBVEVO.Domain.ProcessTimeHelper.ProcessTypeAttribute), true).Cast<OBVEVO.Domain.ProcessTimeHelper.ProcessTypeAttribute>().First();
					var count = _records.Count(m => m.Type == item);
					// Only types with at least one finished record get a line.
					if (elements.ContainsKey(item))
						_writer.WriteLine(string.Format(StringTable.BNZ(), attr.ViewName, count, elements[item]));
				}
			}
			// After the clear, StopProcess no longer finds ids from earlier StartProcess calls.
			_records.Clear();
		}

		/// <summary>
		/// Lazy runs the private constructor once, on first access to Instance, so the settings are
		/// read only at that point.
		/// </summary>
		private static Lazy<ProcessTimer> _instance = new Lazy<ProcessTimer>(() => new ProcessTimer());
	}

	/// <summary>
	/// One timed operation: its id, its type, and its start and end readings in milliseconds.
	/// EndTicks stays 0 until StopProcess sets it.
	/// </summary>
	internal class ProcessRecord
	{
		private Guid _id;
		private OBVEVO.Domain.ProcessTimeHelper.ProcessType _type;
		private long _startTicks;
		private long _endTicks;

		public Guid Id
		{
			get { return _id; }
			set { _id = value; }
		}

		public OBVEVO.Domain.ProcessTimeHelper.ProcessType Type
		{
			get { return _type; }
			set { _type = value; }
		}

		public long StartTicks
		{
			get { return _startTicks; }
			set { _startTicks = value; }
		}

		public long EndTicks
		{
			get { return _endTicks; }
			set { _endTicks = value; }
		}
	}
}
