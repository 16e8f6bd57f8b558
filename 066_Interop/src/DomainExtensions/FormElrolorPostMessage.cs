/*
 * Maps a contact data row onto creditor objects whose JSON property names are fixed by attributes,
 * then serializes them. ICreditor works out from the row's contact type whether the creditor is a
 * person or an organization, and fills in the name and tax identifiers. CreditorParty builds on a
 * base creditor model and, for a person, also exposes the last, first and middle names separately.
 * CreditorModelSerializer turns a model into a JSON string.
 */
using log4net;
using Newtonsoft.Json;
using System.Windows.Forms;

using GARTARO.WebView2Adapter;
using OBVEVO.Common;
using DomainExtensions;
    
namespace DomainExtensions
{
    internal class ICreditor
    {
        [JsonProperty("name")]
        public string Name { get; set; }
        [JsonProperty("isPhysical")]
        public bool IsPhysical { get; set; }
        [JsonProperty("inn")]
        public string INN { get; set; }
        [JsonProperty("ogrn")]
        public string OGRN { get; set; }

        /// <summary>
        /// A null row sets nothing, so IsPhysical stays false and the strings stay null. For a
        /// person, the name is composed from the first, middle and last names, and each null column
        /// counts as an empty string. For any other contact type, the last name column alone is
        /// taken as the name.
        /// </summary>
        public ICreditor(OBVEVO.Data.ContactDS.ContactRow contactRow)
        {
            if(contactRow != null)
            {
                this.IsPhysical = contactRow.type_id == OBVEVO.Data.DBCommon.GetGuid(OBVEVO.Data.DBCommon.ContactType.Person);

                if (IsPhysical)
                {
                    Name = StringUtils.FullName(contactRow.IsfirstnameNull() ? string.Empty : contactRow.firstname,
                                                                contactRow.IsmiddlenameNull() ? string.Empty : contactRow.middlename,
                                                                contactRow.IslastnameNull() ? string.Empty : contactRow.lastname);
                }
                else
                {
                    Name = contactRow.IslastnameNull() ? string.Empty : contactRow.lastname;
                }

                // A null INN or OGRN column leaves the property null rather than empty.
                if (!contactRow.IsinnNull()) INN = contactRow.inn;
                if (!contactRow.IsogrnNull()) OGRN = contactRow.ogrn;
            }
        }
    }
}

namespace Hashing
{
    internal class CreditorParty : Interop.Elrolor.Model.CreditorModel
    {
        [JsonProperty("lastname")]
        public string Lastname { get; set; }
        [JsonProperty("firstname")]
        public string Firstname { get; set; }
        [JsonProperty("middlename")]
        public string Middlename { get; set; }

        /// <summary>
        /// For a creditor that is not a person, the three name parts stay null.
        /// </summary>
        public CreditorParty(OBVEVO.Data.ContactDS.ContactRow contactRow) : base(contactRow)
        {
            //раскрываем значения в поля физлица
            if(IsPhysical)
            {
                Lastname = contactRow.IslastnameNull() ? string.Empty : contactRow.lastname;
                Firstname = contactRow.IsfirstnameNull() ? string.Empty : contactRow.firstname;
                Middlename = contactRow.IsmiddlenameNull() ? string.Empty : contactRow.middlename;
                
            }
        }
    }
}

namespace Declension.Helpers
{
    static class CreditorModelSerializer
    {
        /// <summary>
        /// SerializeObject(object) writes the runtime type, so a CreditorParty also emits its
        /// separate name parts.
        /// </summary>
        public static string ToJsonString(this Interop.Elrolor.Model.CreditorModel ci) => JsonConvert.SerializeObject(ci);
    }
}
