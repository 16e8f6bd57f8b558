using System;
using System.IO;
using System.Linq;
using System.Globalization;
using System.Text;
using System.Threading;
using System.Xml.Linq;
using OBVEVO.Data;
using OBVEVO.DataExchange;
using OBVEVO.DataExchange.DatamartExport;
using OBVEVO.DataExchange.Exceptions;
using OBVEVO.DataExchange.Xml;
using Xunit;

/// <summary>
/// The datamart export of a procedure's current claims (current_claims.xml of the archive), built from the
/// database and checked against the embedded rtt-scheme.xsd, as the data exchange runs it.
/// </summary>
public class DatamartExportTests : IDisposable
{
    static readonly XNamespace Ns = "myNamespace";
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly CultureInfo _culture = Thread.CurrentThread.CurrentCulture;

    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _debtorId = Guid.NewGuid();
    readonly Guid _creditorId = Guid.NewGuid();
    readonly Guid _registryId = Guid.NewGuid();
    readonly Guid _claimId = Guid.NewGuid();

    public DatamartExportTests()
    {
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("fullname", "ООО \"Должник\""), ("inn", "7701000001"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId),
            ("procedure_id", new Guid("00000002-0000-0000-0000-000000000000")), ("verdict_def_id", "А40-1/2023"));
        _db.Insert("Contact", ("contact_id", _creditorId), ("type_id", new Guid("00000003-0000-0000-0000-000000000000")),
            ("lastname", "Поставщик"), ("shortname", "ООО \"Поставщик\""), ("inn", "7702000002"));
        // A current claim of the first current queue (11) with one confirmed and one unconfirmed repayment.
        _db.Insert("CreditorRegistry", ("registry_id", _registryId), ("root_id", _registryId), ("manproc_id", _manProcId),
            ("contact_id", _creditorId), ("queue", (short)11), ("part", (short)0), ("number_line", 1));
        _db.Insert("CreditorClaim", ("claim_id", _claimId), ("registry_id", _registryId), ("claim_sum", 1500.50m),
            ("claim_date", new DateTime(2023, 3, 1)), ("claim", "Договор поставки"), ("commitment", "Поставка"), ("number_line", 1));
        Repayment(300m, confirmed: true);
        Repayment(200m, confirmed: false);
        DB.g_Connection = _db.Open();
        // The program runs in the Russian culture (its Main sets it); the XML models read their dates in it.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("ru-RU");
    }

    void Repayment(decimal sum, bool confirmed)
    {
        var outcomeId = Guid.NewGuid();
        var histId = Guid.NewGuid();
        _db.Insert("AccountTransaction", ("transaction_id", outcomeId), ("amount", sum), ("outcome_is_confirmed", confirmed));
        _db.Insert("CreditorClaimHistory", ("hist_id", histId), ("root_id", histId), ("claim_id", _claimId),
            ("date_paid", new DateTime(2023, 4, 1)), ("sum_paid", sum), ("outcome_id", outcomeId));
    }

    [Fact]
    public void CurrentClaimsExportValidatesAndHoldsTheCreditorsClaims()
    {
        AssertCurrentClaims(new CurrentClaimsInfoBuilder().CreateXml(_manProcId));
    }

    /// <summary>The same export in the library's other version (OBVEVO.CaseBook, the one 140 runs).</summary>
    [Fact]
    public void CaseBookCurrentClaimsExportValidatesAndHoldsTheCreditorsClaims()
    {
        AssertCurrentClaims(new OBVEVO.CaseBook.Xml.CurrentClaimsInfoBuilder().CreateXml(_manProcId));
    }

    void AssertCurrentClaims(byte[] xml)
    {
        var doc = XDocument.Load(new MemoryStream(xml));
        Assert.Equal(Ns + "Оперативно_рабочая_информация_о_текущих_требованиях", doc.Root.Name);
        Assert.Equal("ООО \"Должник\"", doc.Root.Element(Ns + "Должник").Element(Ns + "Наименование").Value);
        var creditor = doc.Root.Element(Ns + "Кредиторы").Elements(Ns + "Кредитор").Single();
        Assert.Equal(_creditorId.ToString(), creditor.Element(Ns + "ID_Кредитора").Value);
        Assert.Equal("7702000002", creditor.Element(Ns + "Организация").Element(Ns + "ИНН").Value);
        var claim = creditor.Element(Ns + "Требования").Elements(Ns + "Требование").Single();
        Assert.Equal("1", claim.Element(Ns + "Очередь").Value);
        // The unconfirmed repayment is left out.
        var repayment = claim.Element(Ns + "Погашения").Elements(Ns + "Погашение").Single();
        Assert.Equal(300m, decimal.Parse(repayment.Element(Ns + "Сумма").Value));
    }

    /// <summary>
    /// The registry of the archive (OperatingInfoXmlBuilder): a creditor's written-off entry is left out, and a
    /// repayment entered in the registry without a note is read.
    /// </summary>
    [Fact]
    public void RegistryLeavesOutWrittenOffEntriesAndReadsRepaymentsWithoutNote()
    {
        var included = RegistryClaim((short)DBCommon.CreditorRegistryState.CONFIRMED);
        RegistryClaim((short)DBCommon.CreditorRegistryState.LEAVE);
        var histId = Guid.NewGuid();
        _db.Insert("CreditorClaimHistory", ("hist_id", histId), ("root_id", histId), ("claim_id", included),
            ("date_paid", new DateTime(2023, 5, 1)), ("sum_paid", 100m), ("date_in", new DateTime(2023, 5, 2)));

        var creditor = Assert.Single(new OperatingInfoXmlBuilder().FillCreditors(_manProcId));
        var claim = Assert.Single(creditor.Claims);
        Assert.Equal(included, claim.ClaimId);
        Assert.Equal("02.05.2023", Assert.Single(claim.ClaimHistories).Реестр.Внесено.Дата);
    }

    Guid RegistryClaim(short queue)
    {
        Guid registryId = Guid.NewGuid(), claimId = Guid.NewGuid();
        _db.Insert("CreditorRegistry", ("registry_id", registryId), ("root_id", registryId), ("manproc_id", _manProcId),
            ("contact_id", _creditorId), ("queue", queue), ("part", (short)0), ("number_line", 1));
        _db.Insert("CreditorClaim", ("claim_id", claimId), ("registry_id", registryId), ("claim_sum", 1000m), ("number_line", 1));
        return claimId;
    }

    /// <summary>
    /// The archive built again for a procedure whose sections have not changed hashes as the last one did, so
    /// nothing is built for upload (null).
    /// </summary>
    [Fact]
    public void ArchiveOfUnchangedSectionsIsNotBuiltAgain()
    {
        var procedure = new DataTransferProcedureInfo { ManProcID = _manProcId, AllowSendRttToDatamart = true };

        Assert.NotNull(ExportDataPrepare.TryBuildDataMartArchieve(new DataTransferManagerInfo(), procedure, procedure.DebtorInfo));
        Assert.Null(ExportDataPrepare.TryBuildDataMartArchieve(new DataTransferManagerInfo(), procedure, procedure.DebtorInfo));
    }

    [Fact]
    public void ValidatorRejectsXmlThatBreaksTheSchema()
    {
        var xml = "<Оперативно_рабочая_информация_о_текущих_требованиях xmlns=\"myNamespace\"><Кредиторы><Кредитор>" +
                  "<ID_Кредитора>not-a-guid</ID_Кредитора></Кредитор></Кредиторы></Оперативно_рабочая_информация_о_текущих_требованиях>";

        var error = Assert.Throws<XmlValidationResultException>(() =>
            new OperatingInfoXmlValidator().Validate(new MemoryStream(Encoding.UTF8.GetBytes(xml)), DatamartXmlTypes.CurrentClaims));
        Assert.NotEmpty(error.Errors);
    }

    public void Dispose()
    {
        Thread.CurrentThread.CurrentCulture = _culture;
        DB.g_Connection?.Dispose();
        DB.g_Connection = null;
        _db.Dispose();
    }
}
