/*
 * Holds everything written to one schema script. The constructor starts all four lists empty, so a
 * new instance writes headings only. The setters can still assign null, which makes the file
 * writer throw.
 */
using System.Collections.Generic;

namespace DbRepair.SchemaCompare.Models
{
    public class DbInfo
    {
        #region variables
        public List<DbTableInfo> Tables { get; set; }

        public List<DbForeignKey> ForeignKeys { get; set; }

        public List<DbIndex> Indexes { get; set; }

        public List<DbView> Views { get; set; }
        #endregion

        #region constructors
        public DbInfo()
        {
            this.Tables = new List<DbTableInfo>();
            this.ForeignKeys = new List<DbForeignKey>();
            this.Indexes = new List<DbIndex>();
            this.Views = new List<DbView>();
        }
        #endregion
    }
}
