/*
 * Holds eight separate boolean flags exposed to COM. Each is a plain get/set property over its own
 * private field, and nothing links one flag to another.
 */
namespace App.Appointments
{
	using System.Runtime.InteropServices;

	/// <summary>
	/// Makes the type visible to COM. The empty public parameterless constructor lets COM clients
	/// create instances.
	/// </summary>
	[ComVisible(true)]
	public class FlagSet
	{
		public FlagSet()
		{
		}

		public bool FlagOne
		{
			get
			{
				return this.flagOne;
			}
			set
			{
				this.flagOne = value;
			}
		}

		public bool FlagTwo
		{
			get
			{
				return this.flagTwo;
			}
			set
			{
				this.flagTwo = value;
			}
		}

		public bool FlagThree
		{
			get
			{
				return this.flagThree;
			}
			set
			{
				this.flagThree = value;
			}
		}

		public bool FlagFour
		{
			get
			{
				return this.flagFour;
			}
			set
			{
				this.flagFour = value;
			}
		}

		public bool FlagFive
		{
			get
			{
				return this.flagFive;
			}
			set
			{
				this.flagFive = value;
			}
		}

		public bool FlagSix
		{
			get
			{
				return this.flagSix;
			}
			set
			{
				this.flagSix = value;
			}
		}

		public bool FlagSeven
		{
			get
			{
				return this.flagSeven;
			}
			set
			{
				this.flagSeven = value;
			}
		}

		public bool FlagEight
		{
			get
			{
				return this.flagEight;
			}
			set
			{
				this.flagEight = value;
			}
		}

		/// <summary>
		/// All eight backing fields start false, because the constructor sets none of them.
		/// </summary>
		private bool flagOne;

		private bool flagTwo;

		private bool flagThree;

		private bool flagFour;

		private bool flagFive;

		private bool flagSix;

		private bool flagSeven;

		private bool flagEight;
	}
}
