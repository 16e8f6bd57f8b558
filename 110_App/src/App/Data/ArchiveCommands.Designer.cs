using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using DataSync;
using App.Data4;
using App.Resources;

namespace App.Data
{
    [ComVisible(true)]
    public class ArchiveCommands : AdapterBase
    {
        public IDbCommand ListCommand;

        public IDbCommand FindCommand;

        public IDbCommand RestoreCommand;

        public IDbCommand PurgeCommand;

        public IDbCommand CountCommand;

        public ArchiveCommands(ref IDbConnection connection)
            : base(ref connection)
        {
            InitializeCommands();
        }

        private void InitializeCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.ase());
            SelectCommand = base.CreateCommand2(StringTable.DMQ());
            SecondaryCommand = base.CreateCommand2(StringTable.DMq());
            ListCommand = base.CreateCommand2(StringTable.DMR());
            FindCommand = base.CreateCommand2(StringTable.DMr());
            DeleteCommand = base.CreateCommand2(StringTable.DMS());
            WriteCommand = base.CreateCommand2(StringTable.DMs());
            PurgeCommand = base.CreateCommand2(StringTable.DMT());
            InsertCommand = base.CreateCommand2(StringTable.DMt());
            CountCommand = base.CreateCommand2(StringTable.DMU());
        }
    }
}
