/*
 * In-memory numbering settings. Its defaults can be replaced field by field or copied from another
 * INumberingSettings.
 */
using System;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Mock
{
	/// <summary>
	/// Summary description for NumberingSettings.
	/// </summary>
	public class NumberingSettings : INumberingSettings, INumbers
	{
		/// <summary>
		/// Defaults: the template string shown, both counters at 1, and LastGenerationTime at
		/// DateTime.MinValue.
		/// </summary>
		private string _Template = "%NN%";
		public string Template
		{
			get { return _Template;	}
      set { _Template = value; }
		}

		private int _LastNumber = 1;
		public int LastNumber
		{
			get { return _LastNumber; }
			set { _LastNumber = value; }
		}
      
		private int _YearLastNumber = 1;
		public int YearLastNumber
		{
			get { return _YearLastNumber; }
			set { _YearLastNumber = value; }
		}
      
		private DateTime _LastGenerationTime = DateTime.MinValue;
		public DateTime LastGenerationTime
		{
			get { return _LastGenerationTime; }
			set { _LastGenerationTime = value; }
		}

    public NumberingSettings()
    {
    }

    public NumberingSettings(INumberingSettings ns)
    {
     // Starts from the defaults and then lets NumberingSettingsUtil.CopyFromTo overwrite them from
     // ns.
     NumberingSettingsUtil.CopyFromTo(ns, this as INumberingSettings);
    }
	}
}
