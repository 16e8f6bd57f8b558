/*
 * Sets up a data adapter for one table: the constructor passes the connection to the base adapter
 * and then builds every command the adapter uses. The insert, update and count statements are
 * assembled from string-table pieces around a fragment chosen by connection kind, so one class
 * serves OleDb and other connections. Only the insert and update commands get parameters here, one
 * per column, each mapped to a source column of the same name. The class keeps its own public
 * command fields beside the base adapter's commands, and both sets are filled in one pass.
 */
using DataSync;
using App.Data4;
using App.Resources;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;
using System.Data.Common;
using System.Runtime.InteropServices;

namespace App
{
	namespace Data2
	{
		[ComVisible(true)]
		public class RecordAdapter : global::DataSync.AdapterBase
		{
			
			#region Конструктор/Destructor

			/// <summary>
			/// The base constructor runs before this body, so Connection is already set when
			/// InitializeCommands reads it through GetProviderFragment.
			/// </summary>
			public RecordAdapter(ref IDbConnection connection):base(ref connection)
			{
				this.InitializeCommands();
			}

			/// <summary>
			/// Returns the first string-table fragment when the connection is OleDb and the second
			/// for any other kind. Interaction.IIf evaluates both branches before choosing and
			/// returns object, which is why Conversions.ToString wraps it.
			/// </summary>
			private string GetProviderFragment()
			{
				return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.cNh(), StringTable.CachedString16413()));
			}

			#endregion

			/// <summary>
			/// DebuggerStepThrough makes the debugger step over this method rather than into it.
			/// </summary>
			[global::System.Diagnostics.DebuggerStepThrough]
			private void InitializeCommands()
			{
				// Maps a source table name to the table name used in the DataSet, so filled rows
				// land in the mapped table.
				DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tI());
				// Assignments through this. go to the fields declared below, which hide the base
				// members of the same name; assignments through base. go to the base adapter's own
				// commands.
				this.SecondaryCommand = this.CreateCommand2(StringTable.CachedString16414());
				this.SelectCommand = this.CreateCommand2(StringTable.CachedString16415());
				base.SelectCommand = this.CreateCommand2(StringTable.CachedString16416());
				this.DeleteCommand = this.CreateCommand2(StringTable.CachedString16417());
				// The insert text is built around the provider fragment, so it differs between
				// OleDb and other connections.
				base.InsertCommand = this.CreateCommand2(StringTable.CachedString16418() + this.GetProviderFragment() + StringTable.CachedString16419());

				// Parameters are added in the order the statement expects; OleDb binds parameters
				// by position rather than by name, so reordering these lines would shift values
				// into the wrong placeholders.
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, StringTable.CachedString16420());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, StringTable.CachedString747());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Ks(), global::System.Data.DbType.String, 255, StringTable.Ks());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.Cmf(), global::System.Data.DbType.DateTime, 0, StringTable.Cmf());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bMZ(), global::System.Data.DbType.DateTime, 0, StringTable.bMZ());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16421(), global::System.Data.DbType.DateTime, 0, StringTable.CachedString16421());
				// This parameter is added with an explicit direction, a flag, two numbers and the
				// Current row version; the Double parameter below passes true, 18, 2 where this
				// Int32 one passes false, 10, 0.
				DbAdapterHelper.AddFullParameterNoValue(base.InsertCommand, StringTable.CachedString16422(), global::System.Data.DbType.Int32, 0, global::System.Data.ParameterDirection.Input, false, 10, 0, StringTable.CachedString16422(), global::System.Data.DataRowVersion.Current);
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.btf(), global::System.Data.DbType.String, 50, StringTable.btf());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16423(), global::System.Data.DbType.Boolean, 2, StringTable.CachedString16423());
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CachedString16424(), global::System.Data.DbType.Boolean, 2, StringTable.CachedString16424());
				DbAdapterHelper.AddFullParameterNoValue(base.InsertCommand, StringTable.CachedString16425(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, 18, 2, StringTable.CachedString16425(), global::System.Data.DataRowVersion.Current);
				DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.tP(), global::System.Data.DbType.Guid, 0, StringTable.tP());

				// Update uses the same fragment and the same columns as insert, apart from where
				// the first Guid parameter goes.
				base.UpdateCommand = this.CreateCommand2(StringTable.CachedString16426() + this.GetProviderFragment() + StringTable.CachedString16427());

				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString747(), global::System.Data.DbType.Guid, 0, StringTable.CachedString747());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Ks(), global::System.Data.DbType.String, 255, StringTable.Ks());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.Cmf(), global::System.Data.DbType.DateTime, 0, StringTable.Cmf());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bMZ(), global::System.Data.DbType.DateTime, 0, StringTable.bMZ());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16421(), global::System.Data.DbType.DateTime, 0, StringTable.CachedString16421());
				DbAdapterHelper.AddFullParameterNoValue(base.UpdateCommand, StringTable.CachedString16422(), global::System.Data.DbType.Int32, 0, global::System.Data.ParameterDirection.Input, false, 10, 0, StringTable.CachedString16422(), global::System.Data.DataRowVersion.Current);
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.btf(), global::System.Data.DbType.String, 50, StringTable.btf());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16423(), global::System.Data.DbType.Boolean, 2, StringTable.CachedString16423());
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16424(), global::System.Data.DbType.Boolean, 2, StringTable.CachedString16424());
				DbAdapterHelper.AddFullParameterNoValue(base.UpdateCommand, StringTable.CachedString16425(), global::System.Data.DbType.Double, 0, global::System.Data.ParameterDirection.Input, true, 18, 2, StringTable.CachedString16425(), global::System.Data.DataRowVersion.Current);
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.tP(), global::System.Data.DbType.Guid, 0, StringTable.tP());
				// The Guid parameter that comes first for insert is added last for update, after
				// all column values.
				DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CachedString16420(), global::System.Data.DbType.Guid, 0, StringTable.CachedString16420());
				// These three assignments fill the hiding fields, not the base insert, delete and
				// update commands configured above.
				this.InsertCommand = this.CreateCommand2(StringTable.CachedString16428());
				base.DeleteCommand = this.CreateCommand2(StringTable.CachedString16429());
				this.UpdateCommand = this.CreateCommand2(StringTable.CachedString16430());
				// The count statement contains the provider fragment twice and gets no parameters
				// here.
				this.CountCommand = this.CreateCommand2(StringTable.CachedString16431() + this.GetProviderFragment() + StringTable.CachedString16432() + this.GetProviderFragment() + StringTable.CachedString16433());
			}
			/// <summary>
			/// Declared with new, so code holding a RecordAdapter reads these fields, while code
			/// holding the base type reads the base members.
			/// </summary>
			public new IDbCommand InsertCommand;

			public new IDbCommand SelectCommand;

			public new IDbCommand UpdateCommand;

			public new IDbCommand DeleteCommand;

			/// <summary>
			/// Has no base counterpart; InitializeCommands sets it without parameters.
			/// </summary>
			public IDbCommand CountCommand;
		}
	}

}
