/*
 * Declares named subclasses that add no members, so the debt, income and expense lists each hold a
 * distinct type while sharing their base class fields. CashAsset is the only one that adds a
 * member: a Balance that hides RecordBase.Balance.
 */
using App.ClaimQueries;
using Bankruptcy.Core;

namespace App.Records
{
    public class SecuredDebt : Obligation
    {
    }

    public class UnsecuredDebt : Obligation
    {
    }

    public class PriorityDebt : Obligation
    {
    }

    public class ContingentDebt : Obligation
    {
    }

    public class DisputedDebt : Obligation
    {
    }

    public class WageIncome : Income
    {
    }

    public class SalaryIncome : Income
    {
    }

    public class RentalIncome : Income
    {
    }

    public class DividendIncome : Income
    {
    }

    public class PensionIncome : Income
    {
    }

    public class AlimonyIncome : Income
    {
    }

    public class OtherIncome : Income
    {
    }

    public class HousingExpense : Household
    {
    }

    public class UtilityExpense : Household
    {
    }

    public class FoodExpense : Household
    {
    }

    public class TransportExpense : Household
    {
    }

    public class MedicalExpense : Household
    {
    }

    public class PropertyAsset : RecordBase
    {
    }

    public class CashAsset : RecordBase
    {
        /// <summary>
        /// Code that holds a CashAsset as a RecordBase reads and writes the base Balance, not this
        /// one, so the two values can differ.
        /// </summary>
        public new decimal Balance { get; set; }
    }
}
