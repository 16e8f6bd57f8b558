/*
 * Builds the SQL commands a suggestion table adapter uses over one connection. The constructor
 * stores the connection handed back by the base, then calls InitCommands, which creates each
 * command from that connection and adds parameters only to the insert and update commands. The
 * lookup and list commands get text but no parameters and are reached through their own
 * properties.
 */
using System.Data;
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using DataSync;

namespace App.Data
{
    [ComVisible(true)]
    public class SuggestionAdapter : AdapterBase
    {
        private IDbConnection dbConnection;

        private IDbCommand lookupCommand;

        private IDbCommand listCommand;

        public IDbConnection DbConnection
        {
            get
            {
                return dbConnection;
            }
        }

        public IDbCommand LookupCommand
        {
            get
            {
                return lookupCommand;
            }
            set
            {
                lookupCommand = value;
            }
        }

        public IDbCommand ListCommand
        {
            get
            {
                return listCommand;
            }
            set
            {
                listCommand = value;
            }
        }

        public SuggestionAdapter(IDbConnection connection)
            : base(ref connection)
        {
            // This is set before InitCommands runs because each command there is created through
            // DbConnection. It holds the connection as it stands after the base constructor, which
            // receives it by ref.
            dbConnection = connection;
            InitCommands();
        }

        /// <summary>
        /// Nothing guards this public method, so a second call creates new command objects in place
        /// of the earlier ones and adds the table mapping again.
        /// </summary>
        public void InitCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.aSu());
            SecondaryCommand = DbConnection.CreateCommand();
            SecondaryCommand.CommandText = StringTable.DSa();
            ListCommand = DbConnection.CreateCommand();
            ListCommand.CommandText = StringTable.DSB();
            InsertCommand = DbConnection.CreateCommand();
            InsertCommand.CommandText = StringTable.DSb();
            // The insert binds the Guid parameter first, but the update binds it last. With
            // providers that bind by position, each order must match the placeholders in its own
            // command text.
            DbAdapterHelper.AddSizedParameter(InsertCommand, StringTable.aRb(), DbType.Guid, 0, StringTable.aRc());
            DbAdapterHelper.AddSizedParameter(InsertCommand, StringTable.DSC(), DbType.String, -1, StringTable.DSc());
            DbAdapterHelper.AddSizedParameter(InsertCommand, StringTable.vc(), DbType.Boolean, 0, StringTable.PL());
            LookupCommand = DbConnection.CreateCommand();
            LookupCommand.CommandText = StringTable.DSD();
            UpdateCommand = DbConnection.CreateCommand();
            UpdateCommand.CommandText = StringTable.DSd();
            DbAdapterHelper.AddSizedParameter(UpdateCommand, StringTable.DSC(), DbType.String, -1, StringTable.DSc());
            DbAdapterHelper.AddSizedParameter(UpdateCommand, StringTable.vc(), DbType.Boolean, 0, StringTable.PL());
            DbAdapterHelper.AddSizedParameter(UpdateCommand, StringTable.aRb(), DbType.Guid, 0, StringTable.aRc());
            DeleteCommand = DbConnection.CreateCommand();
            DeleteCommand.CommandText = StringTable.DSE();
        }
    }
}
