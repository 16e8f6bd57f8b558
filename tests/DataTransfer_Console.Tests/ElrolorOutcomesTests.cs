using System;
using System.Collections.Generic;
using GARTARO.Settings;
using GARTARO.Settings.Interfaces;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Xunit;

/// <summary>
/// The exchange's expenses for the procedure's EFRSB publications (ElrolorOutcomesBO, which the transfer runs
/// when AddElrolorOutcomes is set): a message gets one expense of the manager's own funds at the settings'
/// price, and a message whose number already has one is skipped.
/// </summary>
public class ElrolorOutcomesTests : IDisposable
{
    readonly SchemaDatabase _db = new SchemaDatabase();
    readonly Guid _manProcId = Guid.NewGuid();
    readonly Guid _debtorId = Guid.NewGuid();
    readonly Guid _accountId = Guid.NewGuid();

    public ElrolorOutcomesTests()
    {
        _db.Insert("Deptor", ("deptor_id", _debtorId), ("name", "ООО \"Должник\""), ("inn", "7701000001"));
        _db.Insert("ManagerProcedure", ("manproc_id", _manProcId), ("deptor_id", _debtorId));
        _db.Insert("Account", ("account_id", _accountId), ("manproc_id", _manProcId), ("account_group", 0));
        _db.Insert("ElrolorMessages", ("debtor_id", _debtorId), ("publish_date", new DateTime(2024, 5, 20, 14, 0, 0)),
            ("message_type", "Auction"), ("message_number", "14012345"));
        DB.g_Connection = _db.Open();
    }

    [Fact]
    public void MessageGetsOneExpenseAndASecondRunSkipsItsNumber()
    {
        var bo = new ElrolorOutcomesBO();
        var added = new List<OutcomeAddedEventArgs>();
        var skipped = new List<FedresursMsgNumberAccountTransactionInfo>();
        bo.AddedOutcome += (s, e) => added.Add(e);
        bo.SkippedDublicateOutcome += info => skipped.Add(info);
        var user = Guid.NewGuid();

        Assert.Equal(1, bo.AddOutcomesOnElrolorMessages(_manProcId, false, user, true));
        var price = ((IAMAPSettings)CommonSettings.AMASettings).ElrolorOutcomesCost[new DateTime(2024, 5, 20)].CompanyCost;
        var e1 = Assert.Single(added);
        Assert.Equal(new DateTime(2024, 5, 20), e1.PaymentDate);
        Assert.Equal(price, e1.Sum);
        var row = Assert.Single(AccountTransactionBO.GetByAccountId(_accountId).AccountTransaction);
        Assert.Equal(-price, row.amount);
        Assert.Equal((int)DBCommon.AccountingTypeEnum.Outcome, row.transaction_type);
        Assert.True(row.outcome_is_confirmed);
        Assert.Equal(user, row.author);
        Assert.Equal("14012345", row.fedresurs_message_num);
        Assert.Equal("20 мая 14012345", row.payment_basing);

        Assert.Equal(0, bo.AddOutcomesOnElrolorMessages(_manProcId, false, user, true));
        var info = Assert.Single(skipped);
        Assert.Equal(14012345L, info.FedresursMessageNum);
        Assert.Equal("ООО \"Должник\"", info.DebtorName);
        Assert.Single(AccountTransactionBO.GetByAccountId(_accountId).AccountTransaction);
    }

    public void Dispose()
    {
        DB.g_Connection.Close();
        _db.Dispose();
    }
}
