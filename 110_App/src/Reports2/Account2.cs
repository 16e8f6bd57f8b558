/*
 * Builds an account record from the current row of a data reader. The constructor walks every
 * column, skips database nulls, and copies each remaining value into the property whose column
 * name matches an entry from the resource string table. The properties hold their values in
 * private fields and do no checks of their own.
 */
namespace Reports2
{
    using System;
    using System.Data;

    internal class Account2
    {
        private Guid _id;
        private int _rank;
        private Guid? _managerId;
        private bool _isActive;
        private bool _isLocked;
        private decimal _balance;

        public Guid Id
        {
            get => this._id;
            set => this._id = value;
        }

        public int Rank
        {
            get => this._rank;
            set => this._rank = value;
        }

        public Guid? ManagerId
        {
            get => this._managerId;
            set => this._managerId = value;
        }

        public bool IsActive
        {
            get => this._isActive;
            set => this._isActive = value;
        }

        public bool IsLocked
        {
            get => this._isLocked;
            set => this._isLocked = value;
        }

        public decimal Balance
        {
            get => this._balance;
            set => this._balance = value;
        }

        /// <summary>
        /// The reader must already be positioned on a row. Columns whose names match none of the
        /// six table entries are ignored. A property whose column is absent or null keeps its
        /// default: Guid.Empty, 0, null, false or 0m.
        /// </summary>
        public Account2(IDataReader reader)
        {
            for (Int32 i = 0; i < reader.FieldCount; i++)
            {
                if (!reader.IsDBNull(i))
                {
                    String name = reader.GetName(i);
                    // Names are compared with ==, so a match must be exact, including case. If two
                    // columns carry the same matching name, the later column's value wins.
                    if (name == global::App.Resources.StringTable.Vt())
                    {
                        this.Id = reader.GetGuid(i);
                    }
                    else if (name == global::App.Resources.StringTable.bgH())
                    {
                        this.Rank = reader.GetInt32(i);
                    }
                    else if (name == global::App.Resources.StringTable.bgh())
                    {
                        this.ManagerId = reader.GetGuid(i);
                    }
                    else if (name == global::App.Resources.StringTable.bgI())
                    {
                        this.IsActive = reader.GetBoolean(i);
                    }
                    else if (name == global::App.Resources.StringTable.bgi())
                    {
                        this.IsLocked = reader.GetBoolean(i);
                    }
                    else if (name == global::App.Resources.StringTable.bgJ())
                    {
                        this.Balance = reader.GetDecimal(i);
                    }
                }
            }
        }
    }
}
