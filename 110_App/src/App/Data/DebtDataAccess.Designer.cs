using System;
using System.Data;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text;
using System.Collections.Generic;
using DataSync;
using App.Data4;
using App.Resources;

namespace App.Data
{
    [ComVisible(true)]
    public class DebtDataAccess : AdapterBase
    {
        [AccessedThroughProperty("selectLastNumberCommand")]
        private IDbCommand selectLastNumberCommand;

        [AccessedThroughProperty("selectDeptorsOnDateCommand")]
        private IDbCommand selectDeptorsOnDateCommand;

        [AccessedThroughProperty("selectDeptorsCommand")]
        private IDbCommand selectDeptorsCommand;

        [AccessedThroughProperty("selectAllForSearch")]
        private IDbCommand selectAllForSearch;

        [AccessedThroughProperty("selectDebtsCollectionCommand")]
        private IDbCommand selectDebtsCollectionCommand;

        [AccessedThroughProperty("selectOutstandingDebtCommand")]
        private IDbCommand selectOutstandingDebtCommand;

        [AccessedThroughProperty("updateHasPinnedFileCommand")]
        private IDbCommand updateHasPinnedFileCommand;

        [AccessedThroughProperty("updateHasPinnedFileAllToFalseCommand")]
        private IDbCommand updateHasPinnedFileAllToFalseCommand;

        [AccessedThroughProperty("selectByDebitorName")]
        private IDbCommand selectByDebitorName;

        public new virtual IDbCommand SelectCommand
        {
            get
            {
                return selectLastNumberCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectLastNumberCommand = value;
            }
        }

        public new virtual IDbCommand InsertCommand
        {
            get
            {
                return selectDeptorsOnDateCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectDeptorsOnDateCommand = value;
            }
        }

        public new virtual IDbCommand UpdateCommand
        {
            get
            {
                return selectDeptorsCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectDeptorsCommand = value;
            }
        }

        public new virtual IDbCommand DeleteCommand
        {
            get
            {
                return selectAllForSearch;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                selectAllForSearch = value;
            }
        }

