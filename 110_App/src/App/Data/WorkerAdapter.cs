/*
 * Sets up the commands of a worker table adapter, whose SQL text depends on the connection kind
 * through the name column chosen by GetNameColumn. The class hides the inherited SelectCommand,
 * InsertCommand, UpdateCommand and DeleteCommand with properties backed by its own fields.
 * InitCommands therefore writes to two separate sets: unqualified names go to these fields and
 * base-qualified names go to the inherited commands. Only the base insert, update and delete
 * commands receive parameters here.
 */
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using App.Data4;
using App.Resources;
using DataSync;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace App.Data
{
    [ComVisible(true)]
    public class WorkerAdapter : AdapterBase
    {
        /// <summary>
        /// Each backing field's name differs from the property that exposes it. SelectCommand reads
        /// selectByDeptorIDCommand, InsertCommand reads selectFiredWorkerByManProcDatesCommand,
        /// UpdateCommand reads selectFiredWorkerByDeptorIDCommand and DeleteCommand reads
        /// selectWorkerByDateDeptorIdCommand.
        /// </summary>
        [AccessedThroughProperty("SelectByDeptorIDCommand")]
        private IDbCommand selectByDeptorIDCommand;

        [AccessedThroughProperty("SelectFiredWorkerByManProcDatesCommand")]
        private IDbCommand selectFiredWorkerByManProcDatesCommand;

        [AccessedThroughProperty("SelectFiredWorkerByDeptorIDCommand")]
        private IDbCommand selectFiredWorkerByDeptorIDCommand;

        [AccessedThroughProperty("SelectWorkerByDateDeptorIdCommand")]
        private IDbCommand selectWorkerByDateDeptorIdCommand;

        [AccessedThroughProperty("selectByDeptorIDAndIsMemberAssemblyCommand")]
        private IDbCommand selectByDeptorIDAndIsMemberAssemblyCommand;

        [AccessedThroughProperty("selectByCreditorCommand")]
        private IDbCommand selectByCreditorCommand;

        /// <summary>
        /// Because this is declared new, code typed as AdapterBase still sees the inherited
        /// command, while code typed as WorkerAdapter sees this field.
        /// </summary>
        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectByDeptorIDCommand;
            }
            // Synchronized makes the setter lock on the instance, so concurrent sets on one
            // adapter run one at a time; the getter takes no lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectByDeptorIDCommand = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return selectFiredWorkerByManProcDatesCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectFiredWorkerByManProcDatesCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return selectFiredWorkerByDeptorIDCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectFiredWorkerByDeptorIDCommand = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return selectWorkerByDateDeptorIdCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectWorkerByDateDeptorIdCommand = value;
            }
        }

        public virtual IDbCommand SelectByDeptorIDAndIsMemberAssemblyCommand
        {
            get
            {
                return selectByDeptorIDAndIsMemberAssemblyCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectByDeptorIDAndIsMemberAssemblyCommand = value;
            }
        }

        public virtual IDbCommand SelectByCreditorCommand
        {
            get
            {
                return selectByCreditorCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectByCreditorCommand = value;
            }
        }

        public WorkerAdapter(ref IDbConnection connection)
            : base(ref connection)
        {
            // This runs after the base constructor, since GetNameColumn reads the inherited
            // Connection.
            InitCommands();
        }

        private string GetNameColumn()
        {
            // Interaction.IIf evaluates both StringTable entries before choosing and returns
            // object, hence the conversion. An OleDb connection gets the first entry; any other
            // kind gets the second.
            return Conversions.ToString(Interaction.IIf(DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.OleDb, StringTable.cbX(), StringTable.aQd()));
        }

        private void InitCommands()
        {
            // The table mapping is added before any command exists and uses the same source entry
            // as the suggestion adapter's mapping.
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tm());
            // Most command texts are a shared prefix, then the name column, then a per-command
            // suffix, so a change of connection kind changes each of those texts.
            base.SelectCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.Drt());
            SecondaryCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.DrU());
            // These unqualified assignments fill the hiding properties, not the inherited insert,
            // update and delete commands; those are set further down with base.
            InsertCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.Dru());
            UpdateCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.DrV());
            DeleteCommand = CreateCommand2(StringTable.Drv());
            // This fills the hiding SelectCommand field. The base SelectCommand set earlier is a
            // separate command and stays as it was.
            SelectCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.DrW());
            SelectByDeptorIDAndIsMemberAssemblyCommand = CreateCommand2(StringTable.DrT() + GetNameColumn() + StringTable.Drw());
            SelectByCreditorCommand = CreateCommand2(StringTable.DrX());
            // The base insert command gets nine parameters, each using the same entry for both the
            // parameter name and the source column. String parameters get sizes 255, 50 and 14,
            // and fixed-size types get 0.
            base.InsertCommand = CreateCommand2(StringTable.Drx() + GetNameColumn() + StringTable.DrY());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQb(), DbType.Guid, 0, StringTable.aQb());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQd(), DbType.String, 255, StringTable.aQd());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQE(), DbType.DateTime, 0, StringTable.aQE());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQe(), DbType.DateTime, 0, StringTable.aQe());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aQF(), DbType.String, 50, StringTable.aQF());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.bdP(), DbType.Guid, 0, StringTable.bdP());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.cCa(), DbType.Boolean, 0, StringTable.cCa());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.aiJ(), DbType.String, 14, StringTable.aiJ());
            // The update takes the same parameters as the insert, except that the Guid moves from
            // first to last. Providers that bind by position need this order to match the
            // placeholders in the update text.
            base.UpdateCommand = CreateCommand2(StringTable.Dry() + GetNameColumn() + StringTable.DrZ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQd(), DbType.String, 255, StringTable.aQd());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQE(), DbType.DateTime, 0, StringTable.aQE());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQe(), DbType.DateTime, 0, StringTable.aQe());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQF(), DbType.String, 50, StringTable.aQF());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.bdP(), DbType.Guid, 0, StringTable.bdP());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.LocalText698(), DbType.Guid, 0, StringTable.LocalText698());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.cCa(), DbType.Boolean, 0, StringTable.cCa());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aiJ(), DbType.String, 14, StringTable.aiJ());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.aQb(), DbType.Guid, 0, StringTable.aQb());
            base.DeleteCommand = CreateCommand2(StringTable.Drz());
            DbAdapterHelper.AddSizedParameter(base.DeleteCommand, StringTable.aQb(), DbType.Guid, 0, StringTable.aQb());
            // WriteCommand gets its text here but no parameters.
            WriteCommand = CreateCommand2(StringTable.DSA());
        }
    }
}
