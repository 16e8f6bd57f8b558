/*
 * Plain data holders that Newtonsoft.Json maps to and from one nested JSON document.
 * BankruptcyNotice is the root, and its properties hold one instance of each other class plus a
 * case-number string. Every class keeps a private backing field for each property, and a
 * JsonProperty attribute fixes the JSON key. Renaming a C# property therefore leaves the wire
 * format unchanged, while editing an attribute string changes it. Dates and times are kept as
 * strings, so nothing here parses or checks their format. Only DebtorInfo2 sets defaults; in the
 * other classes, keys absent from the input leave strings and nested objects null and booleans
 * false.
 */
namespace Persistence
{
    using Newtonsoft.Json;
    using Newtonsoft.Json.Converters;

    /// <summary>
    /// Has the same four keys as BeginFoundationInfo but is a separate type. The two are filled
    /// independently through the assignFoundation and beginFoundation keys of BankruptcyNotice, so
    /// changing one class's keys or members leaves the other unchanged.
    /// </summary>
    public class AssignFoundationInfo
    {
        /// <summary>
        /// Typed as the external VoteResult2 rather than a string. How this value is written and
        /// read depends on that type and on any converters the caller's serializer settings supply,
        /// not on this class.
        /// </summary>
        private global::App.Data4.RecordHelper.VoteResult2 foundationType;
        private string docDate;
        private string resoluteDate;
        private string courtNameGenitive;

        [JsonProperty("foundationType")]
        public global::App.Data4.RecordHelper.VoteResult2 FoundationType { get => this.foundationType; set => this.foundationType = value; }
        [JsonProperty("docDate")]
        public string DocDate { get => this.docDate; set => this.docDate = value; }
        [JsonProperty("resoluteDate")]
        public string ResoluteDate { get => this.resoluteDate; set => this.resoluteDate = value; }
        [JsonProperty("courtNameGenitive")]
        public string CourtNameGenitive { get => this.courtNameGenitive; set => this.courtNameGenitive = value; }
    }

    /// <summary>
    /// Matches AssignFoundationInfo field for field. A key added to one is not added to the other,
    /// so both must be edited if the two JSON sections are meant to stay alike.
    /// </summary>
    public class BeginFoundationInfo
    {
        private global::App.Data4.RecordHelper.VoteResult2 foundationType;
        private string docDate;
        private string resoluteDate;
        private string courtNameGenitive;

        [JsonProperty("foundationType")]
        public global::App.Data4.RecordHelper.VoteResult2 FoundationType { get => this.foundationType; set => this.foundationType = value; }
        [JsonProperty("docDate")]
        public string DocDate { get => this.docDate; set => this.docDate = value; }
        [JsonProperty("resoluteDate")]
        public string ResoluteDate { get => this.resoluteDate; set => this.resoluteDate = value; }
        [JsonProperty("courtNameGenitive")]
        public string CourtNameGenitive { get => this.courtNameGenitive; set => this.courtNameGenitive = value; }
    }

    /// <summary>
    /// Read through BankruptcyNotice.Court. It has no constructor, so all three strings are null
    /// when their keys are missing from the input.
    /// </summary>
    public class CourtInfo
    {
        private string title;
        private string addressWithoutIndex;
        private string titleRodPadezh;

        [JsonProperty("title")]
        public string Title { get => this.title; set => this.title = value; }
        [JsonProperty("addressWithoutIndex")]
        public string AddressWithoutIndex { get => this.addressWithoutIndex; set => this.addressWithoutIndex = value; }
        [JsonProperty("titleRodPadezh")]
        public string TitleRodPadezh { get => this.titleRodPadezh; set => this.titleRodPadezh = value; }
    }

    public class DebtorInfo2
    {
        private string title;
        private string titleRodPadezh;
        private string ogrn;
        private string inn;
        private string snils;
        private bool isAddressFact;
        private string address;
        private string birthDate;
        private string birthPlace;
        private string previousNames;
        private string procBeginText;
        private string deathDate;

