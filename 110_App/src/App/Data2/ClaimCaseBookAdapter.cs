/*
 * Sets up the commands for one dataset table. Four public command fields are filled from fixed
 * texts, and a select command that hides the base one carries two Guid parameters. The constructor
 * calls InitCommands once the base constructor has run.
 */
#pragma warning disable 1591

namespace App.Data2 {
    
    
    /// <summary>
    ///Represents the connection and commands used to retrieve and save data.
    ///</summary>
    [global::System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ClaimCaseBookAdapter : global::DataSync.AdapterBase {
        
        /// <summary>
        /// Public fields, so assigning them takes no lock, unlike the synchronized property setter
        /// below. InitCommands fills all four with commands that have no parameters.
        /// </summary>
        public global::System.Data.IDbCommand SelectCaseBookCommand;
        
        public global::System.Data.IDbCommand SelectCaseBookByIdCommand;
        
        public global::System.Data.IDbCommand InsertCaseBookCommand;
        
        public global::System.Data.IDbCommand UpdateCaseBookCommand;
        
        /// <summary>
        /// SQL filter fragment that keeps rows of alias CC whose root_id equals claim_id and whose
        /// is_archive is False. As a const, its value is copied into any code that uses it when
        /// that code is compiled.
        /// </summary>
        public const string ActiveCaseBookFilter = "CC.root_id=CC.claim_id AND CC.is_archive=False";

        private global::System.Data.IDbCommand _updateClaimsCaseBookId;
        
        /// <summary>
        /// Hides the base SelectCommand and stores into _updateClaimsCaseBookId. InitCommands sets
        /// only this property, not base.SelectCommand.
        /// </summary>
        public new virtual global::System.Data.IDbCommand SelectCommand {
            get {
                return this._updateClaimsCaseBookId;
            }
            [global::System.Runtime.CompilerServices.MethodImpl(global::System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._updateClaimsCaseBookId = value;
            }
        }
        
        #pragma warning disable 0109
        public ClaimCaseBookAdapter(ref global::System.Data.IDbConnection connection) : 
                base(ref connection) {
            this.InitCommands();
        }
        
        private void InitCommands() {
            this.DataAdapter.TableMappings.Add(global::App.Resources.StringTable.ui(), global::App.Resources.StringTable.tL());
            this.SelectCaseBookCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16278());
            this.SelectCaseBookByIdCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16279());
            this.InsertCaseBookCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16280());
            this.UpdateCaseBookCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16281());
            this.SelectCommand = base.CreateCommand2(global::App.Resources.StringTable.CachedString16282());
            // Both parameters are Guid with size 0. Here the name and the last argument differ,
            // for example aQQ() paired with CachedString16283().
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.SelectCommand, global::App.Resources.StringTable.aQQ(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.CachedString16283());
            global::App.Data4.DbAdapterHelper.AddSizedParameter(this.SelectCommand, global::App.Resources.StringTable.aFO(), global::System.Data.DbType.Guid, 0, global::App.Resources.StringTable.LocalText696());
        }
    }
}

#pragma warning restore 1591
