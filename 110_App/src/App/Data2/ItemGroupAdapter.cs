/*
 * Builds the item group table's commands on AdapterBase. One pass in the constructor maps the
 * default source table to the item group table and fills the base select, insert, update and
 * delete slots. It also stores three extra queries in internal shadowing properties. Insert and
 * update get parameters tied to item group columns.
 */
using App.Data4;
using App.Resources;
using DataSync;
using System;
using System.Data;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace App.Data2
{
    [ComVisible(true)]
    public class ItemGroupAdapter : AdapterBase
    {
        [AccessedThroughProperty("SelectByTypeCommand")]
        private IDbCommand _SelectByTypeCommand;

        [AccessedThroughProperty("selectPersonalItemGroupCommand")]
        private IDbCommand _selectPersonalItemGroupCommand;

        [AccessedThroughProperty("selectByCategoryNameCommand")]
        private IDbCommand _selectByCategoryNameCommand;

        /// <summary>
        /// Internal, and hides the base member: through an ItemGroupAdapter reference it returns
        /// the select-by-type query, while base.SelectCommand holds the general item group select.
        /// </summary>
        internal new virtual IDbCommand SelectCommand
        {
            get
            {
                return this._SelectByTypeCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._SelectByTypeCommand = value;
            }
        }

        /// <summary>
        /// Holds the personal item group query, not an insert; the insert statement stays in
        /// base.InsertCommand.
        /// </summary>
        internal new virtual IDbCommand InsertCommand
        {
            get
            {
                return this._selectPersonalItemGroupCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectPersonalItemGroupCommand = value;
            }
        }

        /// <summary>
        /// Holds the select by category name query; the parameterized update is base.UpdateCommand.
        /// </summary>
        internal new virtual IDbCommand UpdateCommand
        {
            get
            {
                return this._selectByCategoryNameCommand;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                this._selectByCategoryNameCommand = value;
            }
        }

        public ItemGroupAdapter(ref IDbConnection connection) : base(ref connection)
        {
            this.InitCommandCollection();
        }

        private void InitCommandCollection()
        {
            this.DataAdapter.TableMappings.Add(StringTable.DefaultSourceTable(), StringTable.ItemGroupTableName());
            base.SelectCommand = base.CreateCommand2(StringTable.SelectItemGroupsSql());
            // Assigns through the shadowing property, leaving base.SelectCommand from the line
            // above untouched.
            this.SelectCommand = base.CreateCommand2(StringTable.SelectByTypeSql());
            this.UpdateCommand = base.CreateCommand2(StringTable.SelectByCategoryNameSql());
            this.InsertCommand = base.CreateCommand2(StringTable.SelectPersonalItemGroupSql());
            this.SecondaryCommand = base.CreateCommand2(StringTable.SecondaryItemGroupSql());
            base.InsertCommand = base.CreateCommand2(StringTable.InsertItemGroupSql());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ItemGroupIdParam(), DbType.Guid, 0, StringTable.ItemGroupIdColumn());
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.CategoryNameParam(), DbType.String, 255, StringTable.CategoryNameColumn());
            // The group type is bound as a string of length 1.
            DbAdapterHelper.AddSizedParameter(base.InsertCommand, StringTable.ItemGroupTypeParam(), DbType.String, 1, StringTable.ItemGroupTypeColumn());
            base.UpdateCommand = base.CreateCommand2(StringTable.UpdateItemGroupSql());
            // Update binds only the category name and the group id, so this command cannot change
            // the group type set at insert.
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.CategoryNameParam(), DbType.String, 255, StringTable.CategoryNameColumn());
            DbAdapterHelper.AddSizedParameter(base.UpdateCommand, StringTable.ItemGroupIdParam(), DbType.Guid, 0, StringTable.ItemGroupIdColumn());
            base.DeleteCommand = base.CreateCommand2(StringTable.DeleteItemGroupSql());
        }
    }
}
