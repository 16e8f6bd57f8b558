/*
 * Holds the settings and data behind a report on a procedure. ReportSettings and ReportOptions map
 * JSON keys onto ordinary properties through Newtonsoft.Json attributes. ProcedureReport,
 * AddressFormatter, CreditorGroup, CodeEntry, LabelPair, CreditorRecord and PropertyRecord keep
 * their state in private fields, each reached through a pair of overloaded methods marked
 * SpecialName: one returns the field and one takes a value and stores it. None of these containers
 * validates or copies what it stores, so arrays and lists passed in or read out stay shared with
 * the caller. AddressFormatter is the only type with logic: FormatAddress joins City, Street and
 * House using separator, prefix and pattern strings from App.Resources.StringTable, leaving out a
 * Street that repeats the City.
 */
namespace BankCards
{
    using System;

    /// <summary>
    /// Options for one report, bound to JSON by the names given in the JsonProperty attributes
    /// rather than by the C# property names. Renaming a property therefore leaves the JSON format
    /// unchanged, but editing an attribute string breaks existing payloads. When a key is missing
    /// from the JSON, Newtonsoft leaves the field at its default: false for the flags and null for
    /// the strings and the nested object.
    /// </summary>
    public class ReportSettings
    {
        private string procedureType;
        /// <summary>
        /// The print date is kept as the raw string from the JSON and is never parsed here, so its
        /// format is whatever the producer wrote.
        /// </summary>
        private string printDate;
        private bool isExtendedVuOdForm;
        private bool isDebtorIp;
        /// <summary>
        /// A nested object deserialized from its own JSON key. It stays null when that key is
        /// absent, so readers must check before using its members.
        /// </summary>
        private Reports2.ExtraInfoParams otherInfoParameters;
        private bool isTypicalFormForRd;
        private bool isTypicalFormForRi;
        private bool hasBankruptcyEstateAssets;
        private bool showClaimsOutsideRegister;
        private bool showProcedureExtensionHistory;
        private bool showDashesInTables;
        private string fontSettings;

