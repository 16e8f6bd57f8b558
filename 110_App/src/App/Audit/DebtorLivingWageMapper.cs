/*
 * Builds a debtor's living-wage summary from a debtor row and the wage amounts passed in. Identity
 * fields are copied and the debtor's own sum is chosen by employment status. Allowances for active
 * dependents, loaded from the family repository, are then added and both parts are totalled.
 * FillPaymentReceiver runs on its own or, when calcRcPayments is set, from ToLivingWageInfo; it
 * fills receiver details from row fields and a JSON receiver stored in the row, and for the
 * PermissonFund kind reads bank details from repositories instead.
 */
namespace App.Audit
{
    using System.Linq;
    using DataSync;
    using App.CreditorDemands;
    using DataAccess;
    using OBVEVO.Domain.Debtor;
    using OBVEVO.Domain.Debtor.ReceivingPayments;
    using OBVEVO.Domain.DebtorFamily;
    using System;
    using AmaCore;
    using App.Data4;
    using App.Shared;
    using Reporting2;
    /// <summary>
    /// Provides methods to convert active data row to persisted domain.
    /// </summary>
    /// 
    public static class DebtorLivingWageMapper
    {
        public static DebtorLivingWageInfo ToLivingWageInfo(this DebtorTable.DebtorRow r, Guid monProcId, decimal clWage, decimal pnWage, decimal lwSum, bool calcRcPayments = false)
        {
            var dbLWVm = new DebtorLivingWageInfo
            {
                DebtorId = r.A.ToString(),
                ManProcId = monProcId.ToString(),
                DebtorName = r.B,
                IsConfirmed = r.aM,
                Region = r.aG ? r.K : r.I
            };
            // Both flags are checked in turn, so when aF and af are both true the later assignment
            // wins and the status is Pensioner.
            if (r.aF)
            {
                dbLWVm.EmployeeStatus = EmployeeStatus.Employable;
            }
            if (r.af)
            {
                dbLWVm.EmployeeStatus = EmployeeStatus.Pensioner;
            }
            // Only these two statuses set DebtorLivingWageSum: an employable debtor gets lwSum and
            // a pensioner gets pnWage; any other status leaves it unset.
            switch (dbLWVm.EmployeeStatus)
            {
                case EmployeeStatus.Employable:
                    {
                        dbLWVm.DebtorLivingWageSum = lwSum;
                        break;
                    }
                case EmployeeStatus.Pensioner:
                    {
                        dbLWVm.DebtorLivingWageSum = pnWage;
                        break;
                    }
            }

            if (calcRcPayments)
            {
                dbLWVm.ReceivingPaymentsInfo = new PaymentReceiverTabInfo();
                dbLWVm.ReceivingPaymentsInfo.FillPaymentReceiver(r);
            }
            // Dependent allowances are added only when r.bt() is false and r.aD holds text;
            // otherwise DependentLivingWageSum keeps its initial value.
            if (!r.bt() && !string.IsNullOrEmpty(r.aD))
            {
                var dr = new DebtorFamilyRepository(DbConnectionManager.Connection);
                var deps = dr.GetActiveByDebtor(r.A, null);
                // Each Full dependent adds clWage and each Half dependent adds half of it, while
                // other types add nothing; with clWage 12000, one Full and one Half give 18000.
                foreach (var item in deps)
                {
                    if (item.LivingWageType == LivingWageTypes.Full)
                    {
                        dbLWVm.DependentLivingWageSum += clWage;
                    }
                    if (item.LivingWageType == LivingWageTypes.Half)
                    {
                        dbLWVm.DependentLivingWageSum += clWage / 2;
                    }
                }
            }
            // With lwSum 15000 for an employable debtor and the 18000 above, PaymentSum is 33000.
            dbLWVm.PaymentSum = dbLWVm.DependentLivingWageSum + dbLWVm.DebtorLivingWageSum;
            return dbLWVm;
        }
        public static PaymentReceiverTabInfo FillPaymentReceiver(this PaymentReceiverTabInfo vm, DebtorTable.DebtorRow r)
        {
            vm.TransferKind = (TransferKindEnum)r.ak;
            vm.IsReceive = r.aK;
            vm.AccountGroup = r.aL;
            // Id is set only when r.Ch() is false; otherwise it keeps whatever the passed object
            // held.
            if (!r.Ch())
            {
                vm.Id = r.al.ToString();
            }
            // Without stored receiver JSON, only the kind, receive flag, account group and Id are
            // filled.
            if (!string.IsNullOrEmpty(r.am))
            {
                var receiver = Newtonsoft.Json.JsonConvert.DeserializeObject<PaymentReceiver>(r.am);
                if (vm.TransferKind == TransferKindEnum.CashForDebtor || vm.TransferKind == TransferKindEnum.PermissonFund)
                {
                    // For CashForDebtor and PermissonFund the name is composed from the row's name
                    // parts, with no middle part when r.bh() is true; other kinds take the name
                    // from the JSON.
                    vm.Name = TextUtils.FormatPersonName(r.w, r.bh() ? null : r.X, r.x);
                }
                else
                {
                    vm.Name = receiver.Name;
                }
                if (vm.TransferKind == TransferKindEnum.PermissonFund)
                {
                    vm.NameDeclension = FioDeclensionFormatter.DeclineFioStrings(r);
                    // PermissonFund takes bank data from repositories rather than from the JSON:
                    // the first entry with code 1 for this debtor is read, and if there is none no
                    // bank, INN, address or account fields are set.
                    var account = EntryRepository.LoadByIdAndCode(r.A, 1).A.FirstOrDefault();
                    if (account != null)
                    {
                        var bank = AddressRepository.LoadByKey(account.b, null, null).A.FirstOrDefault();
                        if (bank != null)
                        {
                            // A bank counts as the main bank when ba() is true or its aA equals
                            // its own key; otherwise it is stored as the branch, its BIK is used,
                            // and the main bank is loaded through aA, leaving MainBank null if not
                            // found.
                            if (bank.ba() || bank.aA == bank.A)
                            {
                                vm.MainBank = BankAccountMapper.ToBankInfo(bank);
                                vm.BIK = vm.MainBank.BIK;
                            }
                            else
                            {
                                vm.BranchBank = BankAccountMapper.ToBankInfo(bank);
                                vm.BIK = vm.BranchBank.BIK;
                                var mBank = AddressRepository.LoadByKey(bank.aA, null, null).A.FirstOrDefault();
                                if (mBank != null)
                                {
                                    vm.MainBank = BankAccountMapper.ToBankInfo(mBank);
                                }
                            }
                        }
                        vm.INN = account.aA() ? string.Empty : account.H;
                        // OGRN comes from the main bank, so it is null when no main bank was
                        // resolved.
                        vm.OGRN = vm.MainBank?.OGRN;
                        vm.Address = TextUtils.JoinParts(account.D, account.d, account.E, account.e, TextUtils.JoinMode.Standard);
                        vm.AccountNumber = account.B;
                    }
                }
                else
                {
                    vm.MainBank = receiver.MainBank;
                    vm.BranchBank = receiver.BranchBank;
                    vm.INN = receiver.INN;
                    vm.OGRN = receiver.OGRN;
                    vm.Address = receiver.Address;
                    vm.BIK = receiver.BIK;
                    vm.AccountNumber = receiver.AccountNumber;
                }
            }
            return vm;
        }
    }
}
