/*
 * Holds party and case data along with the CaseBundle root that ReportBuilder consumes.
 * PartyDetails bundles several Party key/value pairs with contact text. CaseFile carries the
 * CaseId that ReportBuilder matches against creditor and trustee asset Ids, and CaseBundle's
 * constructor builds every section it holds.
 */
using App.ClaimQueries;
using App.Resources;
using System.Collections.Generic;

namespace Bankruptcy.Core
{
    public class Party
    {
        public string Key;
        public string Value;

        public Party()
        {
            Key = string.Empty;
            Value = string.Empty;
        }
    }

    public class PartyDetails
    {
        public Party Primary;
        public Party Spouse;
        public Party Employer;
        public Party Lender;
        public Party Attorney;
        public string Occupation;
        public Party Trustee;
        public string Address;
        public string Phone;
        public string Email;

        /// <summary>
        /// Primary is prefilled with a StringTable key and value, while the other parties start as
        /// empty pairs. Each PartyDetails creates new Party objects, so edits never leak between
        /// records.
        /// </summary>
        public PartyDetails()
        {
            Primary = new Party
            {
                Key = StringTable.bjm(),
                Value = StringTable.Oy()
            };
            Spouse = new Party();
            Employer = new Party();
            Lender = new Party();
            Attorney = new Party();
            Trustee = new Party();
            Occupation = string.Empty;
            Address = string.Empty;
            Phone = string.Empty;
            Email = string.Empty;
        }
    }

    public class CaseFile
    {
        public PartyDetails Details;
        /// <summary>
        /// Starts empty. ReportBuilder groups a creditor or trustee asset under this file only when
        /// that asset's Id equals this text exactly, in an ordinal, case-sensitive comparison.
        /// </summary>
        public string CaseId;
        public string Status;
        public string FilingDate;
        public string Notes;
        public string Reference;
        public string Jurisdiction;

        public CaseFile()
        {
            Details = new PartyDetails();
            CaseId = string.Empty;
            Status = string.Empty;
            FilingDate = StringTable.bjN();
            Notes = string.Empty;
            Reference = string.Empty;
            Jurisdiction = StringTable.bjn();
        }
    }

    public class CourtInfo
    {
        public string CourtName;
    }

    public class CaseBundle
    {
        public PetitionRoot Petition;
        public DebtorSection Debtor;
        public CreditorHolder Creditors;
        public TrusteeSection Trustee;
        public IList<CaseFile> CaseFiles;
        public CourtInfo Court;

        /// <summary>
        /// Creates the wrapper objects and their inner sets together, because ReportBuilder
        /// dereferences Petition.Petition, Creditors.Creditors and Trustee.Data without checking
        /// for null; replacing any of them with null makes Build throw.
        /// </summary>
        public CaseBundle()
        {
            Petition = new PetitionRoot();
            Petition.Petition = new Petition();
            Debtor = new DebtorSection();
            Debtor.Info = new DebtorInfo2();
            Creditors = new CreditorHolder();
            Creditors.Creditors = new CreditorSet();
            Trustee = new TrusteeSection();
            Trustee.Data = new TrusteeSet();
            CaseFiles = new List<CaseFile>();
            Court = new CourtInfo();
            Court.CourtName = StringTable.bjO();
        }
    }
}
