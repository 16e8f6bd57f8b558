/*
 * Plain data record for one fixed asset other than real estate, covering its classification,
 * identification, quantity, three prices, write-off details, status flags, a claim and sale
 * details. All state lives in private fields behind plain get/set properties with no checks. The
 * importer matches its exact Type, creates an empty target through AddMassaObject, and then calls
 * CopyTo to move the values across.
 */
using System;
using System.Windows;
using System.Windows.Forms;
using System.Diagnostics;
using GALRIRIX.Economic.Objects.Mock;

namespace GALRIRIX.Economic.Objects.Massa
{
	#region Класс "Объекты основных средств (кроме недвижимости)"
	/// <summary>
	/// Для хранения информации о "Объекты основных средств (кроме недвижимости)" (#J#)
	/// </summary>
    [DebuggerDisplay("{Name}")]
    public class MassaObject : Massa, IMassaObject
	{
        /// <summary>
        /// Group, SubGroup and Claim are typed as object, so they accept any value, and CopyTo
        /// hands the reference over as it is.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object m_Group;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object m_SubGroup;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_InventoryNumber;
        /// <summary>
        /// MadeYear and Quantity are nullable. Null marks an unknown year or quantity, which is
        /// distinct from zero, and CopyTo keeps that distinction.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int? m_MadeYear;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double? m_Quantity;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_QuantityUnit;
        /// <summary>
        /// The three prices are independent doubles; none of them is computed from another within
        /// this class.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_PriceBalance;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_PricePermanent;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_PriceEstimation;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsWriteOff;
        /// <summary>
        /// WriteOffDate and WriteOffReason are stored apart from the IsWriteOff flag, and nothing
        /// here keeps them consistent with it.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? m_WriteOffDate;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_WriteOffReason;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsExclude;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsAvailable;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsAtBalance;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_IsItemDeposit;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private object m_Claim;
        /// <summary>
        /// Sale details are a flag, a sale price, a contract number and an optional sale date. Like
        /// the write-off fields, no check here ties them together.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool m_ItemSold;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private double m_PriceSold;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string m_SoldContractNumber;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DateTime? m_SoldDate;
        #region PBUG

        /// <summary>
        /// Exact type used by the importer to pick the AddMassaObject branch.
        /// </summary>
        public override Type Type
		{
			get{return typeof(MassaObject);}
		}

		public object Group
        {
            get { return m_Group; }
			set{m_Group = value; }
		}

		public object SubGroup
        {
            get { return m_SubGroup; }
			set{m_SubGroup = value; }
		}

		public string InventoryNumber
        {
            get { return m_InventoryNumber; }
			set{m_InventoryNumber = value; }
		}

		public int? MadeYear
        {
            get { return m_MadeYear; }
			set{m_MadeYear = value; }
		}

		public double? Quantity
        {
            get { return m_Quantity; }
			set{m_Quantity = value; }
		}

		public string QuantityUnit
        {
            get { return m_QuantityUnit; }
			set{m_QuantityUnit = value; }
		}

		public double PriceBalance
        {
            get { return m_PriceBalance; }
			set{m_PriceBalance = value; }
		}

		public double PricePermanent
        {
            get { return m_PricePermanent; }
			set{ m_PricePermanent = value; }
		}

		public double PriceEstimation
        {
            get { return m_PriceEstimation; }
            set { m_PriceEstimation = value; }
		}

		public bool IsWriteOff
        {
            get { return m_IsWriteOff; }
			set{m_IsWriteOff = value; }
		}

		public DateTime? WriteOffDate
        {
            get { return m_WriteOffDate; }
			set{m_WriteOffDate = value; }
		}

		public string WriteOffReason
        {
            get { return m_WriteOffReason; }
			set{m_WriteOffReason = value; }
		}

		public bool IsExclude
        {
            get { return m_IsExclude; }
			set{m_IsExclude = value; }
		}

        public bool IsAvailable
        {
            get { return m_IsAvailable; }
			set{m_IsAvailable = value; }
		}

        public bool IsAtBalance
        {
            get { return m_IsAtBalance; }
            set { m_IsAtBalance = value; }
		}

		public bool IsItemDeposit
        {
            get { return m_IsItemDeposit; }
            set { m_IsItemDeposit = value; }
		}

		public object Claim
        {
            get { return m_Claim; }
			set{m_Claim = value; }
		}

		public bool ItemSold
        {
            get { return m_ItemSold; }
			set{m_ItemSold = value; }
		}

		public double PriceSold
        {
            get { return m_PriceSold; }
			set{m_PriceSold = value; }
		}

		public string SoldContractNumber
        {
            get { return m_SoldContractNumber; }
			set{m_SoldContractNumber = value; }
		}

		public DateTime? SoldDate
        {
            get { return m_SoldDate; }
			set{m_SoldDate = value; }
        }
		#endregion

		#region Constructors
		public MassaObject()
		{}
		#endregion

		/// <summary>
		/// Copies the listed properties onto the target one assignment at a time, starting with
		/// Group and SubGroup and ending with Note. Values are taken as they are, with no
		/// conversion or validation, and nullable values stay null.
		/// </summary>
		public void CopyTo(IMassaObject massa)
		{
			massa.Group= Group;
			massa.SubGroup= SubGroup;
			massa.Number= Number;
			massa.Name= Name;
			massa.InventoryNumber= InventoryNumber;
			massa.MadeYear= MadeYear;
			massa.Quantity= Quantity;
			massa.QuantityUnit= QuantityUnit;
			massa.PriceBalance= PriceBalance;
			massa.PricePermanent= PricePermanent;
			massa.PriceEstimation= PriceEstimation;
			// Write-off and status values follow; a null WriteOffDate is passed through as null.
			massa.WriteOffDate= WriteOffDate;
			massa.WriteOffReason= WriteOffReason;
			massa.IsExclude= IsExclude;
			massa.IsAvailable= IsAvailable;
			massa.IsAtBalance= IsAtBalance;
			// Claim is object-typed, so the target receives the same reference held here.
			massa.Claim= Claim;
			massa.PriceSold= PriceSold;
			massa.SoldContractNumber= SoldContractNumber;
			massa.SoldDate= SoldDate;
			massa.Note = Note;
		}
	}
	#endregion
}
