/*
 * Wraps one StoreDataSet.GridColumnRow and exposes its column settings as typed properties.
 * Getters first test a per-field row method, and when it returns true they return a fixed fallback
 * instead of the stored value: -1, 0, false, true, an enum's default or StringTable.ao(). Enum
 * settings are stored as member names and parsed back with Enum.Parse. CreateRow builds a row and
 * adds it through dataSet.Orders, RemoveRow takes it out of its table, and CopyFrom moves settings
 * between two proxies.
 */
namespace App.Grid
{
    using App.Resources;
    using System;

    public class GridRowProxy
    {
        /// <summary>
        /// Every property reads and writes this row directly, so changes reach the data set at once
        /// and any other proxy over the same row sees them.
        /// </summary>
        internal StoreDataSet.GridColumnRow row;

        internal GridRowProxy(StoreDataSet.GridColumnRow row)
        {
            this.row = row;
        }

        /// <summary>
        /// Text conversion yields Description, which is StringTable.ao() for rows where h() returns
        /// true.
        /// </summary>
        public override string ToString() => 
            this.Description;

        internal void RemoveRow()
        {
            this.row.Table.Rows.Remove(this.row);
        }

        internal static GridRowProxy CreateRow(StoreDataSet dataSet, string name, string internalName)
        {
            // The row is given both names before dataSet.Orders.A adds it, so it enters the table
            // already named.
            StoreDataSet.GridColumnRow newRow = dataSet.Orders.I();
            newRow.A(name);
            newRow.c(internalName);
            dataSet.Orders.A(newRow);
            return new GridRowProxy(newRow);
        }

        public string Name
        {
            get => 
                this.row.A();
            internal set
            {
                this.row.c(value);
            }
        }

        internal string InternalName => 
            this.row.G();

        public string Description
        {
            get
            {
                if (!this.row.h())
                {
                    return this.row.a();
                }
                return StringTable.ao();
            }
            set
            {
                this.row.a(value);
            }
        }

        public bool Visible
        {
            get
            {
                // Reads as true only when row.i() returns false and row.B() returns true.
                return (!this.row.i() && this.row.B());
            }
            set
            {
                this.row.A(value);
            }
        }

        public int MinWidth
        {
            get
            {
                // When row.j() returns true the getter yields -1, so -1 is not a real width here;
                // MaxWidth and Depth use the same -1 fallback.
                if (!this.row.j())
                {
                    return this.row.b();
                }
                return -1;
            }
            set
            {
                this.row.A(value);
            }
        }

        public int MaxWidth
        {
            get
            {
                if (!this.row.k())
                {
                    return this.row.C();
                }
                return -1;
            }
            set
            {
                this.row.a(value);
            }
        }

        public Xceed.Grid.SortDirection SortDirection
        {
            get
            {
                // When row.l() returns true, the name of the enum's default value is parsed
                // instead of the stored text. A stored string that names no member and is not
                // numeric makes Enum.Parse throw ArgumentException.
                return (Xceed.Grid.SortDirection) Enum.Parse(typeof(Xceed.Grid.SortDirection), this.row.l() ? default(Xceed.Grid.SortDirection).ToString() : this.row.c());
            }
            set
            {
                this.row.B(value.ToString());
            }
        }

        public int Depth
        {
            get
            {
                if (!this.row.m())
                {
                    return this.row.D();
                }
                return -1;
            }
            set
            {
                this.row.B(value);
            }
        }

        public string Format
        {
            get
            {
                if (!this.row.n())
                {
                    return this.row.d();
                }
                return StringTable.ao();
            }
            set
            {
                this.row.b(value);
            }
        }

        public Xceed.Grid.HorizontalAlignment HorizontalAlignment
        {
            get
            {
                return (Xceed.Grid.HorizontalAlignment) Enum.Parse(typeof(Xceed.Grid.HorizontalAlignment), this.row.o() ? default(Xceed.Grid.HorizontalAlignment).ToString() : this.row.E());
            }
            set
            {
                this.row.C(value.ToString());
            }
        }

        public bool Frozen
        {
            get
            {
                // Reads as true whenever row.p() returns true, whatever row.e() holds.
                return (this.row.p() || this.row.e());
            }
            set
            {
                this.row.a(value);
            }
        }

        public int Priority
        {
            get
            {
                // Priority and Index fall back to 0, so a stored 0 and the fallback case give the
                // same result.
                if (!this.row.q())
                {
                    return this.row.F();
                }
                return 0;
            }
            set
            {
                this.row.b(value);
            }
        }

        public int Index
        {
            get
            {
                if (!this.row.r())
                {
                    return this.row.f();
                }
                return 0;
            }
            set
            {
                this.row.C(value);
            }
        }

        /// <summary>
        /// Copies through the public getters, so fallbacks become stored values. For example, a
        /// source whose MinWidth getter returns -1 gets -1 written into the target. Name and
        /// InternalName are not copied.
        /// </summary>
        public void CopyFrom(GridRowProxy source)
        {
            this.Description = source.Description;
            this.Visible = source.Visible;
            this.MinWidth = source.MinWidth;
            this.MaxWidth = source.MaxWidth;
            this.SortDirection = source.SortDirection;
            this.Depth = source.Depth;
            this.Format = source.Format;
            this.HorizontalAlignment = source.HorizontalAlignment;
            this.Frozen = source.Frozen;
            this.Priority = source.Priority;
            this.Index = source.Index;
        }
    }
}