        /// <summary>
        /// Each property here is a plain pass-through to its backing field, with no checks. A null
        /// or empty string is stored as given.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("Тип_процедуры")]
        public string ProcedureType
        {
            get
            {
                return this.procedureType;
            }
            set
            {
                this.procedureType = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Дата_печати_отчета")]
        public string PrintDate
        {
            get
            {
                return this.printDate;
            }
            set
            {
                this.printDate = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Расширенная_форма_ВУ_ОД")]
        public bool IsExtendedVuOdForm
        {
            get
            {
                return this.isExtendedVuOdForm;
            }
            set
            {
                this.isExtendedVuOdForm = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Должник_ИП")]
        public bool IsDebtorIp
        {
            get
            {
                return this.isDebtorIp;
            }
            set
            {
                this.isDebtorIp = value;
            }
        }

        /// <summary>
        /// Setting this replaces the reference, so the caller and this settings object then share
        /// the same instance.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("Параметры_иные_сведения")]
        public Reports2.ExtraInfoParams OtherInfoParameters
        {
            get
            {
                return this.otherInfoParameters;
            }
            set
            {
                this.otherInfoParameters = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Типовая_форма_для_РД")]
        public bool IsTypicalFormForRd
        {
            get
            {
                return this.isTypicalFormForRd;
            }
            set
            {
                this.isTypicalFormForRd = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Типовая_форма_для_РИ")]
        public bool IsTypicalFormForRi
        {
            get
            {
                return this.isTypicalFormForRi;
            }
            set
            {
                this.isTypicalFormForRi = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Есть_объекты_конкурсной_массы")]
        public bool HasBankruptcyEstateAssets
        {
            get
            {
                return this.hasBankruptcyEstateAssets;
            }
            set
            {
                this.hasBankruptcyEstateAssets = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Отображать_требования_за_реестром")]
        public bool ShowClaimsOutsideRegister
        {
            get
            {
                return this.showClaimsOutsideRegister;
            }
            set
            {
                this.showClaimsOutsideRegister = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Показывать_историю_продлений_процедуры")]
        public bool ShowProcedureExtensionHistory
        {
            get
            {
                return this.showProcedureExtensionHistory;
            }
            set
            {
                this.showProcedureExtensionHistory = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("Показывать_прочерки_в_таблицах")]
        public bool ShowDashesInTables
        {
            get
            {
                return this.showDashesInTables;
            }
            set
            {
                this.showDashesInTables = value;
            }
        }

        /// <summary>
        /// Font settings are held as one opaque string. Nothing in this class splits or checks it.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("Настройки_шрифта")]
        public string FontSettings
        {
            get
            {
                return this.fontSettings;
            }
            set
            {
                this.fontSettings = value;
            }
        }
    }

    /// <summary>
    /// The whole body of a procedure report. It carries an XmlRoot element name and namespace, plus
    /// the Serializable attribute. All state sits in private fields reached through the SpecialName
    /// method pairs below, not through C# properties. Several field types come from the App.Forms2
    /// and Reports2 namespaces, so how each section is shaped is set by those types.
    /// </summary>
    [Serializable, System.Xml.Serialization.XmlRoot("Оперативно_рабочая_информация_для_отчёта_АУ_по_процедуре", Namespace="http://tempuri.org/report-scheme.xsd")]
    public class ProcedureReport
    {
        /// <summary>
        /// The code, creation time, procedure number, note and comment are plain strings. Dates are
        /// never converted to a date type in this class.
        /// </summary>
        private string reportCode;
        private string createdOn;
        private string procedureNumber;
        private Reports2.OrderRecord debtorInfo;
        private Customer assetsInfo;
        private App.Forms2.ShipmentInfo claimsInfo;
        private ResponseBody procedureStatus;
        /// <summary>
        /// Array fields hold repeating sections. They start as null until a setter is called, so an
        /// unset section is not the same as an empty array.
        /// </summary>
        private Shipment[] expenses;
        private App.Forms2.OrderNote[] creditors;
        private App.Forms2.Applicant creditorGroups;
        private App.Forms2.ItemGroups reimbursements;
        private string caseNote;
        private Reports2.CaseData pageSettings;
        private App.Forms2.AttachmentBatch address;
        private App.Forms2.ScheduleSet contact;
        private App.Forms2.Address2[] assets;
        private App.Forms2.ClaimBatch incomes;
        private App.Forms2.Agreement bankAccounts;
        /// <summary>
        /// Two flags on the report. Both start false and change only through their setters.
        /// </summary>
        private bool isReviewed;
        private string comment;
        private ReportRoot formatInfo;
        private App.Forms2.PlanSection[] transactions;
        private bool isPublished;

        /// <summary>
        /// Each getter returns its field directly and each matching setter overwrites it. There is
        /// no validation, no change notification, and no coupling between fields, so the order in
        /// which sections are set does not matter.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public string ReportCode()
        {
            return this.reportCode;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void ReportCode(string value)
        {
            this.reportCode = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string CreatedOn()
        {
            return this.createdOn;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void CreatedOn(string value)
        {
            this.createdOn = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string ProcedureNumber()
        {
            return this.procedureNumber;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void ProcedureNumber(string value)
        {
            this.procedureNumber = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public Reports2.OrderRecord DebtorInfo()
        {
            return this.debtorInfo;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void DebtorInfo(Reports2.OrderRecord value)
        {
            this.debtorInfo = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public Customer AssetsInfo()
        {
            return this.assetsInfo;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void AssetsInfo(Customer value)
        {
            this.assetsInfo = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ShipmentInfo ClaimsInfo()
        {
            return this.claimsInfo;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void ClaimsInfo(App.Forms2.ShipmentInfo value)
        {
            this.claimsInfo = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public ResponseBody ProcedureStatus()
        {
            return this.procedureStatus;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void ProcedureStatus(ResponseBody value)
        {
            this.procedureStatus = value;
        }

        /// <summary>
        /// Returns the stored array itself rather than a copy. Writing into its elements changes
        /// this report's contents too.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public Shipment[] Expenses()
        {
            return this.expenses;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Expenses(Shipment[] value)
        {
            this.expenses = value;
        }

        /// <summary>
        /// The creditor list is an array of App.Forms2.OrderNote. It is shared by reference in the
        /// same way as the other array sections.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.OrderNote[] Creditors()
        {
            return this.creditors;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Creditors(App.Forms2.OrderNote[] value)
        {
            this.creditors = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.Applicant CreditorGroups()
        {
            return this.creditorGroups;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void CreditorGroups(App.Forms2.Applicant value)
        {
            this.creditorGroups = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ItemGroups Reimbursements()
        {
            return this.reimbursements;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Reimbursements(App.Forms2.ItemGroups value)
        {
            this.reimbursements = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string CaseNote()
        {
            return this.caseNote;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void CaseNote(string value)
        {
            this.caseNote = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public Reports2.CaseData PageSettings()
        {
            return this.pageSettings;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void PageSettings(Reports2.CaseData value)
        {
            this.pageSettings = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.AttachmentBatch Address()
        {
            return this.address;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Address(App.Forms2.AttachmentBatch value)
        {
            this.address = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ScheduleSet Contact()
        {
            return this.contact;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Contact(App.Forms2.ScheduleSet value)
        {
            this.contact = value;
        }

        /// <summary>
        /// The assets section is an array of App.Forms2.Address2 and is shared with the caller by
        /// reference.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.Address2[] Assets()
        {
            return this.assets;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Assets(App.Forms2.Address2[] value)
        {
            this.assets = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ClaimBatch Incomes()
        {
            return this.incomes;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Incomes(App.Forms2.ClaimBatch value)
        {
            this.incomes = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.Agreement BankAccounts()
        {
            return this.bankAccounts;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void BankAccounts(App.Forms2.Agreement value)
        {
            this.bankAccounts = value;
        }

        /// <summary>
        /// A bool getter and setter pair. A value set here is returned unchanged by the next
        /// IsReviewed() call.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public bool IsReviewed()
        {
            return this.isReviewed;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void IsReviewed(bool value)
        {
            this.isReviewed = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Comment()
        {
            return this.comment;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Comment(string value)
        {
            this.comment = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public ReportRoot FormatInfo()
        {
            return this.formatInfo;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void FormatInfo(ReportRoot value)
        {
            this.formatInfo = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.PlanSection[] Transactions()
        {
            return this.transactions;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Transactions(App.Forms2.PlanSection[] value)
        {
            this.transactions = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public bool IsPublished()
        {
            return this.isPublished;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void IsPublished(bool value)
        {
            this.isPublished = value;
        }
    }

    /// <summary>
    /// A second, smaller set of report options. Unlike ReportSettings, it uses camelCase JSON keys
    /// given explicitly in each attribute. Flags missing from the JSON deserialize to false.
    /// </summary>
    public class ReportOptions
    {
        private string reportName;
        private string printDate;
        private bool isExtraDataNeeded;
        private bool isIndividual;
        private bool showDependentsSection;
        private bool showLivingWageSection;

        /// <summary>
        /// The JSON key for the report name is "name", not the C# property name. Callers that build
        /// the JSON by hand must use that key.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("name")]
        public string ReportName
        {
            get
            {
                return this.reportName;
            }
            set
            {
                this.reportName = value;
            }
        }

        /// <summary>
        /// As in ReportSettings, the print date is carried as an unparsed string.
        /// </summary>
        [Newtonsoft.Json.JsonProperty("reportPrintDate")]
        public string PrintDate
        {
            get
            {
                return this.printDate;
            }
            set
            {
                this.printDate = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("isExtraDataNeeded")]
        public bool IsExtraDataNeeded
        {
            get
            {
                return this.isExtraDataNeeded;
            }
            set
            {
                this.isExtraDataNeeded = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("isIndividual")]
        public bool IsIndividual
        {
            get
            {
                return this.isIndividual;
            }
            set
            {
                this.isIndividual = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("showDependentsSection")]
        public bool ShowDependentsSection
        {
            get
            {
                return this.showDependentsSection;
            }
            set
            {
                this.showDependentsSection = value;
            }
        }

        [Newtonsoft.Json.JsonProperty("showLivingWageSection")]
        public bool ShowLivingWageSection
        {
            get
            {
                return this.showLivingWageSection;
            }
            set
            {
                this.showLivingWageSection = value;
            }
        }
    }

    /// <summary>
    /// Holds the parts of an address and turns them into one line. Only City, Street and House feed
    /// FormatAddress, which reads them through their getter methods. The static helpers also
    /// compare street-type prefixes for callers elsewhere.
    /// </summary>
    public class AddressFormatter
    {
        /// <summary>
        /// Address parts are stored exactly as set, with no trimming. Trimming happens only inside
        /// StripStreetPrefix, on a local copy.
        /// </summary>
        private string region;
        private string city;
        private string street;
        private string house;

        /// <summary>
        /// The getter and setter for each address part are simple field accessors. FormatAddress
        /// treats a null and an empty value the same way.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public string Region()
        {
            return this.region;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Region(string value)
        {
            this.region = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string City()
        {
            return this.city;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void City(string value)
        {
            this.city = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Street()
        {
            return this.street;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Street(string value)
        {
            this.street = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string House()
        {
            return this.house;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void House(string value)
        {
            this.house = value;
        }

        /// <summary>
        /// Joins the parts as City, Street, House, appending the resource separator LocalText487
        /// after each non-empty part. Street is left out only when City matches the
        /// MatchesStreetPrefix pattern and City and Street are equal once StripStreetPrefix has
        /// removed a leading prefix. A final step cuts the trailing separator. If every part is
        /// empty, the result is an empty string.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public string FormatAddress()
        {
            // The builder only ever gets whole part-plus-separator pieces, so the string always
            // ends with a separator when anything was appended.
            System.Text.StringBuilder builder = new System.Text.StringBuilder();
            if (!string.IsNullOrEmpty(this.City()))
            {
                builder.Append(this.City() + App.Resources.StringTable.LocalText487());
            }
            // The duplicate check needs both City and Street. When City is empty, the else branch
            // adds Street without any comparison.
            if (!string.IsNullOrEmpty(this.City()) && !string.IsNullOrEmpty(this.Street()))
            {
                string strippedCity = StripStreetPrefix(this.City());
                string strippedStreet = StripStreetPrefix(this.Street());
                // Street is kept if City does not match the pattern, even when the stripped texts
                // are equal. It is dropped only when both conditions point to a repeat.
                if (!MatchesStreetPrefix(this.City()) || strippedStreet != strippedCity)
                {
                    builder.Append(this.Street() + App.Resources.StringTable.LocalText487());
                }
            }
            else if (!string.IsNullOrEmpty(this.Street()))
            {
                // Reached when City is empty and Street is not, so Street is appended without any
                // comparison.
                builder.Append(this.Street() + App.Resources.StringTable.LocalText487());
            }
            // House is always appended when it is non-empty, whatever happened with City and
            // Street.
            if (!string.IsNullOrEmpty(this.House()))
            {
                builder.Append(this.House() + App.Resources.StringTable.LocalText487());
            }

            string result = builder.ToString();
            // Looks at the second-to-last character. When it is a comma, the last two characters
            // are treated as the trailing separator.
            if (result.Length > 0 && result[result.Length - 2] == ',')
            {
                // Removes the final two characters. For example, a 12-character result with a
                // comma at index 10 becomes the first 10 characters.
                result = result.Remove(result.Length - 2, 2);
            }
            return result;
        }

        /// <summary>
        /// Returns what follows the prefix by taking text.Length minus prefix.Length characters
        /// from index prefix.Length. A prefix of length 3 on a text of length 10 gives the 7
        /// characters from index 3. The text must be at least as long as the prefix.
        /// StripStreetPrefix calls this only after a match.
        /// </summary>
        private static string RemovePrefix(string prefix, string text)
        {
            return text.Substring(prefix.Length, (text.Length - prefix.Length));
        }

        /// <summary>
        /// Case-insensitive regex test against the pattern returned by StringTable.ns().
        /// Regex.IsMatch throws on a null value, which is why FormatAddress calls this only after
        /// checking that City is non-empty.
        /// </summary>
        public static bool MatchesStreetPrefix(string value)
        {
            return System.Text.RegularExpressions.Regex.IsMatch(value, App.Resources.StringTable.ns(), System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

        /// <summary>
        /// Trims the value and, if it starts with one of five resource prefixes, returns the
        /// trimmed original with that prefix cut off. Otherwise it returns the trimmed value.
        /// </summary>
        public static string StripStreetPrefix(string value)
        {
            PrefixMatcher matcher = new PrefixMatcher();
            // Null or empty input is returned as it came in, so a null stays null and no trimming
            // is done.
            if (string.IsNullOrEmpty(value))
            {
                return value;
            }
            // The match is tested on a lowercased copy, but the cut is applied to the trimmed
            // original. The returned remainder therefore keeps its original letter case.
            string str = value.Trim();
            matcher.Text = str.ToLower();
            // FirstOrDefault takes the first prefix in array order for which StartsWithPrefix is
            // true. The order of this array therefore decides which prefix is removed when more
            // than one of them fits.
            string item = System.Linq.Enumerable.FirstOrDefault<string>(new string[] { App.Resources.StringTable.Rx(), App.Resources.StringTable.bGv(), App.Resources.StringTable.bGW(), App.Resources.StringTable.bGw(), App.Resources.StringTable.bGX() }, new Func<string, bool>(matcher.StartsWithPrefix));
            if (item != null)
            {
                // The chosen prefix's length is removed from the start of the trimmed string, not
                // from the lowercased copy.
                return RemovePrefix(item, str);
            }
            return str;
        }

        /// <summary>
        /// Carries the lowercased text into the predicate passed to FirstOrDefault. Text must be
        /// set before StartsWithPrefix is called.
        /// </summary>
        private sealed class PrefixMatcher
        {
            public string Text;

            internal bool StartsWithPrefix(string prefix)
            {
                // Uses the string.StartsWith(string) overload, which compares by the current
                // culture. Each prefix is matched as written against already lowercased text.
                return this.Text.StartsWith(prefix);
            }
        }
    }

    /// <summary>
    /// A named group of creditors together with one ContactPair. The list and the contact are held
    /// by reference and are null until set.
    /// </summary>
    public class CreditorGroup
    {
        private string groupName;
        /// <summary>
        /// A List rather than an array. Items the caller adds or removes after setting it, or after
        /// reading it through Creditors(), show up in the group.
        /// </summary>
        private System.Collections.Generic.List<CreditorRecord> creditors;
        private App.Forms2.ContactPair representative;

        [System.Runtime.CompilerServices.SpecialName]
        public string GroupName()
        {
            return this.groupName;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void GroupName(string value)
        {
            this.groupName = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.Collections.Generic.List<CreditorRecord> Creditors()
        {
            return this.creditors;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Creditors(System.Collections.Generic.List<CreditorRecord> value)
        {
            this.creditors = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ContactPair Representative()
        {
            return this.representative;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Representative(App.Forms2.ContactPair value)
        {
            this.representative = value;
        }
    }

    /// <summary>
    /// A code with a label, both stored as plain strings with no lookup or check that they belong
    /// together.
    /// </summary>
    public class CodeEntry
    {
        private string code;
        private string label;

        [System.Runtime.CompilerServices.SpecialName]
        public string Code()
        {
            return this.code;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Code(string value)
        {
            this.code = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Label()
        {
            return this.label;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Label(string value)
        {
            this.label = value;
        }
    }

    /// <summary>
    /// A key and a value stored as plain strings. Keys are not checked for uniqueness.
    /// </summary>
    public class LabelPair
    {
        private string key;
        /// <summary>
        /// The field is named pairValue so that it does not clash with the setter's value
        /// parameter. It is read through Value() and written through Value(string).
        /// </summary>
        private string pairValue;

        [System.Runtime.CompilerServices.SpecialName]
        public string Key()
        {
            return this.key;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Key(string value)
        {
            this.key = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Value()
        {
            return this.pairValue;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Value(string value)
        {
            this.pairValue = value;
        }
    }

    /// <summary>
    /// A single creditor with a name, a list of StatementBlock claims, a ContactPair and an amount.
    /// Claims is a shared List, like the list in CreditorGroup.
    /// </summary>
    public class CreditorRecord
    {
        private string name;
        private System.Collections.Generic.List<StatementBlock> claims;
        private App.Forms2.ContactPair holder;
        /// <summary>
        /// The amount is an int, so it holds whole numbers only within the Int32 range.
        /// </summary>
        private int amount;

        [System.Runtime.CompilerServices.SpecialName]
        public string Name()
        {
            return this.name;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Name(string value)
        {
            this.name = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public System.Collections.Generic.List<StatementBlock> Claims()
        {
            return this.claims;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Claims(System.Collections.Generic.List<StatementBlock> value)
        {
            this.claims = value;
        }

        /// <summary>
        /// Reads the holder field. The matching setter is named Holder, so this value is written
        /// through Holder(value) and read through Creditor().
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ContactPair Creditor()
        {
            return this.holder;
        }

        /// <summary>
        /// Stores the ContactPair that Creditor() returns.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Holder(App.Forms2.ContactPair value)
        {
            this.holder = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public int Amount()
        {
            return this.amount;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Amount(int value)
        {
            this.amount = value;
        }
    }

    /// <summary>
    /// One property entry. Its descriptive fields, including the valuation, are all free-text
    /// strings, plus an array of ReportLabels.
    /// </summary>
    public class PropertyRecord
    {
        private string description;
        private string location;
        private string owner;
        /// <summary>
        /// The valuation is kept as a string, so no numeric parsing or rounding happens in this
        /// class.
        /// </summary>
        private string valuation;
        private string encumbrance;
        private string status;
        private string remarks;
        /// <summary>
        /// This array stays null until Dependents(value) is called, and it is shared by reference
        /// with whoever set it.
        /// </summary>
        private App.Forms2.ReportLabels[] dependents;

        [System.Runtime.CompilerServices.SpecialName]
        public string Description()
        {
            return this.description;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Description(string value)
        {
            this.description = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Location()
        {
            return this.location;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Location(string value)
        {
            this.location = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Owner()
        {
            return this.owner;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Owner(string value)
        {
            this.owner = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Valuation()
        {
            return this.valuation;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Valuation(string value)
        {
            this.valuation = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Encumbrance()
        {
            return this.encumbrance;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Encumbrance(string value)
        {
            this.encumbrance = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Status()
        {
            return this.status;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Status(string value)
        {
            this.status = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Remarks()
        {
            return this.remarks;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Remarks(string value)
        {
            this.remarks = value;
        }

        /// <summary>
        /// Returns the stored array itself, so changes a caller makes to its elements are visible
        /// through this record.
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public App.Forms2.ReportLabels[] Dependents()
        {
            return this.dependents;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Dependents(App.Forms2.ReportLabels[] value)
        {
            this.dependents = value;
        }
    }
}
