/*
 * Creates SecondaryCommand and ListCommand on the adapter's connection, with texts from
 * StringTable. Connection2 keeps the connection as the base constructor left it, since the base
 * takes it by ref.
 */
using System.Data;
using App.Resources;
using DataSync;

namespace App.Data3
{
    public class RegisterCommands : AdapterBase
    {
        public readonly IDbConnection Connection2;

        public IDbCommand ListCommand;

        public RegisterCommands(IDbConnection aConnection) : base(ref aConnection)
        {
            Connection2 = aConnection;
            InitializeCommands();
        }

        private void InitializeCommands()
        {
            SecondaryCommand = Connection.CreateCommand();
            SecondaryCommand.CommandText = StringTable.EbX();
            ListCommand = Connection.CreateCommand();
            ListCommand.CommandText = StringTable.Ebx();
        }
    }
}