        /// <summary>
        /// Newtonsoft.Json calls this parameterless constructor before it assigns the keys present
        /// in the JSON. Any key missing from the input keeps the value set here: an empty string
        /// rather than null. For example, deserializing {"title":"X"} yields Title "X", Inn "" and
        /// IsAddressFact true. Serializing a fresh instance writes empty strings instead of nulls.
        /// </summary>
        public DebtorInfo2()
        {
            Title = string.Empty;
            TitleRodPadezh = string.Empty;
            Ogrn = string.Empty;
            Inn = string.Empty;
            Ogrn = string.Empty;
            Snils = string.Empty;
            // Defaults to true. A bool left unset would read false, so an input that omits
            // isAddressFact comes out true here.
            IsAddressFact = true;
            Address = string.Empty;
            BirthDate = string.Empty;
            BirthPlace = string.Empty;
            PreviousNames = string.Empty;
            ProcBeginText = string.Empty;
            DeathDate = string.Empty;
        }

        [JsonProperty("title")]
        public string Title { get => this.title; set => this.title = value; }
        [JsonProperty("titleRodPadezh")]
        public string TitleRodPadezh { get => this.titleRodPadezh; set => this.titleRodPadezh = value; }
        [JsonProperty("ogrn")]
        public string Ogrn { get => this.ogrn; set => this.ogrn = value; }
        [JsonProperty("inn")]
        public string Inn { get => this.inn; set => this.inn = value; }
        [JsonProperty("snils")]
        public string Snils { get => this.snils; set => this.snils = value; }
        [JsonProperty("isAddressFact")]
        public bool IsAddressFact { get => this.isAddressFact; set => this.isAddressFact = value; }
        [JsonProperty("address")]
        public string Address { get => this.address; set => this.address = value; }
        [JsonProperty("birthDate")]
        public string BirthDate { get => this.birthDate; set => this.birthDate = value; }
        [JsonProperty("birthPlace")]
        public string BirthPlace { get => this.birthPlace; set => this.birthPlace = value; }
        [JsonProperty("previousNames")]
        public string PreviousNames { get => this.previousNames; set => this.previousNames = value; }
        [JsonProperty("procBeginText")]
        public string ProcBeginText { get => this.procBeginText; set => this.procBeginText = value; }
        [JsonProperty("deathDate")]
        public string DeathDate { get => this.deathDate; set => this.deathDate = value; }
    }

    /// <summary>
    /// Has no constructor, so every string stays null when its key is absent. With default
    /// settings, a null string is written out as JSON null rather than left out.
    /// </summary>
    public class ManagerInfo2
    {
        private string fullName;
        private string snils;
        private string inn;
        private string role;
        private string roleDp;
        private string postAddress;
        private string additionalInfoBySettings;

        [JsonProperty("fullName")]
        public string FullName { get => this.fullName; set => this.fullName = value; }
        [JsonProperty("snils")]
        public string Snils { get => this.snils; set => this.snils = value; }
        [JsonProperty("inn")]
        public string Inn { get => this.inn; set => this.inn = value; }
        [JsonProperty("role")]
        public string Role { get => this.role; set => this.role = value; }
        /// <summary>
        /// The JSON key is all lower case, "roledp", not "roleDp". Any producer or consumer of the
        /// document must use that exact spelling.
        /// </summary>
        [JsonProperty("roledp")]
        public string RoleDp { get => this.roleDp; set => this.roleDp = value; }
        [JsonProperty("postAddress")]
        public string PostAddress { get => this.postAddress; set => this.postAddress = value; }
        [JsonProperty("additionalInfoBySettings")]
        public string AdditionalInfoBySettings { get => this.additionalInfoBySettings; set => this.additionalInfoBySettings = value; }
    }

    /// <summary>
    /// Read through BankruptcyNotice.ManagerSro. Like CourtInfo, it leaves missing values null
    /// rather than empty.
    /// </summary>
    public class ManagerSroInfo
    {
        private string title;
        private string inn;
        private string ogrn;
        private string address;

        [JsonProperty("title")]
        public string Title { get => this.title; set => this.title = value; }
        [JsonProperty("inn")]
        public string Inn { get => this.inn; set => this.inn = value; }
        [JsonProperty("ogrn")]
        public string Ogrn { get => this.ogrn; set => this.ogrn = value; }
        [JsonProperty("address")]
        public string Address { get => this.address; set => this.address = value; }
    }

    /// <summary>
    /// IsPublished reads false whenever its key is absent. PublishDate is stored as plain text, and
    /// nothing here checks it against IsPublished.
    /// </summary>
    public class MessageInfo2
    {
        private string editedText;
        private string messageNumber;
        private bool isPublished;
        private string publishDate;
        private string messageType;

