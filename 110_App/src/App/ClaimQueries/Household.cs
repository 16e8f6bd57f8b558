/*
 * Holds plain data for household expenses and the petition record. ExpenseSet groups five typed
 * lists whose element types all derive from Household, so each expense category carries the same
 * fields. Household and Petition fill every field in their constructors, so a fresh object has no
 * null text and no null PartyDetails. PetitionRoot only wraps a Petition; CaseBundle's constructor
 * creates both, and ReportBuilder relies on that when it reads bundle.Petition.Petition.
 */
using App.Records;
using App.Resources;
using Bankruptcy.Core;
using System.Collections.Generic;

namespace App.ClaimQueries
{
    public class ExpenseSet
    {
        public IList<HousingExpense> Housing;
        public IList<UtilityExpense> Utilities;
        public IList<FoodExpense> Food;
        public IList<TransportExpense> Transport;
        public IList<MedicalExpense> Medical;

        /// <summary>
        /// Each list starts empty rather than null, so callers can add expenses or iterate straight
        /// away.
        /// </summary>
        public ExpenseSet()
        {
            Housing = new List<HousingExpense>();
            Utilities = new List<UtilityExpense>();
            Food = new List<FoodExpense>();
            Transport = new List<TransportExpense>();
            Medical = new List<MedicalExpense>();
        }
    }

    public class Household
    {
        public PartyDetails Details;
        public string Kind;
        public string Name;
        public string Address;
        public string Period;
        public string City;
        public string State;
        public string Zip;
        public string Phone;
        public string Email;
        public string Notes;
        public string Frequency;

        /// <summary>
        /// Kind and Period both start from the same StringTable entry and Frequency from another;
        /// the rest start empty. Details gets its own PartyDetails, so households never share party
        /// data.
        /// </summary>
        public Household()
        {
            Details = new PartyDetails();
            Kind = StringTable.LocalText511();
            Name = string.Empty;
            Address = string.Empty;
            Period = StringTable.LocalText511();
            City = string.Empty;
            State = string.Empty;
            Zip = string.Empty;
            Phone = string.Empty;
            Email = string.Empty;
            Notes = string.Empty;
            Frequency = StringTable.awK();
        }
    }

    public class PetitionRoot
    {
        public Petition Petition;
    }

    public class Petition
    {
        public string CaseNumber;
        public PartyDetails Details;
        public string Chapter;
        public string FilingDate;
        public string Judge;
        public string Venue;
        public string District;
        public string Division;
        public string Attorney;
        public string Status;
        public string Reason;
        public string Amount;
        public string Notes;

        /// <summary>
        /// Every text field starts empty, including FilingDate and Amount. Because these are
        /// strings, any date or number must be parsed by the code that reads it.
        /// </summary>
        public Petition()
        {
            CaseNumber = string.Empty;
            Details = new PartyDetails();
            Chapter = string.Empty;
            FilingDate = string.Empty;
            Judge = string.Empty;
            Venue = string.Empty;
            District = string.Empty;
            Division = string.Empty;
            Attorney = string.Empty;
            Status = string.Empty;
            Reason = string.Empty;
            Amount = string.Empty;
            Notes = string.Empty;
        }
    }
}
