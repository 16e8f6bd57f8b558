/*
 * Sets up commands on DataSync.AdapterBase for texts that share one prefix, built at construction
 * by wrapping a source name between two resource fragments. InitCommands appends a different
 * suffix to that prefix for the five select-style commands and builds the rest from standalone
 * texts.
 */
namespace App.Data {
    using System.Data;

    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorLookupAdapter : DataSync.AdapterBase {
        public IDbCommand ListCommand;

        public IDbCommand FindCommand;

        public IDbCommand ExistsCommand;

        public IDbCommand ReadCommand2;

        public IDbCommand ReadAllCommand;

        private string sourceName;

        private string selectText;

        public DebtorLookupAdapter(ref IDbConnection connection)
            : base(ref connection) {
            // Both strings must be set before InitCommands, which reads selectText. If it were
            // still null, concatenation would treat it as empty and each command would hold only
            // its suffix.
            this.sourceName = App.Resources.StringTable.Dka();
            this.selectText = App.Resources.StringTable.acP() + this.sourceName + App.Resources.StringTable.DkB();
            this.InitCommands();
        }

        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(App.Resources.StringTable.ui(), App.Resources.StringTable.asB());
            this.SelectCommand = this.CreateCommand2(this.selectText + App.Resources.StringTable.Dkb());
            this.SecondaryCommand = this.CreateCommand2(this.selectText + App.Resources.StringTable.DkC());
            this.ListCommand = this.CreateCommand2(this.selectText + App.Resources.StringTable.Dkc());
            this.FindCommand = this.CreateCommand2(this.selectText + App.Resources.StringTable.DkD());
            this.ExistsCommand = this.CreateCommand2(this.selectText + App.Resources.StringTable.Dkd());
            // This class declares no InsertCommand or DeleteCommand, so these assignments set the
            // inherited members.
            this.InsertCommand = this.CreateCommand2(App.Resources.StringTable.DkE());
            this.DeleteCommand = this.CreateCommand2(App.Resources.StringTable.Dke());
            // ReadCommand2 and ReadAllCommand come from two separate CreateCommand2 calls on the
            // same DkF text.
            this.ReadCommand2 = this.CreateCommand2(App.Resources.StringTable.DkF());
            this.ReadAllCommand = this.CreateCommand2(App.Resources.StringTable.DkF());
        }
    }
}
