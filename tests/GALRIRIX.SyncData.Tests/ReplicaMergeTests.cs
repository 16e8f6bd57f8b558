using System.Data;
using System.Linq;
using DataAccess;
using GALRIRIX.SyncData;
using MasterStore;
using Replica2;
using Xunit;

namespace GALRIRIX.SyncData.Tests
{
    /// <summary>
    /// Merging an offline copy back: the replica's tables are compared with their SYNC_ copies, and
    /// the changes found are checked against the main database. The tables are held in memory,
    /// because the databases of this job are MS Access files (Jet), which have no driver here.
    /// </summary>
    public class ReplicaMergeTests
    {
        private class MemoryTable : TableSync
        {
            public MemoryTable(DataTable data) : base(data.TableName, null)
            {
                FullData = data;
                SchemaData = data.Clone();
            }
        }

        private class MemoryGroup : TableGroup
        {
            public MemoryGroup(DataTable now, DataTable copy) : base(null, now.TableName)
            {
                FullData = now;
                SchemaData = now.Clone();
                Copy = new MemoryTable(copy);
            }
        }

        private class MemoryReplica : ReplicaDatabase
        {
            public MemoryReplica(params TableGroup[] groups) : base("") { GroupTables = groups; }
        }

        private class MemoryMaster : MasterDatabase
        {
            public MemoryMaster(TableInfo[] info, params TableSync[] tables) : base("")
            {
                Tables = tables;
                Relations = new RelationSet(new TableRelation[0]);
                ListTableInfo = info;
            }

            public ObjectSync[] Changes(ReplicaDatabase replica) { return BuildSyncObjects(replica); }
        }

        private static DataTable Table(string name, string[] columns, params object[][] rows)
        {
            var table = new DataTable(name);
            table.Columns.Add(columns[0], typeof(int));
            foreach (string column in columns.Skip(1)) table.Columns.Add(column, typeof(string));
            table.PrimaryKey = new[] { table.Columns[0] };
            foreach (object[] row in rows) table.Rows.Add(row);
            return table;
        }

        [Fact]
        public void ReplicaChangesAreFoundAndThoseThatClashWithTheMainDatabaseAreHeldBack()
        {
            string[] contact = { "contact_id", "lastname", "phone" };
            string[] user = { "user_id", "login" };
            var contacts = new MemoryGroup(
                Table("Contact", contact, new object[] { 1, "Иванов", "999" }, new object[] { 2, "Петрова", "222" }, new object[] { 4, "Козлов", "444" }),
                Table("SYNC_Contact", contact, new object[] { 1, "Иванов", "111" }, new object[] { 2, "Петров", "222" }, new object[] { 3, "Сидоров", "333" }));
            var users = new MemoryGroup(
                Table("UserList", user, new object[] { 1, "admin" }, new object[] { 2, "ivanov" }),
                Table("SYNC_UserList", user, new object[] { 1, "admin" }));
            contacts.GetChanges();
            users.GetChanges();

            var master = new MemoryMaster(new AMAReplica("ama.mdb", "", null, null).ListTableInfo.ToArray(),
                new MemoryTable(Table("Contact", contact, new object[] { 1, "Иванов", "555" }, new object[] { 2, "Петров", "222" }, new object[] { 3, "Сидоров", "333" })),
                new MemoryTable(Table("UserList", user, new object[] { 1, "admin" }, new object[] { 3, "ivanov" })));
            ObjectSync[] changes = master.Changes(new MemoryReplica(contacts, users));

            ObjectSync Change(string table, int id) => changes.Single(c => c.Table.TableName == table && (int)c.Row.Row[0] == id);
            // The phone was changed in both databases: the main database keeps its value.
            Assert.False(Change("Contact", 1).IsCommit);
            Assert.IsType<ConflictUpdate2>(Assert.Single(Change("Contact", 1).Conflicts));
            var renamed = Change("Contact", 2);
            Assert.True(renamed.IsCommit);
            Assert.Equal("lastname", Assert.Single(((RowSyncUpdate)renamed.Row).ChangeFields).ChangeColumn.Name);
            Assert.True(Change("Contact", 3).IsDelete);
            Assert.False(Change("Contact", 3).IsCommit);
            Assert.True(Change("Contact", 4).IsInsert && Change("Contact", 4).IsCommit);
            Assert.Equal("контрагент 'Козлов'", Change("Contact", 4).Title);
            // The new user's login is taken in the main database.
            Assert.False(Change("UserList", 2).IsCommit);
            Assert.IsType<ConflictInsert2>(Assert.Single(Change("UserList", 2).Conflicts));
            Assert.Equal(5, changes.Length);
        }
    }
}
