using System;
using System.Linq;
using GARTARO.ActionLog.Controllers;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// An entry that 069's action journal writes with its own SQL is read back by the data layer's journal with its author.
/// </summary>
public class ActionLogTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public ActionLogTests(SchemaDatabase db) { _db = db; }

    [Fact]
    public void A_written_journal_entry_is_read_back_with_its_author_and_record()
    {
        Guid user = Guid.NewGuid(), record = Guid.NewGuid();
        _db.Insert("UserList", ("user_id", user), ("login", "ivanov"));

        using (var conn = _db.Open())
        {
            Assert.True(ActionLogController.CreateNewRecordInDB(conn,
                ActionLogController.GetDbModel(Guid.Empty, user, "Сохранение", "Документы", "Отчёт", "Document", record, filePath: "/fm/report.docx")));

            DB.g_Connection = conn;
            try
            {
                var row = LogsBO.GetLogsByPage(1, 10, null).Logs.Single();
                var info = LogsController.GetLogInfo(row);

                Assert.Equal("ivanov", row._user_name);
                Assert.Equal(user, info.UserId);
                Assert.Equal(record, info.RecordId);
                Assert.Equal("Document", info.TableName);
                Assert.Equal("/fm/report.docx", info.FilePath);
            }
            finally
            {
                DB.g_Connection = null;
            }
        }
    }
}
