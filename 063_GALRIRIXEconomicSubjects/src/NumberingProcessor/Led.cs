/*
 * Expands number templates by replacing placeholders such as %Y%, %ng% or %NY% inside a string.
 * Each ITemplated processor owns one placeholder and replaces every occurrence of it, and Complex
 * runs a list of processors in sequence over the same string and forwards the generation time to
 * each. Counter processors advance only when their placeholder is found. A caller therefore loads
 * the stored counters into DefaultNumbers, sets the generation time, runs Process, and then calls
 * Save to write back just the counters that moved. Default wires a fixed set of these processors
 * and falls back to %NN% for an empty template.
 */
using System;
using System.Collections.Generic;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
	public class Complex: ITemplated
	{
		
		/// <summary>
		/// Set by subclasses. GenerationTime and Process both iterate it, so it must be assigned
		/// before either is used.
		/// </summary>
		protected IEnumerable<ITemplated> m_Processors;

		#region ITemplated Members
		public virtual System.DateTime GenerationTime
		{
			set
			{
				foreach (ITemplated t in m_Processors)
				{
					t.GenerationTime = value;
				}
			}
		}
		/// <summary>
		/// Processors run in collection order, and each sees the text left by the ones before it,
		/// so text inserted by an earlier processor can be matched by a later one.
		/// </summary>
		public virtual bool Process( ref string templated_number )
		{
			bool result = false;
			foreach ( ITemplated t in m_Processors )
			{
				t.Process( ref templated_number );
			}
			return result;
		}
		#endregion
	}

	public abstract class ASimpleSubstringPattern : ITemplated
	{
        public abstract string TextToReplace
        {
            get;
        }
		private string m_Pattern;
		/// <summary>
		/// Ignored by default; only the time-based processors store the value.
		/// </summary>
		public virtual DateTime GenerationTime
		{
			set{}
		}
		
		public ASimpleSubstringPattern( string pattern )
		{
			m_Pattern = pattern;
		}

		#region ITemplated Members

		/// <summary>
		/// Returns false and leaves the text unchanged when the pattern is absent, so a counter is
		/// not advanced. Otherwise TextToReplace is read once and that one value replaces every
		/// occurrence, so a pattern that appears twice gets the same text twice. A null template
		/// throws from Contains.
		/// </summary>
		public bool Process(ref string templated_number)
		{
			if ( !templated_number.Contains( m_Pattern ) )
				return false;
            templated_number = templated_number.Replace( m_Pattern, TextToReplace );
			return true;
		}
		#endregion
	}

	public class DateTimeBased: ASimpleSubstringPattern
	{
		protected DateTime m_GenerationTime;

        public override DateTime GenerationTime
        {
            set
            {
                m_GenerationTime = value;
            }
        }
		
		public DateTimeBased( string pattern ): base(pattern) 
		{

		}

        /// <summary>
        /// DateTime.ToString uses the current culture, so the inserted text follows the thread's
        /// culture settings.
        /// </summary>
        public override String TextToReplace
        {
            get { return m_GenerationTime.ToString(); }
        }
	}

	public class Year: DateTimeBased
	{
		public Year() : base("%Y%") {}
        public override String TextToReplace
        {
            get { return m_GenerationTime.Year.ToString(); }
        }
	}

	public class ShortYear: DateTimeBased
	{
		public ShortYear() : base("%y%") {}
        public override String TextToReplace
        {
            // Keeps the characters at index 2 and 3 of the year, so a four-digit year yields its
            // last two digits.
            get { return m_GenerationTime.Year.ToString().Substring(2, 2); }
        }
	}

    public class SimpleSubstringPattern : ASimpleSubstringPattern
    {
        /// <summary>
        /// Stays empty until a subclass setter fills it, so an unset placeholder is simply removed
        /// from the text.
        /// </summary>
        protected String m_TextToReplace = "";
        public SimpleSubstringPattern(String pattern) : base(pattern) { }
        public override String TextToReplace
        {
            get
            {
                return m_TextToReplace;
            }
        }
    }

    public class DispatchChannel : SimpleSubstringPattern
    {
		public DispatchChannel() : base("%s%") {}
        public const String PrefixPost = "К";
        public const String PrefixFax = "ФК";
        public String ChannelTxt //По чему диспетчеризуем? Дипетчерезуем по Channel
        {
            set { m_TextToReplace = value;}
        }
    }

    public class Province : SimpleSubstringPattern
    {
		public Province() : base("%r%") {}
        public String ProvinceTxt //По чему диспетчеризуем? Дипетчерезуем по Province
        {
            set { m_TextToReplace = value; }
        }
    }

	public class SimpleNumber: ASimpleSubstringPattern
	{
        /// <summary>
        /// Set once a number has been issued. Nothing in this class clears it, so once true it
        /// stays true for the object's lifetime.
        /// </summary>
        private Boolean m_Changed;//Необходимо для правильного сохранения.
        public Boolean Changed { get { return m_Changed; } }
        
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

        /// <summary>
        /// Each read issues a new number: the counter is advanced first and then formatted. Reading
        /// the property outside Process therefore also consumes a number.
        /// </summary>
        public override String TextToReplace
        {
            get
            {
                BuildNextNumber();//переводит на следующий номер Автоматом
                String result = Number.ToString();
                m_Changed = true;// часто переменная, но не важно, важно, что обработалась.
                return result;
            }
        }

        protected virtual void BuildNextNumber()
        {
            Number++;
        }

		public SimpleNumber( string pattern ): base(pattern) 
		{
			// Without Load the first issued number is 1, because the getter increments before
			// formatting.
			Number = 0;
		}
	}

	public class DateBasedNumber: SimpleNumber
	{
		/// <summary>
		/// Stays at DateTime.MinValue until Load or BuildNextNumber sets it.
		/// </summary>
		private DateTime m_PreviousGenerationTime;
		/// <summary>
		/// Filled only through the GenerationTime setter, because SimpleNumber carries no time of
		/// its own.
		/// </summary>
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
		
		public DateBasedNumber( string pattern ): base( pattern ) 
		{
			
		}
	}

	public class YearBasedNumber: DateBasedNumber
	{
		public YearBasedNumber( string pattern ): base( pattern ) 
		{

		}

		/// <summary>
		/// Restarts at 1 when the year of the current generation time differs from the previous
		/// year, otherwise increments, then records the current time. For example, with Number 41
		/// and a previous time in the same year the result is 42, while the first number in a new
		/// year is 1. Without Load the previous time is DateTime.MinValue, so the first number
		/// issued is 1.
		/// </summary>
		protected override void BuildNextNumber()
		{
			if ( PreviousGenerationTime.Year != m_GenerationTime.Year )
			{
				Number = 1;
			}
			else
			{
				Number++;
			}
			PreviousGenerationTime = m_GenerationTime;
		}
	}

	/// <summary>
	/// Pairs a running counter with a counter that restarts each year. Load must come before
	/// Process and Save after it.
	/// </summary>
	public class DefaultNumbers
	{
		public SimpleNumber SimpleNumberProcessor;
		public YearBasedNumber YearBasedNumberProcessor;
        public DefaultNumbers( string simple_pattern, string year_based_pattern)
		{
			SimpleNumberProcessor = new SimpleNumber(simple_pattern);
			YearBasedNumberProcessor = new YearBasedNumber(year_based_pattern);
		}
        public Boolean Changed
        {
            //Для одной итерации назначит true если нашлось что-то чтобы изменить
            get
            {
                return SimpleNumberProcessor.Changed || YearBasedNumberProcessor.Changed;
            }
        }
		public void Load( INumbers n ) 
		{
			SimpleNumberProcessor.Number = n.LastNumber;
			YearBasedNumberProcessor.Number = n.YearLastNumber;
			YearBasedNumberProcessor.PreviousGenerationTime = n.LastGenerationTime;
		}

		/// <summary>
		/// Writes back only the counters that issued a number. LastGenerationTime is taken from the
		/// argument, not from the processor, so it records whatever time the caller passes.
		/// </summary>
		public void Save( INumbers n, DateTime GenerationTime ) 
		{
            if (SimpleNumberProcessor.Changed)
            {
                n.LastNumber = SimpleNumberProcessor.Number;
            }
            if (YearBasedNumberProcessor.Changed)
            {
				n.YearLastNumber = YearBasedNumberProcessor.Number;
                n.LastGenerationTime = GenerationTime;
            }

		}

	}


	public class Default : Complex
	{
		public const string Template = "%NN%";

		public Year YearProcessor = new Year();
		public ShortYear ShortYearProcessor = new ShortYear();
		public DispatchChannel DispatchChannelProcessor = new DispatchChannel();
		public Province ProvinceProcessor = new Province();
		
		/// <summary>
		/// Contragent counters use lowercase placeholders and global counters uppercase ones.
		/// String.Contains is ordinal and case-sensitive, so, for example, %ng% and %NN% never
		/// match each other.
		/// </summary>
		public DefaultNumbers ContragentNumbers  = new DefaultNumbers("%ng%", "%ny%");
		public DefaultNumbers GlobalNumbers  = new DefaultNumbers("%NN%", "%NY%");
        
        private DateTime m_GenerationTime;
        public Default()
		{
			// The order of this array is the order of substitution in Process.
			m_Processors = new ITemplated[]{YearProcessor, ShortYearProcessor, DispatchChannelProcessor, ProvinceProcessor, 
											   ContragentNumbers.SimpleNumberProcessor, ContragentNumbers.YearBasedNumberProcessor, 
                                               GlobalNumbers.SimpleNumberProcessor, GlobalNumbers.YearBasedNumberProcessor};
            // Must follow the assignment of m_Processors, because the setter forwards the time to
            // every processor and would throw on a null collection.
            this.GenerationTime = DateTime.Now;
		}

		public override bool Process( ref string templated_number )
		{            
			// Null or empty input becomes %NN%, so the global running counter issues the number.
			if ( string.IsNullOrEmpty( templated_number ) )
			{
			    templated_number = Template;
			}
			return base.Process( ref templated_number );
		}

        /// <summary>
        /// Kept here as well because the base property has no getter; GeneratingTime returns it.
        /// </summary>
        public override DateTime GenerationTime
        {
            set
            {
                m_GenerationTime = value;
                base.GenerationTime = value;
            }
        }

        public DateTime GeneratingTime
        {
            get { return m_GenerationTime; }
        }
		
	}
}
