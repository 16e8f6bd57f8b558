using System;
using System.Linq;
using GARTARO.EFRSB.DB.DAO;
using GARTARO.EFRSB.DB.Datasets;
using GARTARO.EFRSB.DB.Models;
using Xunit;

/// <summary>
/// The EFRSB publications a procedure needs (EfrsbDemand), written and read through the DAO the
/// program's forms use, over a database made from the schema.
/// </summary>
public class EfrsbDemandTests : IClassFixture<SchemaDatabase>
{
    readonly SchemaDatabase _db;

    public EfrsbDemandTests(SchemaDatabase db)
    {
        _db = db;
        _db.WriteSettings();
    }

    static EfrsbDemandDS.EfrsbDemandRow Add(EfrsbDemandDS ds, Guid manProcId, Guid itemId, ItemType itemType, short messageType, short decree)
    {
        var row = ds.EfrsbDemand.NewEfrsbDemandRow();
        row.id = Guid.NewGuid();
        row.manager_procedure_id = manProcId;
        row.item_id = itemId;
        row.item_type = (short)itemType;
        row.message_type = messageType;
        row.message_arbitral_decree_type = decree;
        row.date_need_occurrence = new DateTime(2024, 4, 1);
        ds.EfrsbDemand.AddEfrsbDemandRow(row);
        return row;
    }

    [Fact]
    public void Demands_are_stored_published_and_moved_to_another_item_within_their_item_type_only()
    {
        var manProcId = Guid.NewGuid();
        Guid meeting = Guid.NewGuid(), otherMeeting = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var dao = new EfrsbDemandDAO(conn);
            var ds = new EfrsbDemandDS();
            var notice = Add(ds, manProcId, meeting, ItemType.CreditorsMeeting, 3, 0);
            Add(ds, manProcId, meeting, ItemType.CreditorsCommittee, 3, 0);
            Add(ds, manProcId, Guid.NewGuid(), ItemType.ProcedureFinish, 5, 21);
            dao.DoInsertCommand(ds);
            ds.AcceptChanges();

            // The notice gets its EFRSB number and date once published.
            notice.message_number = "14650001";
            notice.message_date = new DateTime(2024, 4, 2);
            dao.DoUpdateCommand(ds);

            var published = dao.DoSelectCommandByManProcIditemIdAndMessageType(manProcId, meeting, 3).EfrsbDemand;
            Assert.Equal(2, published.Count);
            Assert.Equal("14650001", published.FindByid(notice.id).message_number);

            dao.MoveDemandOnAnotherItem(meeting, otherMeeting, manProcId, (short)ItemType.CreditorsMeeting);
            var moved = dao.DoSelectCommandByManProcIditemIdAndItemType(manProcId, otherMeeting, (short)ItemType.CreditorsMeeting).EfrsbDemand;
            Assert.Equal(notice.id, Assert.Single(moved.Rows.Cast<EfrsbDemandDS.EfrsbDemandRow>()).id);
            Assert.Single(dao.DoSelectCommandByManProcIditemIdAndItemType(manProcId, meeting, (short)ItemType.CreditorsCommittee).EfrsbDemand.Rows);

            // Removing the completion messages leaves the meeting demands.
            dao.DoDeleteAllCompleteProcedureMessagesByManProcId(manProcId);
            Assert.Equal(2, dao.DoSelectByManProcId(manProcId).EfrsbDemand.Count);
            Assert.Equal(2, dao.DoSelectCommandByManProcIdAndMessageType(manProcId, new short[] { 3, 5 }).EfrsbDemand.Count);
        }
    }

    [Fact]
    public void Saving_a_new_demand_beside_an_edited_one_stores_both()
    {
        var manProcId = Guid.NewGuid();
        using (var conn = _db.Open())
        {
            var ds = new EfrsbDemandDS();
            var notice = Add(ds, manProcId, Guid.NewGuid(), ItemType.CreditorsMeeting, 3, 0);
            new EfrsbDemandDAO(conn).DoInsertCommand(ds);
            ds.AcceptChanges();

            // The dataset holds an edited demand and a new one: insert writes the new one, update
            // the edit.
            notice.message_number = "14650002";
            var finish = Add(ds, manProcId, Guid.NewGuid(), ItemType.ProcedureFinish, 5, 21);
            new EfrsbDemandDAO(conn).DoInsertCommand(ds);
            new EfrsbDemandDAO(conn).DoUpdateCommand(ds);

            var stored = new EfrsbDemandDAO(conn).DoSelectByManProcId(manProcId).EfrsbDemand;
            Assert.Equal(2, stored.Count);
            Assert.NotNull(stored.FindByid(finish.id));
            Assert.Equal("14650002", stored.FindByid(notice.id).message_number);
        }
    }
}
