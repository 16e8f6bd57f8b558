using System;
using System.Collections.Generic;
using System.Reflection;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using Xunit;

// The steps work on the one shared connection DB.g_Connection, as the other classes here do: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The data exchange's EFRSB steps (DataTransfer runs them in this order after loading the messages): the
/// published messages in ElrolorMessages are matched with the notices the procedure waits for (EfrsbDemand)
/// and their number, date and identifier are written into the notice, the procedure and the meeting.
/// </summary>
public class EfrsbMessageTests : IDisposable
{
    static readonly Assembly Library = typeof(DataTransferSettings).Assembly;
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly List<string> _errors = new List<string>();
    readonly Guid _debtorId = Guid.NewGuid();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _demandId = Guid.NewGuid();
    readonly Guid _messageGuid = Guid.NewGuid();
    readonly DataTransferProcedureInfo _procedure;

    public EfrsbMessageTests()
    {
        // A competitive proceedings (procedure 2) of a company debtor.
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("fullname", "ООО \"Должник\""));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")));
        _procedure = new DataTransferProcedureInfo { ManProcID = _manProcId, ProcedureId = new Guid("00000002-0000-0000-0000-000000000000"), ProcType = "КП" };
        _procedure.DebtorInfo.ID = _debtorId;
        _procedure.DebtorInfo.ShortName = "ООО \"Должник\"";
        DB.g_Connection = _db.Open();
    }

    void Demand(short messageType, Guid? itemId) =>
        _db.Insert("EfrsbDemand", ("id", _demandId), ("manager_procedure_id", _manProcId), ("debtor_id", _debtorId), ("item_id", itemId),
            ("message_type", messageType), ("date_need_occurrence", new DateTime(2024, 3, 1)), ("date_estimated", new DateTime(2024, 4, 1)));

    void Message(string messageType, string number, short decreeType = -1, string body = null) =>
        _db.Insert("ElrolorMessages", ("debtor_id", _debtorId), ("revision", 1), ("publish_date", new DateTime(2024, 3, 15, 10, 0, 0)),
            ("message_type", messageType), ("message_number", number), ("message_guid", _messageGuid), ("arbitral_decree_type", decreeType), ("body", body));

    void RunStep(string type, string method)
    {
        Action<string> none = _ => { }, error = _errors.Add;
        Library.GetType(type, true).GetMethod(method, BindingFlags.Public | BindingFlags.Static)
            .Invoke(null, new object[] { new List<DataTransferProcedureInfo> { _procedure }, (Action)(() => { }), none, error });
        Assert.Empty(_errors);
    }

    [Fact]
    public void ProcedureStartMessageIsWrittenIntoTheNoticeAndTheProcedure()
    {
        // The decree that opens competitive proceedings (7) answers the procedure's court-act notice.
        Demand(1, null);
        Message("ArbitralDecree", "1001", decreeType: 7);

        RunStep("ClaimInclusionEstimates.EfrsbMessageSync", "ApplyProcedureStartMessages");

        Assert.Equal("1001", _db.Scalar("SELECT message_number FROM EfrsbDemand"));
        Assert.Equal(_messageGuid, _db.Scalar("SELECT message_efrsb_identity FROM EfrsbDemand"));
        Assert.Equal("1001", _db.Scalar("SELECT fedresurs_number FROM ManagerProcedure"));
        Assert.Equal(new DateTime(2024, 3, 15, 10, 0, 0), _db.Scalar("SELECT fedresurs_date FROM ManagerProcedure"));
    }

    [Fact]
    public void MeetingResultMessageIsWrittenIntoTheMeeting()
    {
        var assemblyId = Guid.NewGuid();
        _db.Insert("Assembly", ("assembly_id", assemblyId), ("manproc_id", _manProcId), ("json", "{\"номерСообщенияЕФРСБ\":\"900\"}"));
        Demand(4, assemblyId);
        Message("MeetingResult", "1002");

        RunStep("ClaimInclusionEstimates.EfrsbMessageSync", "ApplyMeetingMessages");

        var json = (string)_db.Scalar("SELECT json FROM Assembly");
        // The results number joins the announcement's number the meeting already had.
        Assert.Contains("\"номерСообщенияОРезультатахЕФРСБ\":\"1002\"", json);
        Assert.Contains("\"номерСообщенияЕФРСБ\":\"900\"", json);
        Assert.Equal("1002", _db.Scalar("SELECT message_number FROM EfrsbDemand"));
    }

    /// <summary>The creditor's claim of the registry whose notice (item_id) the demand is; INN 7701000001.</summary>
    Guid Claim(short queue)
    {
        var contactId = Guid.NewGuid();
        var registryId = Guid.NewGuid();
        var claimId = Guid.NewGuid();
        _db.Insert("Contact", ("contact_id", contactId), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")),
            ("lastname", "ООО \"Поставщик\""), ("inn", "7701000001"));
        _db.Insert("CreditorRegistry", ("registry_id", registryId), ("root_id", registryId), ("manproc_id", _manProcId),
            ("contact_id", contactId), ("queue", queue), ("part", (short)0));
        _db.Insert("CreditorClaim", ("claim_id", claimId), ("root_id", claimId), ("registry_id", registryId), ("claim_sum", 5000m),
            ("receipt_date", new DateTime(2024, 2, 20)), ("date_in", new DateTime(2024, 2, 28)), ("include", true), ("is_denied", false));
        return claimId;
    }

    static string Body(Guid messageGuid, string info) =>
        $"<MessageData><MessageGUID>{messageGuid}</MessageGUID><MessageInfo>{info}</MessageInfo></MessageData>";

    [Fact]
    public void NoticeOfAReceivedClaimIsLinkedToTheCreditorsClaim()
    {
        Demand(25, Claim(3));
        Message("ReceivingCreditorDemand2", "1003", body: Body(_messageGuid,
            "<ReceivingCreditorDemand2><Demands><Demand><DateReceived>2024-02-20T00:00:00</DateReceived>" +
            "<Creditor><Inn>7701000001</Inn></Creditor><Sum>5000</Sum></Demand></Demands></ReceivingCreditorDemand2>"));

        _db.WriteSettings();
        RunStep("ClaimInclusionEstimates.ReceivingDemandProcessor", "ProcessReceivingDemands");

        Assert.Equal("1003", _db.Scalar("SELECT message_number FROM EfrsbDemand"));
        Assert.Equal(_messageGuid, _db.Scalar("SELECT message_efrsb_identity FROM EfrsbDemand"));
    }

    [Fact]
    public void MessageOfAClaimIncludedInTheRegistryIsLinkedByItsQueue()
    {
        Demand(26, Claim(3));
        // The third queue of the registry (3) is the message's ThirdQueue: the earlier message of the same creditor's
        // claim in the second queue is not its message.
        Message("CreditorsDemandRegistered", "1005", body: Body(_messageGuid, Registered("SecondQueue")));
        Message("CreditorsDemandRegistered", "1004", body: Body(_messageGuid, Registered("ThirdQueue")));

        _db.WriteSettings();
        RunStep("ClaimReceiptEstimates.DemandMessageLinker", "Run");

        Assert.Equal("1004", _db.Scalar("SELECT message_number FROM EfrsbDemand"));
        Assert.Equal(_messageGuid, _db.Scalar("SELECT message_efrsb_identity FROM EfrsbDemand"));
    }

    static string Registered(string queue) =>
        "<CreditorsDemandRegistered><Demands><Demand><DateRegistered>2024-02-28T00:00:00</DateRegistered>" +
        $"<Creditor><Inn>7701000001</Inn></Creditor><Queue><Code>{queue}</Code></Queue></Demand></Demands></CreditorsDemandRegistered>";

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
