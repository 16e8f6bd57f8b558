using System;
using System.Linq;
using GARTARO.AutomationEFRSB.Controllers;
using GARTARO.EFRSB.DB.Datasets;
using GARTARO.EFRSB.DB.Models;
using Interop.Elrolor.Model;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// What the EFRSB data form awaits for a procedure made in a fresh database: the notice of the
/// procedure's introduction and the notice of a meeting, with the period the notice is due in.
/// </summary>
public class EfrsbDemandTests : IDisposable
{
    static readonly Guid Manager = Guid.NewGuid(), Debtor = Guid.NewGuid(), ManProc = Guid.NewGuid();
    static readonly Guid PropertyRealization = new Guid("0000000a-0000-0000-0000-000000000000");
    readonly SchemaDatabase _db = new SchemaDatabase();

    public EfrsbDemandTests()
    {
        _db.Insert("Manager", ("manager_id", Manager), ("lastname", "Петров"));
        _db.Insert("Deptor", ("deptor_id", Debtor), ("name", "Иванова Мария Сергеевна"), ("last_name", "Иванова"),
            ("first_name", "Мария"), ("middle_name", "Сергеевна"));
        _db.Insert("ManagerProcedure", ("manproc_id", ManProc), ("manager_id", Manager), ("procedure_id", PropertyRealization),
            ("deptor_id", Debtor), ("procedure_start", new DateTime(2023, 3, 1)), ("proc_start_resolute", new DateTime(2023, 2, 22)));
        DB.g_Connection = _db.Open();
    }

    public void Dispose()
    {
        DB.g_Connection.Close();
        DB.g_Connection = null;
        _db.Dispose();
    }

    [Fact]
    public void IntroductionOfPropertyRealizationIsAwaitedForThirtyDaysFromTheResolution()
    {
        var manProc = ManagerProcedureBO.GetByManProcId(ManProc).ManagerProcedure[0];

        var data = DataAboutMessageEfrsbController.GetNewDataEfrsb(manProc);

        Assert.Equal(MessageType.ArbitralDecree, data.MessageType);
        Assert.Equal(ArbitralDecreeType.ArbitralDecree19, data.ArbitralDecreeType);
        Assert.Equal("Публикация сведений о введении процедуры", data.EventName);
        Assert.Equal("О признании гражданина банкротом и введении РИ", data.MessageTypeName);
        Assert.Equal(new DateTime(2023, 2, 22), data.NeedOccurrenceDate);
        Assert.Equal(new DateTime(2023, 3, 24), data.EstimatedDate);
        Assert.Equal("Иванова М. С., РИ", data.ProcedureName);
    }

    [Theory]
    [InlineData(2, MessageType.Committee, ItemType.CreditorsCommittee)]
    [InlineData(1, MessageType.Meeting, ItemType.CreditorsMeeting)]
    [InlineData(3, MessageType.MeetingWorker, ItemType.WorkersMeeting)]
    public void MeetingNoticeIsDueBeforeTheMeeting(short assemblyType, MessageType expected, ItemType item)
    {
        var meetings = new AssemblyDS();
        var meeting = meetings.Assembly.NewAssemblyRow();
        meeting.assembly_id = Guid.NewGuid();
        meeting.manproc_id = ManProc;
        meeting.type = assemblyType;
        meeting.assembly_date = new DateTime(2024, 5, 15);
        var demands = new EfrsbDemandDS();
        var demand = demands.EfrsbDemand.NewEfrsbDemandRow();

        EfrsbDemandController.SetEfrsbDemandRowFromProcedureData(demand, meeting, false);

        Assert.Equal((short)expected, demand.message_type);
        Assert.Equal((short)item, demand.item_type);
        Assert.Equal((short)ArbitralDecreeType.None, demand.message_arbitral_decree_type);
        Assert.Equal(meeting.assembly_id, demand.item_id);
        Assert.Equal(new DateTime(2024, 5, 14), demand.date_estimated);
        Assert.Equal(new DateTime(2024, 4, 1), demand.date_need_occurrence);
    }

    [Fact]
    public void ClaimMovedInTheRegistryGetsItsReceivedAndRegisteredNoticesOnce()
    {
        var claim = new CreditorRegistryDS().CreditorClaim.NewCreditorClaimRow();
        claim.claim_id = Guid.NewGuid();
        claim.receipt_date = new DateTime(2024, 3, 4);
        claim.date_in = new DateTime(2024, 3, 11);

        EfrsbDemandController.CreateEfrsbDemandIfNotExist(ManProc, Debtor, claim);
        EfrsbDemandController.CreateEfrsbDemandIfNotExist(ManProc, Debtor, claim);

        var demands = new GARTARO.EFRSB.DB.DAO.EfrsbDemandDAO(DB.g_Connection)
            .DoSelectCommandByManProcIditemIdAndItemType(ManProc, claim.claim_id, (short)ItemType.CreditorClaim).EfrsbDemand;
        Assert.Equal(2, demands.Count);
        var received = demands.Single(d => d.message_type == (short)MessageType.ReceivingCreditorDemand2);
        var registered = demands.Single(d => d.message_type == (short)MessageType.CreditorsDemandRegistered);
        Assert.Equal(claim.receipt_date, received.date_need_occurrence);
        Assert.Equal(claim.date_in, registered.date_need_occurrence);
        Assert.True(received.date_estimated > received.date_need_occurrence);
        Assert.Equal(Debtor, registered.debtor_id);
    }
}
