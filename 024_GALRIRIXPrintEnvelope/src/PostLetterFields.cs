/*
 * Stores a letter's postal values as plain get/set properties over private fields. The numbers
 * default to zero and the strings to null, and nothing is validated or derived.
 */
namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// A single instance serves both interfaces it implements.
	/// </summary>
	public class PostLetterFields : IPostLetterFields, ILetterFields
    {
		#region fields
		private double _Weight;
		private double _Price;
		private double _FeeForShipping;
		private double _AmountOfCOD;
		private string _SpecialNote;
        private string _PostalNumber;
		#endregion
		
		public double Weight {
			get{ return _Weight; }
			set{ _Weight = value; }
		}

		public double Price {
			get{ return _Price; }
			set{ _Price = value; }
		}

		public double FeeForShipping {
			get{ return _FeeForShipping; }
			set{ _FeeForShipping = value; }
		}

		public double AmountOfCOD {
			get{ return this._AmountOfCOD; }
			set{ this._AmountOfCOD = value; }
		}

		public string SpecialNote {
			get{ return this._SpecialNote; }
			set{ this._SpecialNote = value; }
		}

        public string PostalNumber {
            get { return this._PostalNumber; }
            set { this._PostalNumber = value; }
        }
	}
}
