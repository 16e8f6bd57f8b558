namespace DataAccess
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.OleDb;
    using System.Linq;

    /// <summary>
    /// The foreign keys of a database, read from the provider's schema. The merge drops them before
    /// it writes the changes and creates them again afterwards.
    /// </summary>
    internal class RelationSet
    {
        public RelationSet(TableRelation[] relations)
        {
            this.Relations = relations;
        }

        public TableRelation[] Relations { get; private set; }

        public static RelationSet GetFromDataBase(OleDbConnection connection)
        {
            DataTable keys = connection.GetOleDbSchemaTable(OleDbSchemaGuid.Foreign_Keys, null);
            List<TableRelation> list = new List<TableRelation>();
            foreach (var group in keys.Rows.Cast<DataRow>().GroupBy(r => r["FK_NAME"].ToString()))
            {
                DataRow[] columns = group.OrderBy(r => System.Convert.ToInt32(r["ORDINAL"])).ToArray();
                list.Add(new TableRelation
                {
                    Name = group.Key,
                    TableParent = columns[0]["FK_TABLE_NAME"].ToString(),
                    TableChild = columns[0]["PK_TABLE_NAME"].ToString(),
                    KeysParent = columns.Select(r => r["FK_COLUMN_NAME"].ToString()).ToList(),
                    KeysChild = columns.Select(r => r["PK_COLUMN_NAME"].ToString()).ToList(),
                    UpdateRule = columns[0]["UPDATE_RULE"].ToString(),
                    DeleteRule = columns[0]["DELETE_RULE"].ToString()
                });
            }
            return new RelationSet(list.ToArray());
        }
    }

    /// <summary>
    /// A foreign key: the columns KeysParent of TableParent refer to the key columns KeysChild of
    /// TableChild.
    /// </summary>
    internal class TableRelation
    {
        public string Name { get; set; }
        public string TableParent { get; set; }
        public string TableChild { get; set; }
        public List<string> KeysParent { get; set; }
        public List<string> KeysChild { get; set; }
        public string UpdateRule { get; set; }
        public string DeleteRule { get; set; }

        public string CommandDrop
        {
            get { return string.Format("ALTER TABLE [{0}] DROP CONSTRAINT [{1}]", TableParent, Name); }
        }

        public string CommandCreate
        {
            get
            {
                return string.Format("ALTER TABLE [{0}] ADD CONSTRAINT [{1}] FOREIGN KEY ({2}) REFERENCES [{3}] ({4}){5}{6}",
                    TableParent, Name, string.Join(", ", KeysParent.Select(k => "[" + k + "]")), TableChild,
                    string.Join(", ", KeysChild.Select(k => "[" + k + "]")),
                    UpdateRule == "CASCADE" ? " ON UPDATE CASCADE" : "", DeleteRule == "CASCADE" ? " ON DELETE CASCADE" : "");
            }
        }
    }
}