        public virtual IDbCommand GetSelectDebtsCollectionCommand()
        {
            return selectDebtsCollectionCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetSelectDebtsCollectionCommand(IDbCommand command)
        {
            selectDebtsCollectionCommand = command;
        }

        public virtual IDbCommand GetSelectOutstandingDebtCommand()
        {
            return selectOutstandingDebtCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetSelectOutstandingDebtCommand(IDbCommand command)
        {
            selectOutstandingDebtCommand = command;
        }

        public virtual IDbCommand GetUpdateHasPinnedFileCommand()
        {
            return updateHasPinnedFileCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetUpdateHasPinnedFileCommand(IDbCommand command)
        {
            updateHasPinnedFileCommand = command;
        }

        public virtual IDbCommand GetUpdateHasPinnedFileAllToFalseCommand()
        {
            return updateHasPinnedFileAllToFalseCommand;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetUpdateHasPinnedFileAllToFalseCommand(IDbCommand command)
        {
            updateHasPinnedFileAllToFalseCommand = command;
        }

        public virtual IDbCommand GetSelectByDebitorNameCommand()
        {
            return selectByDebitorName;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void SetSelectByDebitorNameCommand(IDbCommand command)
        {
            selectByDebitorName = command;
        }

        public DebtDataAccess(ref IDbConnection connection)
            : base(ref connection)
        {
            InitializeCommands();
        }

        private void InitializeCommands()
        {
            DataAdapter.TableMappings.Add(StringTable.ui(), StringTable.tN());
            base.SelectCommand = base.CreateCommand2(StringTable.DLA());
            DeleteCommand = base.CreateCommand2(StringTable.DLa());
            DeleteCommand.Connection = Connection;
            SetSelectByDebitorNameCommand(base.CreateCommand2(StringTable.DLB()));
            GetSelectByDebitorNameCommand().Connection = Connection;
            SecondaryCommand = base.CreateCommand2(StringTable.DLb());
            base.InsertCommand = base.CreateCommand2(StringTable.DLC());
            IDbCommand iDbCommand = base.InsertCommand;
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.bLB(), DbType.Guid, 0, StringTable.bLB());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLc(), DbType.Int32, 4, StringTable.bLo());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.aJD(), DbType.String, 255, StringTable.bLP());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLD(), DbType.String, 255, StringTable.bLp());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLd(), DbType.Double, 8, StringTable.bLQ());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLE(), DbType.DateTime, 0, StringTable.bLR());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLe(), DbType.Double, 8, StringTable.DLF());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLf(), DbType.Double, 8, StringTable.DLG());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLg(), DbType.DateTime, 0, StringTable.DLH());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLh(), DbType.String, 255, StringTable.DLI());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLi(), DbType.DateTime, 0, StringTable.DLJ());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLj(), DbType.Int32, 1, StringTable.DLK());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.acy(), DbType.String, 50, StringTable.LocalText702());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLk(), DbType.String, 50, StringTable.DLL());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.CuN(), DbType.String, 0, StringTable.aGJ());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.apE(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLl(), DbType.Boolean, 1, StringTable.DLM());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLm(), DbType.Double, 8, StringTable.DLN());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLn(), DbType.DateTime, 0, StringTable.DLO());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLo(), DbType.String, 50, StringTable.DLP());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLp(), DbType.Boolean, 1, StringTable.DLQ());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLq(), DbType.Boolean, 1, StringTable.DLR());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLr(), DbType.String, 255, StringTable.DLS());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLs(), DbType.DateTime, 0, StringTable.DLT());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLt(), DbType.String, 255, StringTable.DLU());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLu(), DbType.String, 32, StringTable.DLV());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.CachedString16388(), DbType.String, 0, StringTable.CachedString16389());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.CachedString16392(), DbType.Int32, 8, StringTable.CachedString16393());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.CachedString16390(), DbType.String, 0, StringTable.CachedString16391());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.CachedString16394(), DbType.String, 0, StringTable.CachedString16395());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLv(), DbType.Guid, 0, StringTable.DLW());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLw(), DbType.String, 0, StringTable.DLX());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLx(), DbType.String, 0, StringTable.DLY());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLy(), DbType.String, 0, StringTable.DLZ());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DLz(), DbType.String, 0, StringTable.DlA());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dla(), DbType.String, 0, StringTable.DlB());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dlb(), DbType.Boolean, 1, StringTable.DlC());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dlc(), DbType.Double, 8, StringTable.DlD());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dld(), DbType.Double, 8, StringTable.DlE());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dle(), DbType.Double, 8, StringTable.DlF());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.VH(), DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.Dlf(), DbType.Boolean, 0, StringTable.bHX());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlG(), DbType.Boolean, 0, StringTable.Dlg());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlH(), DbType.Boolean, 0, StringTable.Dlh());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlI(), DbType.String, 0, StringTable.Dli());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlJ(), DbType.String, 0, StringTable.Dlj());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlK(), DbType.Int16, 0, StringTable.Dlk());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlL(), DbType.Int16, 0, StringTable.Dll());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlM(), DbType.Boolean, 0, StringTable.Dlm());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlN(), DbType.String, 0, StringTable.Dln());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlO(), DbType.String, 0, StringTable.Dlo());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlP(), DbType.Boolean, 0, StringTable.ciE());
            base.UpdateCommand = base.CreateCommand2(StringTable.Dlp());
            IDbCommand iDbCommand2 = base.UpdateCommand;
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.LocalText649(), DbType.Guid, 0, StringTable.CachedString747());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLc(), DbType.Int32, 4, StringTable.bLo());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.aJD(), DbType.String, 255, StringTable.bLP());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLD(), DbType.String, 255, StringTable.bLp());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLd(), DbType.Double, 8, StringTable.bLQ());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLE(), DbType.DateTime, 0, StringTable.bLR());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLe(), DbType.Double, 8, StringTable.DLF());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLf(), DbType.Double, 8, StringTable.DLG());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLg(), DbType.DateTime, 0, StringTable.DLH());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLh(), DbType.String, 255, StringTable.DLI());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLi(), DbType.DateTime, 0, StringTable.DLJ());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLj(), DbType.Int32, 1, StringTable.DLK());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.acy(), DbType.String, 50, StringTable.LocalText702());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLk(), DbType.String, 50, StringTable.DLL());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.CuN(), DbType.String, 0, StringTable.aGJ());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.apE(), DbType.Guid, 0, StringTable.tP());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLl(), DbType.Boolean, 1, StringTable.DLM());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLm(), DbType.Double, 8, StringTable.DLN());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLn(), DbType.DateTime, 0, StringTable.DLO());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLo(), DbType.String, 50, StringTable.DLP());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLp(), DbType.Boolean, 1, StringTable.DLQ());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLq(), DbType.Boolean, 1, StringTable.DLR());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLr(), DbType.String, 255, StringTable.DLS());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLs(), DbType.DateTime, 0, StringTable.DLT());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLt(), DbType.String, 255, StringTable.DLU());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLu(), DbType.String, 32, StringTable.DLV());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.CachedString16388(), DbType.String, 0, StringTable.CachedString16389());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.CachedString16392(), DbType.Int32, 8, StringTable.CachedString16393());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.CachedString16390(), DbType.String, 0, StringTable.CachedString16391());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.CachedString16394(), DbType.String, 0, StringTable.CachedString16395());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLv(), DbType.Guid, 0, StringTable.DLW());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLw(), DbType.String, 0, StringTable.DLX());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLx(), DbType.String, 0, StringTable.DLY());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLy(), DbType.String, 0, StringTable.DLZ());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DLz(), DbType.String, 0, StringTable.DlA());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dla(), DbType.String, 0, StringTable.DlB());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dlb(), DbType.Boolean, 1, StringTable.DlC());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dlc(), DbType.Double, 8, StringTable.DlD());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dld(), DbType.Double, 8, StringTable.DlE());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dle(), DbType.Double, 8, StringTable.DlF());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.VH(), DbType.Boolean, 0, StringTable.cqR());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.Dlf(), DbType.Boolean, 0, StringTable.bHX());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlG(), DbType.Boolean, 0, StringTable.Dlg());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlH(), DbType.Boolean, 0, StringTable.Dlh());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlI(), DbType.String, 0, StringTable.Dli());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlJ(), DbType.String, 0, StringTable.Dlj());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlK(), DbType.Int16, 0, StringTable.Dlk());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlL(), DbType.Int16, 0, StringTable.Dll());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlM(), DbType.Boolean, 0, StringTable.Dlm());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlN(), DbType.String, 0, StringTable.Dln());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlO(), DbType.String, 0, StringTable.Dlo());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlP(), DbType.Boolean, 0, StringTable.ciE());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlQ(), DbType.String, 255, StringTable.Dlq());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.DlR(), DbType.Boolean, 0, StringTable.Dlr());
            DbAdapterHelper.AddSizedParameter(iDbCommand2, StringTable.LocalText644(), DbType.Guid, 0, StringTable.bLB());
            base.DeleteCommand = base.CreateCommand2(StringTable.DlS());
            SelectCommand = base.CreateCommand2(StringTable.Dls());
            InsertCommand = base.CreateCommand2(StringTable.DlT());
            UpdateCommand = base.CreateCommand2(StringTable.Dlt());
            SetSelectDebtsCollectionCommand(base.CreateCommand2(StringTable.DlU()));
            SetUpdateHasPinnedFileCommand(base.CreateCommand2(StringTable.Dlu()));
            SetUpdateHasPinnedFileAllToFalseCommand(base.CreateCommand2(StringTable.DlV()));
            SetSelectOutstandingDebtCommand(base.CreateCommand2(StringTable.Dlv()));
        }

        public IDbCommand CreateSelectAllCommand()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.DlW());
            stringBuilder.Append(StringTable.csv());
            stringBuilder.Append(StringTable.amN());
            return base.CreateCommand2(stringBuilder.ToString());
        }

        public IDbCommand CreateSelectDeptorsCommand()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.CachedString16381());
            stringBuilder.Append(StringTable.Dlw());
            stringBuilder.Append(StringTable.DlX());
            stringBuilder.Append(StringTable.Dlx());
            stringBuilder.Append(StringTable.DlY());
            IDbCommand iDbCommand = base.CreateCommand2(stringBuilder.ToString());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlG(), DbType.Boolean, 0, StringTable.Dlg());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlH(), DbType.Boolean, 0, StringTable.Dlh());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.DlI(), DbType.String, 0, StringTable.Dli());
            DbAdapterHelper.AddSizedParameter(iDbCommand, StringTable.LocalText644(), DbType.Guid, 0, StringTable.bLB());
            return iDbCommand;
        }

        public IDbCommand CreateSelectByIdCommand(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.Dly());
            stringBuilder.Append(StringTable.amN());
            IDbCommand iDbCommand = base.CreateCommand2(stringBuilder.ToString());
            DbAdapterHelper.AddParameter(iDbCommand, StringTable.CachedString747(), id, DbType.Guid);
            return iDbCommand;
        }

        public IDbCommand CreateUpdatePinnedFileCommand(bool hasPinnedFile, IEnumerable<Guid> ids)
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.Append(StringTable.DlZ());
            int num = ids.Count();
            if (num > 0)
            {
                stringBuilder.Append(StringTable.Dlz());
                int num2 = num;
                for (int i = 1; i <= num2; i = checked(i + 1))
                {
                    stringBuilder.AppendFormat(StringTable.DMA(), i);
                    if (i < num)
                    {
                        stringBuilder.Append(StringTable.aDi());
                    }
                }
                stringBuilder.Append(StringTable.aB());
            }
            IDbCommand iDbCommand = base.CreateCommand2(stringBuilder.ToString());
            DbAdapterHelper.AddParameter(iDbCommand, StringTable.DlM(), hasPinnedFile, DbType.Boolean);
            if (num > 0)
            {
                int num3 = 1;
                foreach (Guid item in ids)
                {
                    string paramName = string.Format(StringTable.DMa(), num3);
                    DbAdapterHelper.AddParameter(iDbCommand, paramName, item, DbType.Guid);
                    num3 = checked(num3 + 1);
                }
            }
            return iDbCommand;
        }

        public object CreateSelectDebtDetailCommand(Guid id)
        {
            StringBuilder stringBuilder = new StringBuilder();
            bool flag = DbConnectionManager.GetConnectionKind(Connection) == DbConnectionManager.ConnectionKind.Npgsql;
            stringBuilder.Append(StringTable.acP());
            stringBuilder.Append(StringTable.DMB());
            stringBuilder.Append(StringTable.DMb());
            stringBuilder.Append(StringTable.DMC());
            stringBuilder.Append(StringTable.DMc());
            stringBuilder.Append(StringTable.DMD());
            stringBuilder.Append(StringTable.DMd());
            stringBuilder.Append(StringTable.DME());
            stringBuilder.Append(StringTable.DMe());
            if (flag)
            {
                stringBuilder.Append(StringTable.DMF());
            }
            else
            {
                stringBuilder.Append(StringTable.DMf());
            }
            stringBuilder.Append(StringTable.DMG());
            stringBuilder.Append(StringTable.csv());
            stringBuilder.Append(StringTable.DMg());
            stringBuilder.Append(StringTable.DMH());
            IDbCommand iDbCommand = base.CreateCommand2(stringBuilder.ToString());
            DbAdapterHelper.AddParameter(iDbCommand, StringTable.DMh(), RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.DebtorsDebt), DbType.Guid);
            DbAdapterHelper.AddParameter(iDbCommand, StringTable.LocalText649(), id, DbType.Guid);
            return iDbCommand;
        }
    }
}
