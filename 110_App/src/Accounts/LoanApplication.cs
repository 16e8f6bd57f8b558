/*
 * Gathers the data of one loan application in a single mutable object: identity and timestamp,
 * contact and rate details, applicant and address strings, nullable money amounts, attached files,
 * datamart records and repayment or deduction results. Most of it sits in private fields reached
 * only through Get/Set method pairs, which store the passed value or reference with no checks. Six
 * members are public properties marked for Newtonsoft.Json. With the library's default settings,
 * only those six appear when the object is serialized, because private fields and methods are
 * skipped. Nested objects and lists are shared by reference, so changes made through a returned
 * list or object show up here.
 */
using System;
using System.Collections.Generic;

namespace Accounts
{
    internal class LoanApplication
    {
        /// <summary>
        /// Stays Guid.Empty until SetApplicationId is called; nothing in this class generates an
        /// id.
        /// </summary>
        private Guid applicationId;

        /// <summary>
        /// Kept as a raw long; nothing here converts it or fixes its unit.
        /// </summary>
        private long timestamp;

        /// <summary>
        /// Null until set; GetContactInfo returns this same ContactDetails instance, so edits made
        /// through it change this application.
        /// </summary>
        private ContactDetails contactInfo;

        private RateInfo rateInfo;

        private string accountNumber;

        private string referralCode;

        /// <summary>
        /// A separate string from the phone inside contactInfo; nothing here copies one into the
        /// other.
        /// </summary>
        private string phoneNumber;

        /// <summary>
        /// isVerified, isActive and isDraft are independent flags that all start false; no setter
        /// keeps them consistent with each other, so nothing stops a draft from also being marked
        /// active.
        /// </summary>
        private bool isVerified;

        private bool isActive;

        private bool isDraft;

        private string comment;

        /// <summary>
        /// These nullable doubles stay null until set, so an amount that was never entered can be
        /// told apart from zero; no setter ties requested, approved and max amounts to each other.
        /// </summary>
        private double? requestedAmount;

        private double? approvedAmount;

        private double? monthlyPayment;

        private double? interestRate;

        private double? penaltyRate;

        private double? maxAmount;

        /// <summary>
        /// The name, birthplace and address parts are free strings with no format rules; postalCode
        /// and houseNumber stay strings, so leading zeros and values such as 12A are kept as given.
        /// </summary>
        private string fullName;

        private string birthPlace;

        private string city;

        private string street;

        private string houseNumber;

        private string apartment;

        private string postalCode;

        private string passportNumber;

        /// <summary>
        /// Kept apart from passportNumber; setting one does not change the other.
        /// </summary>
        private bool hasPassport;

        private string employer;

        /// <summary>
        /// Null until SetFiles is called with a list of SelectableFile.
        /// </summary>
        private List<SelectableFile> files;

        /// <summary>
        /// Another independent flag, false until SetIsSigned(true) is called.
        /// </summary>
        private bool isSigned;

        private string notes;

        private string referenceNumber;

        private gartaro.datamart.ExposureRecipients exposureRecipients;

        /// <summary>
        /// Written by the SetFiles overload that takes a property-class list, and read back by
        /// GetProperties.
        /// </summary>
        private List<gartaro.datamart.Efrsb_property_class> properties;

        /// <summary>
        /// These three objects are reachable only through the JSON-marked properties below, so they
        /// are the nested data that serialization carries.
        /// </summary>
        private TransactionDeductions exact;

        private RepaymentSchedule repayment;

        private App.Data5.DeductionSummary deduct;

        private bool hasSupport;

        private bool hasMimelioSubscribe;

        private bool hasOldDownloadedAnalyse;

        public Guid GetApplicationId()
        {
            return applicationId;
        }

        public void SetApplicationId(Guid value)
        {
            applicationId = value;
        }

        public long GetTimestamp()
        {
            return timestamp;
        }

        public void SetTimestamp(long value)
        {
            timestamp = value;
        }

        public ContactDetails GetContactInfo()
        {
            return contactInfo;
        }

        public void SetContactInfo(ContactDetails value)
        {
            contactInfo = value;
        }

        public RateInfo GetRateInfo()
        {
            return rateInfo;
        }

        public void SetRateInfo(RateInfo value)
        {
            rateInfo = value;
        }

        public string GetAccountNumber()
        {
            return accountNumber;
        }

        public void SetAccountNumber(string value)
        {
            accountNumber = value;
        }

        public string GetReferralCode()
        {
            return referralCode;
        }

        public void SetReferralCode(string value)
        {
            referralCode = value;
        }

        public string GetPhoneNumber()
        {
            return phoneNumber;
        }

        public void SetPhoneNumber(string value)
        {
            phoneNumber = value;
        }

        public bool GetIsVerified()
        {
            return isVerified;
        }

        public void SetIsVerified(bool value)
        {
            isVerified = value;
        }

        public bool GetIsActive()
        {
            return isActive;
        }

        public void SetIsActive(bool value)
        {
            isActive = value;
        }

        public bool GetIsDraft()
        {
            return isDraft;
        }

        public void SetIsDraft(bool value)
        {
            isDraft = value;
        }

        public string GetComment()
        {
            return comment;
        }

        public void SetComment(string value)
        {
            comment = value;
        }

        public double? GetRequestedAmount()
        {
            return requestedAmount;
        }

        public void SetRequestedAmount(double? value)
        {
            requestedAmount = value;
        }

