/*
 * Keeps a debtor data set, whose row 0 is the debtor, together with a DebtorModel parsed from that
 * row's JSON column, and forwards create, update and delete to DeptorBO. Each constructor with an
 * argument first runs the parameterless one, which builds a set with a fresh row, then replaces
 * the set and parses again.
 */
using System;
using System.Data;
using System.Diagnostics.CodeAnalysis;
using log4net;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Model.Base;
using OBVEVO.Domain.FA.PhysBanruptcyDoc;
using System.Web.Script.Serialization;

namespace OBVEVO.Model.Debtors
{
	public class DebtorAdapter : BaseAdapter
	{
		// fields
		protected ILog _log = LogManager.GetLogger(typeof(DebtorAdapter));
		private readonly DeptorDS deptor = null;
		private DebtorModel jsonModel;
		private readonly JavaScriptSerializer _ser = new JavaScriptSerializer();

		public DebtorAdapter()
		{
			deptor = new DeptorDS();
			deptor.Deptor.AddDeptorRow(DeptorBO.NewDeptorRow(deptor));
			setModel(Json);
		}
		/// <summary>
		/// The set built by the chained constructor is dropped once deptor is replaced; setModel
		/// then parses the loaded row's JSON.
		/// </summary>
		public DebtorAdapter(Guid debtorId) : this()
		{
			deptor = DeptorBO.GetById(debtorId);
			setModel(Json);
		}
		public DebtorAdapter(DeptorDS debtorDS) : this()
		{
			deptor = debtorDS;
			setModel(Json);
		}
		public DebtorAdapter(DeptorDS.DeptorRow debtorRow) : this()
		{
			deptor = new DeptorDS();
			deptor.Deptor.ImportRow(debtorRow);
			setModel(Json);
		}

		//properties
		private DeptorDS.DeptorRow _debtorRow
		{
			get { return deptor.Deptor[0]; }
		}

		#region "public methods"
		public void UpdateToDB()
		{
			DeptorBO.Update(deptor);
		}
		public void CreateToDB()
		{
			DeptorBO.Create(deptor);
		}
		public void DeleteToDB()
		{
			DeptorBO.Delete(_debtorRow.deptor_id);
		}
		public override DataTable GetTable()
		{
			return deptor.Deptor;
		}
		#endregion "public methods"

		#region "properties"
		public Guid DebtorID
		{
			get { return _debtorRow.deptor_id; }
		}
		public string Json
		{
			get { return _debtorRow.IsjsonNull() ? null : _debtorRow.json; }
			// Parsing runs before the row is written, so JSON that fails to deserialize leaves the
			// row unchanged; null clears the model.
			set { setModel(value); _debtorRow.json = value; }
		}
		#endregion "properties"

		#region "private methods"

		private void setModel(string jsonText)
		{
			jsonModel = jsonText == null ? null : _ser.Deserialize<DebtorModel>(jsonText);
		}

		#endregion "private methods"
	} // end of class DebtorAdapter
} // end of namespace OBVEVO.Model.Debtors
