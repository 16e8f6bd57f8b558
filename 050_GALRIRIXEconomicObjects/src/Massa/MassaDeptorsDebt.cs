/*
 * Plain data record for one receivable: the debtor's name, address and INN, the owed amount, an
 * optional date, an assessed value and an exclusion flag. CopyTo pushes all of these, plus Number,
 * Name and Note, onto another IMassaDeptorsDebt. The importer calls it after AddMassaDeptorsDebt
 * has created the empty target.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Diagnostics;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.Massa
{
	#region Класс "Дебиторская задолженность"
	/// <summary>
	/// Для хранения информации о дебиторской задолженности
	/// </summary>
    [DebuggerDisplay("{Name}")]
    public class MassaDeptorsDebt : Massa, IMassaDeptorsDebt
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_Debitor;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_DebitorAddress;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_INN;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_Amount;
        /// <summary>
        /// Null means no date is recorded, and CopyTo passes null through unchanged.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? m_Date;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_AssessedValue;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsExclude;
        #region PBUG

        /// <summary>
        /// Exact type checked by the importer to route this record to AddMassaDeptorsDebt.
        /// </summary>
        public override Type Type
		{
			get{return typeof(MassaDeptorsDebt);}
		}

        public string Debitor
        {
            get { return m_Debitor; }
			set{m_Debitor = value; }
		}

        public string DebitorAddress
        {
            get { return m_DebitorAddress; }
			set{m_DebitorAddress = value; }
		}

        public string INN
        {
            get { return m_INN; }
			set{m_INN = value; }
		}

		public double Amount
        {
            get { return m_Amount; }
			set{m_Amount = value; }
		}

		public DateTime? Date
        {
            get { return m_Date; }
			set{m_Date = value; }
		}

        /// <summary>
        /// Stored separately from Amount; nothing in this class derives one value from the other.
        /// </summary>
        public double AssessedValue
        {
            get { return m_AssessedValue; }
			set{m_AssessedValue = value; }
		}

        public bool IsExclude
        {
            get { return m_IsExclude; }
			set{m_IsExclude = value; }
		}
		#endregion

		#region Constructors
		public MassaDeptorsDebt()
		{}
		#endregion

		/// <summary>
		/// Plain field-by-field assignment with no validation, so a null Debitor or INN or a
		/// negative Amount reaches the target as it is.
		/// </summary>
		public void CopyTo(IMassaDeptorsDebt massa)
		{
			massa.Number= Number;
			massa.Name= Name;
			massa.Debitor= Debitor;
			massa.DebitorAddress= DebitorAddress;
			massa.INN= INN;
			massa.Amount= Amount;
			massa.Date= Date;
			massa.AssessedValue= AssessedValue;
			massa.IsExclude= IsExclude;
			massa.Note = Note;
		}
	}
	#endregion
}