        [JsonProperty("editedText")]
        public string EditedText { get => this.editedText; set => this.editedText = value; }
        [JsonProperty("messageNumber")]
        public string MessageNumber { get => this.messageNumber; set => this.messageNumber = value; }
        [JsonProperty("isPublished")]
        public bool IsPublished { get => this.isPublished; set => this.isPublished = value; }
        [JsonProperty("publishDate")]
        public string PublishDate { get => this.publishDate; set => this.publishDate = value; }
        [JsonProperty("messageType")]
        public string MessageType { get => this.messageType; set => this.messageType = value; }
    }

    /// <summary>
    /// Each nested section is null until it is assigned or its key appears in the input. With
    /// default settings, a null section is written as JSON null rather than as an empty object.
    /// Code reading a deserialized notice must therefore check each section before use, except
    /// where the JSON is known to carry it.
    /// </summary>
    public class BankruptcyNotice
    {
        private MessageInfo2 message;
        private ManagerInfo2 manager;
        private DebtorInfo2 debtor;
        private ProcedureInfo2 procedure;
        private ManagerSroInfo managerSro;
        private string courtCaseNumber;
        private CourtInfo court;
        private BeginFoundationInfo beginFoundation;
        private AssignFoundationInfo assignFoundation;
        private RegistryCloseInfo registryClose;
        private NextSessionInfo nextSession;

        [JsonProperty("message")]
        public MessageInfo2 Message { get => this.message; set => this.message = value; }
        [JsonProperty("manager")]
        public ManagerInfo2 Manager { get => this.manager; set => this.manager = value; }
        [JsonProperty("debtor")]
        public DebtorInfo2 Debtor { get => this.debtor; set => this.debtor = value; }
        [JsonProperty("procedure")]
        public ProcedureInfo2 Procedure { get => this.procedure; set => this.procedure = value; }
        /// <summary>
        /// The key is spelled "managerSRO", with upper-case letters that differ from the C#
        /// property name.
        /// </summary>
        [JsonProperty("managerSRO")]
        public ManagerSroInfo ManagerSro { get => this.managerSro; set => this.managerSro = value; }
        [JsonProperty("courtCaseNumber")]
        public string CourtCaseNumber { get => this.courtCaseNumber; set => this.courtCaseNumber = value; }
        [JsonProperty("court")]
        public CourtInfo Court { get => this.court; set => this.court = value; }
        [JsonProperty("beginFoundation")]
        public BeginFoundationInfo BeginFoundation { get => this.beginFoundation; set => this.beginFoundation = value; }
        [JsonProperty("assignFoundation")]
        public AssignFoundationInfo AssignFoundation { get => this.assignFoundation; set => this.assignFoundation = value; }
        [JsonProperty("registryClose")]
        public RegistryCloseInfo RegistryClose { get => this.registryClose; set => this.registryClose = value; }
        [JsonProperty("nextSession")]
        public NextSessionInfo NextSession { get => this.nextSession; set => this.nextSession = value; }
    }

    /// <summary>
    /// Keeps the date, hours and minutes as separate strings, with FullText as one more independent
    /// string. Nothing here keeps FullText consistent with the parts or checks that hours and
    /// minutes fall in range.
    /// </summary>
    public class NextSessionInfo
    {
        private string date;
        private string hours;
        private string minutes;
        private string fullText;

        [JsonProperty("date")]
        public string Date { get => this.date; set => this.date = value; }
        [JsonProperty("hours")]
        public string Hours { get => this.hours; set => this.hours = value; }
        /// <summary>
        /// The JSON key is the short "min", so renaming this property leaves the wire name
        /// unchanged.
        /// </summary>
        [JsonProperty("min")]
        public string Minutes { get => this.minutes; set => this.minutes = value; }
        [JsonProperty("fullText")]
        public string FullText { get => this.fullText; set => this.fullText = value; }
    }

    /// <summary>
    /// Holds only the procedure type, as free text with no fixed set of values enforced here.
    /// </summary>
    public class ProcedureInfo2
    {
        private string procedureType;

        [JsonProperty("procedureType")]
        public string ProcedureType { get => this.procedureType; set => this.procedureType = value; }
    }

    /// <summary>
    /// Holds a single date string. When the registryClose key is missing, the whole object stays
    /// null on the notice rather than holding a null date.
    /// </summary>
    public class RegistryCloseInfo
    {
        private string date;

        [JsonProperty("date")]
        public string Date { get => this.date; set => this.date = value; }
    }
}
