/*
 * Reads and writes one mapped table through a wide set of commands, all created once in the
 * constructor from StringTable texts. The base select, insert, update and delete serve DataAdapter
 * fills and saves, and the insert and update lists bind many typed, sized parameters.
 * SecondaryCommand, WriteCommand and three more selects are stored alongside. Those three sit
 * behind SelectCommand, InsertCommand and UpdateCommand, which are redeclared with new, so
 * this.InsertCommand is a select and not the base insert. Four public methods return further
 * commands on demand.
 */
using DataSync;
using App.Data4;
using App.Resources;
using System;
using System.Data;
using System.Text;
using System.Runtime.InteropServices;

namespace App.Data
{
    /// <summary>
    /// ComVisible(true) exposes the hiding properties and the four command factory methods to COM
    /// clients as declared here.
    /// </summary>
    [ComVisible(true)]
	public class RecordAdapter : AdapterBase
    {
		/// <summary>
		/// Holds the command the constructor labels selectByNameCount; it is read and written only
		/// through the hiding SelectCommand.
		/// </summary>
		private IDbCommand _selectByNameCount;
		/// <summary>
		/// Holds the command labelled selectByFileStorage, which is exposed under the name
		/// InsertCommand although the constructor builds it as a select.
		/// </summary>
		private IDbCommand _selectByFileStorage;
		/// <summary>
		/// Holds the command labelled selectByEfrsbNumber, which is exposed under the name
		/// UpdateCommand.
		/// </summary>
		private IDbCommand _selectByEfrsbNumber;
		
		/// <summary>
		/// Because of new, a reference typed as RecordAdapter returns _selectByNameCount, while a
		/// reference typed as AdapterBase still returns the base select used for fills. Which
		/// command a caller gets depends on the declared type of its reference.
		/// </summary>
		public new virtual IDbCommand SelectCommand
		{
			get
			{
				return this._selectByNameCount;
			}
			set
			{
				this._selectByNameCount = value;
			}
		}

		/// <summary>
		/// Returns the selectByFileStorage command; the insert that carries the long parameter list
		/// is base.InsertCommand.
		/// </summary>
		public new virtual IDbCommand InsertCommand
		{
			get
			{
				return this._selectByFileStorage;
			}
			set
			{
				this._selectByFileStorage = value;
			}
		}

		/// <summary>
		/// Returns the selectByEfrsbNumber command; the parameterised update is base.UpdateCommand.
		/// </summary>
		public new virtual IDbCommand UpdateCommand
		{
			get
			{
				return this._selectByEfrsbNumber;
			}
			set
			{
				this._selectByEfrsbNumber = value;
			}
		}
		
		/// <summary>
		/// Builds every command once per adapter. The base insert and update get their parameter
		/// lists here. No parameters are added here to SecondaryCommand, WriteCommand or the three
		/// hiding selects, so any values they take must be bound by whoever runs them.
		/// </summary>
		public RecordAdapter(ref System.Data.IDbConnection connection) : base(ref connection)
        {
			// Maps the source table named by StringTable.ui to the dataset table named by
			// StringTable.arw for DataAdapter fills and updates.
			DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.arw());
						
