/*
 * Prepares the SQL commands for the MassiveRegister table. The base adapter's delete, insert and
 * update commands are filled once, with the insert text chosen by provider. The public properties
 * build separate commands through CreateCommand2 on each read.
 */
using System.Data;
using App.DocumentScanning;
using App.Resources;
using DataSync;

namespace App.Data3
{
    public class MassiveRegisterCommands : AdapterBase
    {
        public const string TableName = "MassiveRegister";

        public readonly IDbConnection Connection3;

        /// <summary>
        /// The base constructor takes the connection by ref, so Connection3 keeps whatever
        /// reference the base left in it.
        /// </summary>
        public MassiveRegisterCommands(IDbConnection aConnection) : base(ref aConnection)
        {
            Connection3 = aConnection;
            InitializeCommands();
        }

        private void InitializeCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.EbS());
            base.DeleteCommand = Connection.CreateCommand();
            base.DeleteCommand.CommandText = StringTable.Ebs();
            base.InsertCommand = Connection.CreateCommand();
            // Providers other than OLE DB and PostgreSQL get an insert command with no text.
            if (DatabaseHelpers.IsOleDb(Connection3))
            {
                base.InsertCommand.CommandText = StringTable.EbT();
            }
            else if (DatabaseHelpers.IsPostgres(Connection3))
            {
                base.InsertCommand.CommandText = StringTable.Ebt();
            }
            base.UpdateCommand = Connection.CreateCommand();
            base.UpdateCommand.CommandText = StringTable.EbU();
        }

        /// <summary>
        /// Declared with new, so code that holds the object as AdapterBase still sees the command
        /// set in InitializeCommands.
        /// </summary>
        public new IDbCommand InsertCommand
        {
            get { return CreateCommand2(StringTable.Ebu()); }
        }

        public new IDbCommand UpdateCommand
        {
            get { return CreateCommand2(StringTable.EbV()); }
        }

        public new IDbCommand DeleteCommand
        {
            get { return CreateCommand2(StringTable.Ebv()); }
        }

        public IDbCommand DeleteByIdCommand
        {
            get { return CreateCommand2(StringTable.EbW()); }
        }

        public IDbCommand CountCommand
        {
            get { return CreateCommand2(StringTable.Ebw()); }
        }
    }
}
