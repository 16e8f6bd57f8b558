/*
 * A RecordBase that adds a volume, a unit string, a measurement date, a sheet number, a copies
 * count and a coefficient. Every constructor chains to the four-argument one. Some setters here
 * share names with base setters but write this class's fields: Amount writes Volume, Path writes
 * Unit and Quantity writes Coefficient. Callers cast to RecordBase to reach the base members.
 */
using System;
using App.Csv;
using App.Access;
using App.Resources;

namespace App.Adapters2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class Measurement : RecordBase, IRecordInfo, IRecordSource, System.ICloneable
	{
		private double a_vol;
        private System.String a_calc_lst;
        private System.DateTime a_calc_date;
        private int a_record_sumr;
        private int a_sumr_level;
        private double a_norm_expl;
        
        public Measurement():this(System.String.Empty, System.String.Empty, 0)
        {
        }
        
        public Measurement(System.String objcode, System.String objname):this(objcode, objname, 0)
        {
        }

        public Measurement(System.String objcode, System.String objname, double resval):this(objcode, objname, resval, 0)
        {
        }

        /// <summary>
        /// The value is passed to the base, and the base quantity is set to 1. this.Quantity is a
        /// separate setter, so Coefficient stays 0.
        /// </summary>
        public Measurement(System.String objcode, System.String objname, double resval, double a_vol):base(objcode, objname, resval)
        {
            this.a_vol = a_vol;
            this.a_calc_lst = System.String.Empty;
            // Ticks 0 equals DateTime.MinValue, which MeasuredOn returns until a date is set.
            this.a_calc_date = new System.DateTime(0);
            base.Quantity(1d);
		}

		[System.Runtime.CompilerServices.SpecialName]
		public double Volume()
		{
			return this.a_vol;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  Amount(double value)
		{
			this.a_vol = value;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public System.String Unit()
		{
			return this.a_calc_lst;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  Path(System.String value)
		{
			// Rejects null with a NullReferenceException wrapping an ArgumentNullException. A
			// catch for ArgumentNullException alone will not catch it.
			if (value == null)
			{
				throw new System.NullReferenceException(StringTable.GetString23460(), new System.ArgumentNullException(StringTable.Oi()));
			}
			this.a_calc_lst = value;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public int SheetNumber()
		{
			return this.a_record_sumr;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  SheetNumber(int value)
		{
			this.a_record_sumr = value;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public System.DateTime MeasuredOn()
		{
			return this.a_calc_date;
		}

		[System.Runtime.CompilerServices.SpecialName]
		public void  MeasuredOn(System.DateTime value)
		{
			this.a_calc_date = value;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override SortField Owner()
		{
			return SortField.Name;
		}
		
		[System.Runtime.CompilerServices.SpecialName]
		public override System.String Comment()
		{
			return StringTable.CbZ();
		}

        [System.Runtime.CompilerServices.SpecialName]
        public int Copies()
        {
            return this.a_sumr_level;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Copies(int value)
        {
            this.a_sumr_level = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public double Coefficient()
        {
            return this.a_norm_expl;
        }

        /// <summary>
        /// Despite its name, this sets Coefficient, not the base quantity.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Quantity(double value)
        {
            this.a_norm_expl = value;
        }

        /// <summary>
        /// Shows the sheet number and the Unit string, which is the value stored by this class's
        /// Path.
        /// </summary>
        public override System.String ToString()
		{
			return System.String.Format(StringTable.GetString23461(), this.SheetNumber(), this.Unit());
		}
	}
}
