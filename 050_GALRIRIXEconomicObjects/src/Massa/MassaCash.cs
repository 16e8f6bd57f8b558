/*
 * Plain data record for a cash holding, with an amount, a unit, a cash type code and a bank
 * reference. CopyTo transfers these values, together with the inherited Number, Name and Note,
 * onto another IMassaCash. The importer uses it to fill a freshly added record.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Diagnostics;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.Massa
{
	#region Класс "Денежные средства"
	/// <summary>
	/// Для хранения информации о денежных средствах
	/// </summary>
    [DebuggerDisplay("{Name}")]
    public class MassaCash : Massa, IMassaCash
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_Amount;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_QuantityUnit;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int m_TypeCash;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object m_Bank;
        #region PBUG

        /// <summary>
        /// Reports MassaCash exactly, so the importer routes this record to AddMassaCash.
        /// </summary>
        public override Type Type
		{
			get{return typeof(MassaCash);}
		}

        public double Amount
        {
            get { return m_Amount; }
            set { m_Amount = value; }
        }

		public string QuantityUnit
        {
            get { return m_QuantityUnit; }
			set{m_QuantityUnit = value; }
		}

        public int TypeCash
        {
            get { return m_TypeCash; }
            set { m_TypeCash = value; }
        }

        public object Bank
        {
            get { return m_Bank; }
            set { m_Bank = value; }
        }
		#endregion

		#region Constructors
		public MassaCash()
		{}
		#endregion

		/// <summary>
		/// Writes each property into the target field by field with no checks. Bank is
		/// object-typed, so the value handed over is the same reference held here.
		/// </summary>
		public void CopyTo(IMassaCash massa)
		{
			massa.Number= Number;
			massa.Name= Name;
			massa.Amount= Amount;
			massa.QuantityUnit= QuantityUnit;
            massa.TypeCash = TypeCash;
			massa.Bank= Bank;
			massa.Note = Note;
		}
	}
	#endregion
}
