/*
 * Sets up a data adapter for one mapped table. The constructor builds every command once, from
 * command texts held in StringTable, and registers the parameters that the insert and update
 * commands bind. The base select, insert, update and delete commands serve DataAdapter loads and
 * saves. SecondaryCommand, WriteCommand and a separate filtered select are stored for other
 * callers. Several texts are completed by appending the literal 3, converted to text, to a
 * StringTable entry.
 */
using DataSync;
using App.Data4;
using App.Resources;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Runtime.InteropServices;

namespace App.Data
{
    /// <summary>
    /// ComVisible(true) exposes this class and its public members, including the hiding
    /// SelectCommand, to COM clients.
    /// </summary>
    [ComVisible(true)]
	public class FilteredQueryAdapter : AdapterBase
    {
		/// <summary>
		/// Backs the hiding SelectCommand and holds the filtered select built last in the
		/// constructor; it is a different command from base.SelectCommand.
		/// </summary>
		private IDbCommand _selectFiltered;
		
		/// <summary>
		/// Declared with new, so a reference typed as FilteredQueryAdapter reads the filtered
		/// select, while a reference typed as AdapterBase still gets the base select.
		/// </summary>
		public new virtual IDbCommand SelectCommand 
		{
			get { return this._selectFiltered; }
			set { this._selectFiltered = value; }
		}
		
		public FilteredQueryAdapter(ref System.Data.IDbConnection connection) : base(ref connection)
        {
			// Maps the source table named by StringTable.ui to the dataset table named by
			// StringTable.ast, so DataAdapter fills and updates use the mapped name.
			DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.ast());
						
			//
			// SelectCommand
			//
			base.SelectCommand = base.CreateCommand2(StringTable.DOn() + Conversions.ToString(3) + StringTable.DOO());
			// Uses the same prefix and number as the base select but leaves off its
			// StringTable.DOO suffix.
			this.SecondaryCommand = base.CreateCommand2(StringTable.DOn() + Conversions.ToString(3));
            //
            // InsertCommand
            //
            base.InsertCommand = base.CreateCommand2(StringTable.DOo() + Conversions.ToString(3) + StringTable.DOP());
            // Each call passes a name, a DbType, a size and the same StringTable entry again as
            // its last argument. If the provider binds by position, this order must match the
            // insert text.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.alK(), DbType.Guid, 0, StringTable.alK());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.alK(), DbType.Guid, 0, StringTable.alK());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString747(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.abA(), DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bLc(), DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.abB(), DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aJi(), DbType.Double, 4, StringTable.aJi());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.DdS(), DbType.String, 255, StringTable.DdS());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.tP(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.vY(), DbType.String, 0, StringTable.vY());
            //
            // UpdateCommand
            //
            base.UpdateCommand = base.CreateCommand2(StringTable.DOp());
            // Repeats the insert's data parameters with the same types and sizes. It drops the
            // leading Guid entries and puts alK last, after all the values.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.abA(), DbType.String, 50, StringTable.abA());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bLc(), DbType.String, 255, StringTable.bLc());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.abB(), DbType.DateTime, 0, StringTable.abB());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aJi(), DbType.Double, 4, StringTable.aJi());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.DdS(), DbType.String, 255, StringTable.DdS());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.tP(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.vY(), DbType.String, 0, StringTable.vY());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.alK(), DbType.Guid, 0, StringTable.alK());
            //
            // DeleteCommand
            //
            base.DeleteCommand = base.CreateCommand2(StringTable.DdT());
            // Like SecondaryCommand, WriteCommand is only stored here. The assignment that follows
            // sets the hiding SelectCommand, not base.SelectCommand.
            this.WriteCommand = base.CreateCommand2(StringTable.DOQ() + Conversions.ToString(3));
			
			//
			// SelectFiltered
			//
			this.SelectCommand = base.CreateCommand2(StringTable.DOq() + Conversions.ToString(3));
		}
	}
}