        public double? GetApprovedAmount()
        {
            return approvedAmount;
        }

        public void SetApprovedAmount(double? value)
        {
            approvedAmount = value;
        }

        public double? GetMonthlyPayment()
        {
            return monthlyPayment;
        }

        public void SetMonthlyPayment(double? value)
        {
            monthlyPayment = value;
        }

        public double? GetInterestRate()
        {
            return interestRate;
        }

        public void SetInterestRate(double? value)
        {
            interestRate = value;
        }

        public double? GetPenaltyRate()
        {
            return penaltyRate;
        }

        public void SetPenaltyRate(double? value)
        {
            penaltyRate = value;
        }

        public double? GetMaxAmount()
        {
            return maxAmount;
        }

        public void SetMaxAmount(double? value)
        {
            maxAmount = value;
        }

        public string GetFullName()
        {
            return fullName;
        }

        public void SetFullName(string value)
        {
            fullName = value;
        }

        public string GetBirthPlace()
        {
            return birthPlace;
        }

        public void SetBirthPlace(string value)
        {
            birthPlace = value;
        }

        public string GetCity()
        {
            return city;
        }

        public void SetCity(string value)
        {
            city = value;
        }

        public string GetStreet()
        {
            return street;
        }

        public void SetStreet(string value)
        {
            street = value;
        }

        public string GetHouseNumber()
        {
            return houseNumber;
        }

        public void SetHouseNumber(string value)
        {
            houseNumber = value;
        }

        public string GetApartment()
        {
            return apartment;
        }

        public void SetApartment(string value)
        {
            apartment = value;
        }

        public string GetPostalCode()
        {
            return postalCode;
        }

        public void SetPostalCode(string value)
        {
            postalCode = value;
        }

        public string GetPassportNumber()
        {
            return passportNumber;
        }

        public void SetPassportNumber(string value)
        {
            passportNumber = value;
        }

        public bool GetHasPassport()
        {
            return hasPassport;
        }

        public void SetHasPassport(bool value)
        {
            hasPassport = value;
        }

        public string GetEmployer()
        {
            return employer;
        }

        public void SetEmployer(string value)
        {
            employer = value;
        }

        /// <summary>
        /// Returns the stored list itself rather than a copy, so adding or removing files through
        /// it changes this application.
        /// </summary>
        public List<SelectableFile> GetFiles()
        {
            return files;
        }

        /// <summary>
        /// C# picks this overload or the one below by the element type of the argument; this one
        /// stores into files.
        /// </summary>
        public void SetFiles(List<SelectableFile> value)
        {
            files = value;
        }

        public bool GetIsSigned()
        {
            return isSigned;
        }

        public void SetIsSigned(bool value)
        {
            isSigned = value;
        }

        public string GetNotes()
        {
            return notes;
        }

        public void SetNotes(string value)
        {
            notes = value;
        }

        public string GetReferenceNumber()
        {
            return referenceNumber;
        }

        public void SetReferenceNumber(string value)
        {
            referenceNumber = value;
        }

        public gartaro.datamart.ExposureRecipients GetExposureRecipients()
        {
            return exposureRecipients;
        }

        public void SetExposureRecipients(gartaro.datamart.ExposureRecipients value)
        {
            exposureRecipients = value;
        }

        public List<gartaro.datamart.Efrsb_property_class> GetProperties()
        {
            return properties;
        }

        /// <summary>
        /// Despite the shared name, this overload stores the datamart list into properties. A bare
        /// SetFiles(null) matches both overloads equally, so it does not compile without a cast.
        /// </summary>
        public void SetFiles(List<gartaro.datamart.Efrsb_property_class> value)
        {
            properties = value;
        }

        /// <summary>
        /// The JSON key is "exact"; changing the attribute text changes the stored format.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("exact")]
        public TransactionDeductions Exact
        {
            get
            {
                return exact;
            }

            set
            {
                exact = value;
            }
        }

        /// <summary>
        /// The key is spelled "repaynment" exactly as here; JSON that uses any other spelling
        /// leaves Repayment null when it is read.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("repaynment")]
        public RepaymentSchedule Repayment
        {
            get
            {
                return repayment;
            }

            set
            {
                repayment = value;
            }
        }

        [Newtonsoft.Json.JsonPropertyAttribute("deduct")]
        public App.Data5.DeductionSummary Deduct
        {
            get
            {
                return deduct;
            }

            set
            {
                deduct = value;
            }
        }

        /// <summary>
        /// These three flags serialize as plain booleans and default to false, so a key missing
        /// from the JSON reads as false.
        /// </summary>
        [Newtonsoft.Json.JsonPropertyAttribute("hasSupport")]
        public bool HasSupport
        {
            get
            {
                return hasSupport;
            }

            set
            {
                hasSupport = value;
            }
        }

        [Newtonsoft.Json.JsonPropertyAttribute("hasMimelioSubscribe")]
        public bool HasMimelioSubscribe
        {
            get
            {
                return hasMimelioSubscribe;
            }

            set
            {
                hasMimelioSubscribe = value;
            }
        }

        [Newtonsoft.Json.JsonPropertyAttribute("hasOldDownloadedAnalyse")]
        public bool HasOldDownloadedAnalyse
        {
            get
            {
                return hasOldDownloadedAnalyse;
            }

            set
            {
                hasOldDownloadedAnalyse = value;
            }
        }
    }
}
