/*
 * Models the debtor's finances as nested typed lists: DebtorSection wraps DebtorInfo2, which holds
 * debts, incomes, assets, vehicles, insurance and expenses. Every constructor here creates its
 * child sets, lists and PartyDetails, so a new DebtorInfo2 can be filled without null checks at
 * any level. Each record owns its own PartyDetails instead of sharing one. Amounts, dates and
 * values are kept as text, so readers must parse them and handle text that fails to parse.
 */
using App.ClaimQueries;
using App.Records;
using App.Resources;
using System.Collections.Generic;

namespace Bankruptcy.Core
{
    public class DebtorSection
    {
        /// <summary>
        /// Not initialized here. CaseBundle's constructor assigns a new DebtorInfo2, but a
        /// DebtorSection created elsewhere starts with a null Info.
        /// </summary>
        public DebtorInfo2 Info;
    }

    /// <summary>
    /// Assets, Vehicles and Insurances are flat lists, while debts, incomes and expenses are
    /// grouped by category in their own set classes.
    /// </summary>
    public class DebtorInfo2
    {
        public DebtSet Debts;
        public IncomeSet Incomes;
        public IList<Asset> Assets;
        public IList<Vehicle> Vehicles;
        public IList<Insurance2> Insurances;
        public ExpenseSet Expenses;

        /// <summary>
        /// Builds the whole subtree at once, so Debts.SecuredDebts or Expenses.Food can be used
        /// immediately after construction.
        /// </summary>
        public DebtorInfo2()
        {
            Debts = new DebtSet();
            Incomes = new IncomeSet();
            Assets = new List<Asset>();
            Vehicles = new List<Vehicle>();
            Insurances = new List<Insurance2>();
            Expenses = new ExpenseSet();
        }
    }

    public class DebtSet
    {
        public IList<SecuredDebt> SecuredDebts;
        public IList<UnsecuredDebt> UnsecuredDebts;
        public IList<PriorityDebt> PriorityDebts;
        public IList<ContingentDebt> ContingentDebts;
        public IList<DisputedDebt> DisputedDebts;

        /// <summary>
        /// Each category has its own list typed to an Obligation subclass, so a debt's category is
        /// fixed by the list and type it is stored in, not by a field.
        /// </summary>
        public DebtSet()
        {
            SecuredDebts = new List<SecuredDebt>();
            UnsecuredDebts = new List<UnsecuredDebt>();
            PriorityDebts = new List<PriorityDebt>();
            ContingentDebts = new List<ContingentDebt>();
            DisputedDebts = new List<DisputedDebt>();
        }
    }

    public class Obligation
    {
        public PartyDetails Details;
        public string Label;
        public string Creditor;
        public string Code;
        public string Account;
        public string Amount;
        public string Reason;
        public string Terms;
        public string Status;
        public string Period;
        public string Frequency;
        public string Notes;
        public string Reference;

        /// <summary>
        /// Code and Reference start from the same StringTable entry used for Household.Kind; all
        /// other text starts empty.
        /// </summary>
        public Obligation()
        {
            Details = new PartyDetails();
            Label = string.Empty;
            Creditor = string.Empty;
            Code = StringTable.LocalText511();
            Account = string.Empty;
            Amount = string.Empty;
            Reason = string.Empty;
            Terms = string.Empty;
            Status = string.Empty;
            Period = string.Empty;
            Frequency = string.Empty;
            Reference = StringTable.LocalText511();
            Notes = string.Empty;
        }
    }

    public class IncomeSet
    {
        public IList<WageIncome> Wages;
        public IList<SalaryIncome> Salaries;
        public IList<RentalIncome> Rentals;
        public IList<DividendIncome> Dividends;
        public IList<PensionIncome> Pensions;
        public IList<AlimonyIncome> Alimony;
        public IList<OtherIncome> Other;

        /// <summary>
        /// Every income list starts empty; the element types are Income subclasses declared in
        /// App.Records.
        /// </summary>
        public IncomeSet()
        {
            Wages = new List<WageIncome>();
            Salaries = new List<SalaryIncome>();
            Rentals = new List<RentalIncome>();
            Dividends = new List<DividendIncome>();
            Pensions = new List<PensionIncome>();
            Alimony = new List<AlimonyIncome>();
            Other = new List<OtherIncome>();
        }
    }

    public class Income
    {
        public PartyDetails Details;
        public string Label;
        public string Employer;
        public string Start;
        public string Account;
        public string Currency;
        public string Note;
        public string Amount;
        public string Status;
        public string Reason;
        public string Code;
        public string Source;

        /// <summary>
        /// Currency and Source start from StringTable entries. Note is never assigned here and so
        /// starts null, unlike the other text fields; code that reads it must allow for null.
        /// </summary>
        public Income()
        {
            Details = new PartyDetails();
            Label = string.Empty;
            Employer = string.Empty;
            Start = string.Empty;
            Account = string.Empty;
            Currency = StringTable.LocalText511();
            Amount = string.Empty;
            Status = string.Empty;
            Reason = string.Empty;
            Code = string.Empty;
            Source = StringTable.aGo();
        }
    }

    public class Asset
    {
        public PartyDetails Details;
        public string Label;
        public string Owner;
        public string Location;
        public string Description;
        public string Status;
        public string Notes;
        public string Category;
        public string Reference;
        public string Period;

        /// <summary>
        /// Location and Category come from StringTable; Category uses the same entry as
        /// PriorityCreditor.Priority.
        /// </summary>
        public Asset()
        {
            Details = new PartyDetails();
            Label = string.Empty;
            Owner = string.Empty;
            Location = StringTable.bjo();
            Description = string.Empty;
            Status = string.Empty;
            Notes = string.Empty;
            Category = StringTable.Bpa();
            Reference = string.Empty;
            Period = string.Empty;
        }
    }

    public class Vehicle
    {
        public PartyDetails Details;
        public string Label;
        public string Make;
        public string Model;
        public string Year;
        public string Vin;
        public string Color;
        public string Plate;
        public string State;
        public string Owner;
        public string Lienholder;
        public string Value;
        public string LoanNumber;
        public string Mileage;
        public string Title;

        /// <summary>
        /// Year, Value and Mileage are text and start empty, so numeric use needs parsing. Title is
        /// the only field that gets a StringTable default.
        /// </summary>
        public Vehicle()
        {
            Details = new PartyDetails();
            Label = string.Empty;
            Make = string.Empty;
            Model = string.Empty;
            Year = string.Empty;
            Vin = string.Empty;
            Color = string.Empty;
            Plate = string.Empty;
            State = string.Empty;
            Owner = string.Empty;
            Lienholder = string.Empty;
            Value = string.Empty;
            LoanNumber = string.Empty;
            Mileage = string.Empty;
            Title = StringTable.ra();
        }
    }

    public class Insurance2
    {
        public PartyDetails Details;
        public string Label;
        public string Carrier;
        public string PolicyNumber;
        public string Holder;
        public string Coverage;
        public string Notes;
        public string Frequency;

        /// <summary>
        /// Frequency gets a StringTable default; all other text starts empty.
        /// </summary>
        public Insurance2()
        {
            Details = new PartyDetails();
            Notes = string.Empty;
            Label = string.Empty;
            Carrier = string.Empty;
            PolicyNumber = string.Empty;
            Holder = string.Empty;
            Coverage = string.Empty;
            Frequency = StringTable.rA();
        }
    }
}
