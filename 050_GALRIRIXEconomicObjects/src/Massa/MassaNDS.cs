/*
 * Plain data record holding a single VAT amount on top of Number and Name. CopyTo writes those
 * three values and Note onto another IMassaNDS, and the importer calls it right after AddMassaNDS
 * creates the target.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Diagnostics;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.Massa
{
	#region Класс "НДС"
	/// <summary>
	/// Для хранения информации о НДС
	/// </summary>
    [DebuggerDisplay("{Name}")]
    public class MassaNDS : Massa, IMassaNDS
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_Amount;
		#region PBUG

		public override Type Type
		{
			get{return typeof(MassaNDS);}
		}
		
		public double Amount
        {
            get { return m_Amount; }
			set{m_Amount = value; }
		}

        #endregion

		#region Constructors
		public MassaNDS()
		{}
		#endregion

		public void CopyTo(IMassaNDS massa)
		{
			massa.Number= Number;
			massa.Name= Name;
			massa.Amount= Amount;
			massa.Note = Note;
		}
	}
	#endregion
}
