namespace App.Data2 {

    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ActionListAdapter : global::DataSync.AdapterBase {

        private global::System.Data.IDbCommand _selectByProcedure;

        private global::System.Data.IDbCommand _selectActions;

        private global::System.Data.IDbCommand _selectAllActions;

        public ActionListAdapter(ref global::System.Data.IDbConnection conn) : 
                base(ref conn) {
            this.InitExtend();
        }
        
        internal new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._selectByProcedure;
            }
            set {
                this._selectByProcedure = value;
            }
        }
        
        internal new virtual global::System.Data.IDbCommand InsertCommand {
            get {
                return this._selectActions;
            }
            set {
                this._selectActions = value;
            }
        }
        
        internal new virtual global::System.Data.IDbCommand UpdateCommand {
            get {
                return this._selectAllActions;
            }
            set {
                this._selectAllActions = value;
            }
        }

        private void InitExtend() {

            this.DataAdapter.TableMappings.Add("Table", "SelectByProcedureWithoutDoc");

            this.SelectCommand = this.CreateCommand2(
                            "exSelecByProcedure<%postfix%>");

            this.InsertCommand = this.CreateCommand2(
                            "exSelectActions<%postfix%>");

            this.UpdateCommand = this.CreateCommand2(
                            "exSelectAllActions<%postfix%>");
        }
    }
}
