using System;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Mail;
using OBVEVO.DBUpdate.MailUpdate;
using Xunit;

/// <summary>
/// The update to 3.99.1 writes the report sentence of each letter (001 MailUpdateReportString): a sent request by its
/// kind and the procedure's type, a received answer to the debtor's request by the debtor's name in the genitive.
/// </summary>
public class MailReportStringTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _requestId = Guid.NewGuid();
    readonly Guid _answerId = Guid.NewGuid();

    public MailReportStringTests()
    {
        var debtorId = Guid.NewGuid();
        _db.Insert("Deptor", ("deptor_id", debtorId), ("fullname", "ООО \"Ромашка\""), ("inn", "7701000001"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", debtorId),
            ("procedure_id", DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew)), ("closed", false));
        // The request to the debtor's director (kind 11) and its answer.
        _db.Insert("MailOut", ("mail_id", _requestId), ("manproc_id", _manProcId), ("type_request", 11), ("sender", "Иванов Иван Иванович"),
            ("document_name", "Запрос"), ("send_date", new DateTime(2024, 3, 1)));
        _db.Insert("MailIn", ("mail_id", _answerId), ("manproc_id", _manProcId), ("reply_id", _requestId), ("sender", "Иванов Иван Иванович"),
            ("receipt_date", new DateTime(2024, 3, 20)), ("notes", "имущества нет"));
        DB.g_Connection = _db.Open();
    }

    [Fact]
    public void SentRequestAndItsAnswerGetTheirReportSentences()
    {
        new MailUpdateReportString().Update(DB.g_Connection, "3.99.1");

        var request = MailOutBO.GetById(_requestId).MailOut[0];
        Assert.StartsWith("Направлено уведомление органам управления должника об ограничениях", request.report_string);
        Assert.True(request.include_report);
        var answer = MailInBO.GetById(_answerId).MailIn[0];
        Assert.EndsWith("получен ответ от ООО \"Ромашка\", который содержит следующие сведения: имущества нет", answer.report_string);
    }

    [Fact]
    public void RequestsWithoutASenderGetTheirSentenceWithoutIt()
    {
        Guid other = Guid.NewGuid(), transport = Guid.NewGuid();
        _db.Insert("MailOut", ("mail_id", other), ("manproc_id", _manProcId), ("type_request", 0), ("document_name", "Запрос о судимости"));
        _db.Insert("MailOut", ("mail_id", transport), ("manproc_id", _manProcId), ("type_request", 2), ("document_name", "Запрос"));

        new MailUpdateReportString().Update(DB.g_Connection, "3.99.1");

        Assert.Equal("Направлен Запрос о судимости", MailOutBO.GetById(other).MailOut[0].report_string);
        Assert.Equal("Направлен запрос об имеющемся имуществе должника", MailOutBO.GetById(transport).MailOut[0].report_string);
    }

    public void Dispose()
    {
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
