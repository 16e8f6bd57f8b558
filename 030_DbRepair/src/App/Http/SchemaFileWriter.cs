/*
 * Writes a complete schema script to a file in four sections, in a fixed order: tables, foreign
 * keys, indexes, views. Each section starts with a heading from the string table and a blank line.
 * Every item in a section is passed to the script writer held in the writer field. Items are
 * sorted first, so the file does not depend on the order in which the schema was read, and one
 * blank line separates neighbouring items.
 */
using DbRepair.SchemaCompare.Models;
using System.IO;
using System.Linq;
using System.Text;
using App.StringTables;

namespace App.Http
{
    public class SchemaFileWriter
    {
        /// <summary>
        /// Set in the constructor to a new SchemaScriptGenerator, which renders every item in every
        /// section.
        /// </summary>
        private readonly IScriptWriter writer;

        public SchemaFileWriter(IScriptWriter scriptWriter)
        {
            this.writer = new SchemaScriptGenerator();
        }

        public void WriteFile(string path, DbInfo info)
        {
            // Passing false overwrites any existing file instead of appending. Disposing at the
            // end of the using block flushes and closes the stream, so the file is complete only
            // once WriteFile returns.
            using (StreamWriter stream = new StreamWriter(path, false, Encoding.UTF8))
            {
                stream.WriteLine(StringTable.CachedString333());
                stream.WriteLine();
                // A null list in DbInfo makes the LINQ sort throw ArgumentNullException. An empty
                // list still leaves its heading in the file, with nothing under it.
                this.Write(stream, info.Tables);
                stream.WriteLine();
                stream.WriteLine(StringTable.CachedString334());
                stream.WriteLine();
                this.Write(stream, info.ForeignKeys);
                stream.WriteLine();
                stream.WriteLine(StringTable.CachedString335());
                stream.WriteLine();
                this.Write(stream, info.Indexes);
                stream.WriteLine();
                stream.WriteLine(StringTable.CachedString336());
                stream.WriteLine();
                this.Write(stream, info.Views);
            }
        }

        private void Write(TextWriter output, System.Collections.Generic.IEnumerable<DbTableInfo> tables)
        {
            // OrderBy is stable, so tables with equal names keep their input order.
            DbTableInfo[] sorted = (from table in tables
                                    orderby table.Name
                                    select table).ToArray<DbTableInfo>();
            for (int index = 0; index < sorted.Length; index++)
            {
                DbTableInfo table = sorted[index];
                this.writer.WriteTable(output, table);
                // Blank lines go only between items. With three tables, a blank line follows the
                // first and second but not the third, because WriteFile adds its own blank line
                // after each section.
                if (index + 1 < sorted.Length)
                {
                    output.WriteLine();
                }
            }
        }

        private void Write(TextWriter output, System.Collections.Generic.IEnumerable<DbForeignKey> foreignKeys)
        {
            // Foreign keys are grouped by the table that owns them, not by key name, and keys on
            // one table keep their input order.
            DbForeignKey[] sorted = (from foreignKey in foreignKeys
                                     orderby foreignKey.ForeignTableName
                                     select foreignKey).ToArray<DbForeignKey>();
            for (int index = 0; index < sorted.Length; index++)
            {
                DbForeignKey foreignKey = sorted[index];
                this.writer.WriteForeignKey(output, foreignKey);
                if (index + 1 < sorted.Length)
                {
                    output.WriteLine();
                }
            }
        }

        private void Write(TextWriter output, System.Collections.Generic.IEnumerable<DbIndex> indexes)
        {
            // Sorting by table name keeps each table's indexes together, in their input order.
            DbIndex[] sorted = (from dbIndex in indexes
                                orderby dbIndex.TableName
                                select dbIndex).ToArray<DbIndex>();
            for (int index = 0; index < sorted.Length; index++)
            {
                DbIndex dbIndex = sorted[index];
                this.writer.WriteIndex(output, dbIndex);
                if (index + 1 < sorted.Length)
                {
                    output.WriteLine();
                }
            }
        }

        private void Write(TextWriter output, System.Collections.Generic.IEnumerable<DbView> views)
        {
            DbView[] sorted = (from view in views
                               orderby view.Name
                               select view).ToArray<DbView>();
            for (int index = 0; index < sorted.Length; index++)
            {
                this.writer.WriteView(output, sorted[index]);
                if (index + 1 < sorted.Length)
                {
                    output.WriteLine();
                }
            }
        }
    }
}