			//
			// SelectCommand
			//
			base.SelectCommand = base.CreateCommand2(StringTable.DOR());
			//
			// QuickSelectCommand
			//
            this.SecondaryCommand = base.CreateCommand2(StringTable.DOr());
            //
            // InsertCommand
            //
            base.InsertCommand = base.CreateCommand2(StringTable.DOS());
            // The local alias only shortens the calls below; every parameter goes onto
            // base.InsertCommand itself.
            IDbCommand insert = base.InsertCommand;
            // Each insert parameter passes a second StringTable entry as its last argument. That
            // entry is the name the update list below binds. For example, aDL here pairs with
            // LocalText705, and the update uses LocalText705 as both name and last argument. Keep
            // the pairs aligned when changing either list.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.CachedString746(), DbType.Guid, 0, StringTable.CachedString748());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.aDL(), DbType.String, 50, StringTable.LocalText705());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.acx(), DbType.String, 50, StringTable.LocalText704());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.aDl(), DbType.String, 50, StringTable.LocalText706());
            // This Boolean carries size 2, and Doa further down is an Int32 with size 6. The other
            // Boolean, Int32, DateTime, Guid and Binary entries in this list pass 0.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.CFo(), DbType.Boolean, 2, StringTable.air());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOs(), DbType.String, 100, StringTable.aMc());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOT(), DbType.String, 6, StringTable.aMC());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOt(), DbType.String, 100, StringTable.aMD());
            // String sizes run from 4 to 1000 in this list. Several string entries further down
            // pass 0 instead of a length.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.CFr(), DbType.String, 255, StringTable.acJ());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.cbF(), DbType.String, 25, StringTable.aiR());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.cbf(), DbType.String, 25, StringTable.aiq());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.cbg(), DbType.String, 25, StringTable.aiQ());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.cbG(), DbType.String, 50, StringTable.aiS());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.adO(), DbType.String, 4, StringTable.acG());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.ado(), DbType.String, 6, StringTable.acg());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.cbn(), DbType.String, 255, StringTable.acH());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOU(), DbType.String, 10, StringTable.aip());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOu(), DbType.DateTime, 0, StringTable.bmQ());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOV(), DbType.String, 255, StringTable.aME());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOv(), DbType.String, 255, StringTable.aMd());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOW(), DbType.String, 100, StringTable.aMF());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOw(), DbType.String, 6, StringTable.aMe());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOX(), DbType.String, 100, StringTable.aMf());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOx(), DbType.String, 255, StringTable.aMG());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOY(), DbType.String, 255, StringTable.aMg());
            // When a provider enforces Size on strings, a value longer than 1000 characters here,
            // or longer than the size given for any other entry, can be cut or rejected when the
            // command runs.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOy(), DbType.String, 1000, StringTable.bSa());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOZ(), DbType.String, 1000, StringTable.bSA());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DOz(), DbType.String, 50, StringTable.DoA());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Doa(), DbType.Int32, 6, StringTable.aMJ());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.acy(), DbType.String, 12, StringTable.LocalText702());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.CFP(), DbType.String, 14, StringTable.aiJ());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoB(), DbType.String, 255, StringTable.aMh());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dob(), DbType.String, 12, StringTable.aMI());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoC(), DbType.String, 15, StringTable.aMi());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Doc(), DbType.String, 50, StringTable.DoD());
            // A Binary parameter with size 0, so no length is set from here; DoZ further down is
            // the same.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dod(), DbType.Binary, 0, StringTable.DoE());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Doe(), DbType.String, 32, StringTable.DoF());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dof(), DbType.String, 0, StringTable.DoG());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.alZ(), DbType.String, 25, StringTable.Dog());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoH(), DbType.String, 25, StringTable.Doh());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoI(), DbType.String, 0, StringTable.Doi());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.aMb(), DbType.String, 255, StringTable.Cwy());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoJ(), DbType.String, 25, StringTable.Doj());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoK(), DbType.String, 0, StringTable.Dok());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoL(), DbType.String, 50, StringTable.Dol());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoM(), DbType.String, 0, StringTable.Dom());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoN(), DbType.String, 0, StringTable.Don());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoO(), DbType.String, 0, StringTable.Doo());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoP(), DbType.DateTime, 0, StringTable.Dop());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoQ(), DbType.DateTime, 0, StringTable.Doq());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoR(), DbType.String, 0, StringTable.Dor());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.yW(), DbType.Boolean, 0, StringTable.DoS());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.yw(), DbType.Boolean, 0, StringTable.Dos());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.yX(), DbType.Int32, 0, StringTable.DoT());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dot(), DbType.String, 50, StringTable.DoU());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dou(), DbType.String, 0, StringTable.DoV());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dov(), DbType.String, 50, StringTable.DoW());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dow(), DbType.String, 0, StringTable.DoX());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Dox(), DbType.String, 0, StringTable.DoY());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.Doy(), DbType.String, 0, StringTable.brx());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DoZ(), DbType.Binary, 0, StringTable.Doz());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPA(), DbType.String, 0, StringTable.DPa());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPB(), DbType.String, 0, StringTable.DPb());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPC(), DbType.String, 50, StringTable.DPc());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPD(), DbType.Boolean, 0, StringTable.DPd());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPE(), DbType.DateTime, 0, StringTable.DPe());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPF(), DbType.Boolean, 0, StringTable.DPf());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPG(), DbType.String, 255, StringTable.DPg());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPH(), DbType.String, 25, StringTable.DPh());
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPI(), DbType.String, 10, StringTable.DPi());
            // Ends the insert list. The update list follows nearly the same sequence but moves and
            // adds entries, so positions differ between the two lists.
            DbAdapterHelper.AddSizedParameter(insert, StringTable.DPJ(), DbType.String, 0, StringTable.DPj());
            //
            // updateCommand
            //
            base.UpdateCommand = base.CreateCommand2(StringTable.DPK());
            // The update names each parameter by the insert list's last-argument entry. It adds
            // BbL, aMH and aiN, which the insert lacks, and closes with the key entry DeJ.
            IDbCommand update = base.UpdateCommand;
            // The insert's first parameter, CachedString746 paired with CachedString748, has no
            // counterpart at the start here. That pairing reappears only as the last update
            // parameter.
            DbAdapterHelper.AddSizedParameter(update, StringTable.LocalText705(), DbType.String, 50, StringTable.LocalText705());
            DbAdapterHelper.AddSizedParameter(update, StringTable.LocalText704(), DbType.String, 50, StringTable.LocalText704());
            DbAdapterHelper.AddSizedParameter(update, StringTable.LocalText706(), DbType.String, 50, StringTable.LocalText706());
            DbAdapterHelper.AddSizedParameter(update, StringTable.air(), DbType.Boolean, 2, StringTable.air());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMc(), DbType.String, 100, StringTable.aMc());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMC(), DbType.String, 6, StringTable.aMC());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMD(), DbType.String, 100, StringTable.aMD());
            DbAdapterHelper.AddSizedParameter(update, StringTable.acJ(), DbType.String, 255, StringTable.acJ());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiR(), DbType.String, 25, StringTable.aiR());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiq(), DbType.String, 25, StringTable.aiq());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiQ(), DbType.String, 25, StringTable.aiQ());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiS(), DbType.String, 50, StringTable.aiS());
            DbAdapterHelper.AddSizedParameter(update, StringTable.acG(), DbType.String, 4, StringTable.acG());
            DbAdapterHelper.AddSizedParameter(update, StringTable.acg(), DbType.String, 6, StringTable.acg());
            DbAdapterHelper.AddSizedParameter(update, StringTable.acH(), DbType.String, 255, StringTable.acH());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aip(), DbType.String, 10, StringTable.aip());
            DbAdapterHelper.AddSizedParameter(update, StringTable.bmQ(), DbType.DateTime, 0, StringTable.bmQ());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aME(), DbType.String, 255, StringTable.aME());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMF(), DbType.String, 100, StringTable.aMF());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMe(), DbType.String, 6, StringTable.aMe());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMf(), DbType.String, 100, StringTable.aMf());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMG(), DbType.String, 255, StringTable.aMG());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMg(), DbType.String, 255, StringTable.aMg());
            DbAdapterHelper.AddSizedParameter(update, StringTable.bSa(), DbType.String, 1000, StringTable.bSa());
            DbAdapterHelper.AddSizedParameter(update, StringTable.bSA(), DbType.String, 1000, StringTable.bSA());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoA(), DbType.String, 50, StringTable.DoA());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMJ(), DbType.Int32, 6, StringTable.aMJ());
            DbAdapterHelper.AddSizedParameter(update, StringTable.LocalText702(), DbType.String, 12, StringTable.LocalText702());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiJ(), DbType.String, 14, StringTable.aiJ());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMh(), DbType.String, 255, StringTable.aMh());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMI(), DbType.String, 12, StringTable.aMI());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMi(), DbType.String, 15, StringTable.aMi());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoD(), DbType.String, 50, StringTable.DoD());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoE(), DbType.Binary, 0, StringTable.DoE());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoF(), DbType.String, 32, StringTable.DoF());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoG(), DbType.String, 0, StringTable.DoG());
            // aMd sits here, after DoG, while in the insert list its partner DOv follows DOV. If
            // the provider binds by position, this order must match the update text, not the
            // insert list.
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMd(), DbType.String, 255, StringTable.aMd());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dog(), DbType.String, 25, StringTable.Dog());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doh(), DbType.String, 25, StringTable.Doh());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doi(), DbType.String, 0, StringTable.Doi());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Cwy(), DbType.String, 255, StringTable.Cwy());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doj(), DbType.String, 25, StringTable.Doj());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dok(), DbType.String, 0, StringTable.Dok());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dol(), DbType.String, 50, StringTable.Dol());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dom(), DbType.String, 0, StringTable.Dom());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Don(), DbType.String, 0, StringTable.Don());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doo(), DbType.String, 0, StringTable.Doo());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dop(), DbType.DateTime, 0, StringTable.Dop());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doq(), DbType.DateTime, 0, StringTable.Doq());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dor(), DbType.String, 0, StringTable.Dor());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoS(), DbType.Boolean, 0, StringTable.DoS());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Dos(), DbType.Boolean, 0, StringTable.Dos());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoT(), DbType.Int32, 0, StringTable.DoT());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoU(), DbType.String, 50, StringTable.DoU());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoV(), DbType.String, 0, StringTable.DoV());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoW(), DbType.String, 50, StringTable.DoW());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoX(), DbType.String, 0, StringTable.DoX());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DoY(), DbType.String, 0, StringTable.DoY());
            DbAdapterHelper.AddSizedParameter(update, StringTable.brx(), DbType.String, 0, StringTable.brx());
            DbAdapterHelper.AddSizedParameter(update, StringTable.Doz(), DbType.Binary, 0, StringTable.Doz());
            // BbL is a Guid parameter with no counterpart in the insert list.
            DbAdapterHelper.AddSizedParameter(update, StringTable.BbL(), DbType.Guid, 0, StringTable.BbL());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPa(), DbType.String, 0, StringTable.DPa());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPb(), DbType.String, 0, StringTable.DPb());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPc(), DbType.String, 50, StringTable.DPc());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPd(), DbType.Boolean, 0, StringTable.DPd());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPe(), DbType.DateTime, 0, StringTable.DPe());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPf(), DbType.Boolean, 0, StringTable.DPf());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPg(), DbType.String, 255, StringTable.DPg());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPh(), DbType.String, 25, StringTable.DPh());
            // aMH (DateTime) and aiN (String, 255) likewise appear only in the update list.
            DbAdapterHelper.AddSizedParameter(update, StringTable.aMH(), DbType.DateTime, 0, StringTable.aMH());
            DbAdapterHelper.AddSizedParameter(update, StringTable.aiN(), DbType.String, 255, StringTable.aiN());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPi(), DbType.String, 10, StringTable.DPi());
            DbAdapterHelper.AddSizedParameter(update, StringTable.DPj(), DbType.String, 0, StringTable.DPj());
            // The key comes after all values and reuses CachedString748 as its last argument, the
            // same entry the insert's first Guid parameter uses.
            DbAdapterHelper.AddSizedParameter(update, StringTable.DeJ(), DbType.Guid, 0, StringTable.CachedString748());
            //
            // DeleteCommand
            //
            base.DeleteCommand = base.CreateCommand2(StringTable.DPk());
            // The three assignments after WriteCommand set the hiding properties, not the base
            // commands configured above.
            this.WriteCommand = base.CreateCommand2(StringTable.DPL());
            //
            // selectByNameCount
            //
            this.SelectCommand = base.CreateCommand2(StringTable.DPl());

            //
            // selectByFileStorage
            //
            this.InsertCommand = base.CreateCommand2(StringTable.DPM());

            //
            // selectByEfrsbNumber
            //
            this.UpdateCommand = base.CreateCommand2(StringTable.DPm());
		}

		/// <summary>
		/// Returns a parameterless command over StringTable.DPN. Nothing here stores it; each call
		/// asks CreateCommand2 again.
		/// </summary>
		public IDbCommand CreateSelectCommand()
		{
			string mySqlCmd = StringTable.DPN();
			return base.CreateCommand2(mySqlCmd);
		}

		/// <summary>
		/// Chooses the text by the kind of this adapter's connection. Npgsql connections get
		/// StringTable.DPn, and every other kind gets StringTable.DPO.
		/// </summary>
		public IDbCommand BuildSelectCommand()
		{
			// Receives exactly one append, so the command text is the chosen entry unchanged.
			StringBuilder mySqlCmd = new StringBuilder();
			if(DbConnectionManager.GetConnectionKind(this.Connection) == DbConnectionManager.ConnectionKind.Npgsql)
			{
				mySqlCmd.Append(StringTable.DPn());
			}
			else
			{
				mySqlCmd.Append(StringTable.DPO());
			}
            return base.CreateCommand2(mySqlCmd.ToString());
		}

		/// <summary>
		/// Binds id as a Guid under the CachedString746 name. The insert list and ManagerAdapter's
		/// HasMatch and Remove use the same name for their first Guid.
		/// </summary>
		public IDbCommand CreateSelectByIdCommand(Guid id)
		{
			string mySqlCmd = StringTable.DPo();
			// Each call gets a command from CreateCommand2 and adds its parameter to that command;
			// nothing is cached between calls.
			IDbCommand myCommand = base.CreateCommand2(mySqlCmd);
			DbAdapterHelper.AddParameter(myCommand, StringTable.CachedString746(), id, DbType.Guid);
			return myCommand;
		}

		/// <summary>
		/// Binds name under DPB, the name the insert list pairs with DPb, and id under
		/// CachedString746.
		/// </summary>
		public IDbCommand CreateSelectByNameAndIdCommand(string name, Guid id)
		{
			string mySqlCmd = StringTable.DPP();
			IDbCommand myCommand = base.CreateCommand2(mySqlCmd);
			// name goes through RecordHelper.ToDbValue before binding, while id is passed as is
			// with DbType.Guid.
			DbAdapterHelper.AddParameter(myCommand, StringTable.DPB(), RecordHelper.ToDbValue(name), DbType.String);
			DbAdapterHelper.AddParameter(myCommand, StringTable.CachedString746(), id, DbType.Guid);
			return myCommand;
		}
	}
}
