/*
 * Builds document numbers by replacing placeholders in a template. Each processor owns one
 * placeholder and rewrites every occurrence with its text. Default chains year, short year,
 * dispatch channel, province and two pairs of counters, and sets its generation time to the moment
 * it is constructed. DefaultNumbers loads counter state from an INumbers store before processing
 * and writes back only the counters that were read during it.
 */
using System;
using System.Data.SqlClient;
using OBVEVO.Common.CS.BLL;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor 
{
	public abstract class ASimpleSubstringPattern : ITemplated 
	{
		private string m_Pattern;

		public abstract string TextToReplace{get;}

		public virtual DateTime GenerationTime
		{
			set{} 
		}

		public ASimpleSubstringPattern(string pattern) 
		{
			m_Pattern = pattern;
		}

		public bool Process(ref string templated_number) 
		{
			// When the placeholder is absent this returns false and never reads TextToReplace,
			// which matters for counters whose getter advances them. Replace reads TextToReplace
			// once, so a placeholder appearing twice gets the same number in both places.
			if(! templated_number.Contains(m_Pattern)) return false;
			templated_number = templated_number.Replace(m_Pattern, TextToReplace);
			return true;
		}
	}

	public class DateTimeBased:ASimpleSubstringPattern 
	{
		protected DateTime m_GenerationTime;

		public override DateTime GenerationTime 
		{
			set 
			{
				m_GenerationTime = value;
			}
		}
		public override string TextToReplace
		{
			get 
			{
				// Parameterless DateTime.ToString follows the current culture, so this text
				// depends on the thread's culture settings.
				return m_GenerationTime.ToString();
			}
		}

		public DateTimeBased(string pattern):base(pattern) 
		{
		}
	}
	public class Year:DateTimeBased 
	{
		public Year():base("%Y%") 
		{
		}
		public override string TextToReplace
		{
			get 
			{
				return m_GenerationTime.Year.ToString();
			}
		}
	}
	public class ShortYear:DateTimeBased 
	{
		public ShortYear() : base("%y%") {}
		public override string TextToReplace
		{
			get 
			{
				// Keeps the last two digits of a four-digit year.
				return m_GenerationTime.Year.ToString().Substring(2,2);
			}
		}
	}
	public class SimpleSubstringPattern:ASimpleSubstringPattern 
	{
		protected string m_TextToReplace = "";
		public SimpleSubstringPattern(string pattern):base(pattern) 
		{
		}
		public override string TextToReplace
		{
			get 
			{
				return m_TextToReplace;
			}
		}
	}
	public class DispatchChannel:SimpleSubstringPattern 
	{
		public const string PrefixPost = "К";
		public const string PrefixFax = "ФК";
		public DispatchChannel() : base("%s%") {}
		public string ChannelTxt
		{
			set 
			{
				m_TextToReplace = value;
			}
		}
	}
	public class Province:SimpleSubstringPattern 
	{
		public Province() : base("%r%") {}
		public string ProvinceTxt
		{
			set 
			{
				m_TextToReplace = value;
			}
		}
	}
	public class SimpleNumber:ASimpleSubstringPattern 
	{
		/// <summary>
		/// Set on the first read of TextToReplace and never cleared, so every later Save through
		/// DefaultNumbers writes this counter.
		/// </summary>
		private bool m_Changed = false;
		public bool Changed 
		{
			get 
			{
				return m_Changed;
			}
		}

		private int m_Number;
		public int Number 
		{
			get 
			{
				return m_Number;
			}
			set 
			{
				m_Number = value;
			}
		}

		public override string TextToReplace
		{
			get 
			{
				// Each read of this getter advances the counter. With the constructor's 0 and no
				// Load, the first number issued is 1.
				BuildNextNumber();
				string ret = Number.ToString();
				m_Changed = true;
				return ret;
			}
		}
		
		protected virtual void BuildNextNumber() 
		{
			Number ++;
		}

		public SimpleNumber(string pattern):base(pattern) 
		{
			Number = 0;
		}
	}
	public class DateBasedNumber:SimpleNumber 
	{
		private DateTime m_PreviousGenerationTime;
		protected DateTime m_GenerationTime;
		public DateTime PreviousGenerationTime 
		{
			get 
			{
				return m_PreviousGenerationTime;
			}
			set 
			{
				m_PreviousGenerationTime = value;
			}
		}

		public override DateTime GenerationTime 
		{
			set 
			{
				m_GenerationTime = value;
			}
		}
	
		public DateBasedNumber(string pattern):base(pattern) {}
	}

	public class YearBasedNumber : DateBasedNumber 
	{
		public YearBasedNumber(string pattern):base(pattern) {}
		
		protected override void BuildNextNumber() 
		{
			// Restarts when the year differs from the previous generation. After 37 in an
			// earlier year this gives 1; in the same year it gives 38. Without Load the previous
			// time is DateTime.MinValue, so numbering starts at 1.
			if(PreviousGenerationTime.Year != m_GenerationTime.Year) 
			{
				Number = 1;
			}
			else 
			{
				Number ++;
			}
			// Recording the time after the check lets the next read in the same year continue the
			// sequence.
			PreviousGenerationTime = m_GenerationTime;
		}
	}

	public class DefaultNumbers
	{
		public SimpleNumber SimpleNumberProcessor;
		public YearBasedNumber YearBasedNumberProcessor;

		public DefaultNumbers(string simple_pattern, string year_based_pattern) 
		{
			SimpleNumberProcessor = new SimpleNumber(simple_pattern);
			YearBasedNumberProcessor = new YearBasedNumber(year_based_pattern);
		}

		public bool Changed 
		{
			get 
			{
				return SimpleNumberProcessor.Changed || YearBasedNumberProcessor.Changed;
			}
		}

		/// <summary>
		/// Run this before processing; otherwise the counters start from zero and the year-based
		/// one compares against DateTime.MinValue.
		/// </summary>
		public void Load(INumbers n) 
		{
			SimpleNumberProcessor.Number = n.LastNumber;
			YearBasedNumberProcessor.Number = n.YearLastNumber;
			YearBasedNumberProcessor.PreviousGenerationTime = n.LastGenerationTime;
		}

		/// <summary>
		/// Only counters that were read are written. The year-based pair saves its number together
		/// with the time passed here, and the next Load compares years against that time.
		/// </summary>
		public void Save(INumbers n, DateTime GenerationTime) 
		{
			if(SimpleNumberProcessor.Changed) n.LastNumber = SimpleNumberProcessor.Number;
			if(YearBasedNumberProcessor.Changed) 
			{
				n.YearLastNumber = YearBasedNumberProcessor.Number;
				n.LastGenerationTime = GenerationTime;
			}
		}
	}

	public class Default:Complex 
	{
		public Default():base() 
		{
			// Field initializers run before this body, so every processor and both DefaultNumbers
			// already exist here. The array order is the order of processing, and each processor
			// sees the output of those before it.
			m_Processors = new ITemplated[] {YearProcessor, ShortYearProcessor, DispatchChannelProcessor, ProvinceProcessor,
											ContragentNumbers.SimpleNumberProcessor, ContragentNumbers.YearBasedNumberProcessor,
											GlobalNumbers.SimpleNumberProcessor, GlobalNumbers.YearBasedNumberProcessor};
            // Passes through the overrides to every processor, so year text and year-based
            // counters use the construction time until GenerationTime is set again.
            GenerationTime = DateTime.Now;
		}
		public const string Template = "%NN%";

		public override bool Process(ref string templated_number)
		{
			// A null or empty template becomes %NN%, so the global simple counter supplies the
			// whole number, for example 42 after a loaded 41.
			if(string.IsNullOrEmpty(templated_number)) templated_number = Template;
			return base.Process (ref templated_number);
		}
	
		private DateTime m_GeneratingTime;
		public override DateTime GenerationTime
		{
			set
			{
				m_GeneratingTime = value;
				base.GenerationTime = value;
			}
		}
		public DateTime GeneratingTime
		{
			get
			{
				return m_GeneratingTime;
			}
		}

		public Year YearProcessor = new Year();
		public ShortYear ShortYearProcessor = new ShortYear();
		public DispatchChannel DispatchChannelProcessor = new DispatchChannel();
		public Province ProvinceProcessor = new Province();

		/// <summary>
		/// Each pair keeps its own counters. Contragent ones use lowercase placeholders and global
		/// ones uppercase, so one template can draw from both.
		/// </summary>
		public DefaultNumbers ContragentNumbers = new DefaultNumbers("%ng%", "%ny%");
		public DefaultNumbers GlobalNumbers = new DefaultNumbers("%NN%", "%NY%");
    }
}
