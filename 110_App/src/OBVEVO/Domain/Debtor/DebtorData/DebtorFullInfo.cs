/*
 * Maps a full debtor profile from a JSON object with Cyrillic keys, for a person or an
 * organization: names in several grammatical cases, identifiers, addresses, director fields,
 * current and previous passport data, contacts, family data, earlier names and death data. Dates
 * are kept as strings, so nothing here parses or checks their format. Nested objects stay null
 * when their keys are missing, so readers must check each level before going deeper, for example
 * into JuridicalAddress.City.Text.
 */
using System;
using Newtonsoft.Json;

namespace OBVEVO.Domain.Debtor.DebtorData
{
    public class DebtorFullInfo
    {
        //Общая информация
        [JsonProperty("id")]
        public Guid? Id { get; set; }

        /// <summary>
        /// Фамилия Имя Отчество
        /// </summary>
        [JsonProperty("полноеИмя")]
        public string FullName { get; set; }

        /// <summary>
        /// "Фамилия И.О."
        /// </summary>
        [JsonProperty("сокрИмя")]
        public string ShortName { get; set; }

        [JsonProperty("имя")]
        public string FirstName { get; set; }

        [JsonProperty("фамилия")]
        public string LastName { get; set; }

        [JsonProperty("отчество")]
        public string MiddleName { get; set; }

        /// <summary>
        /// The case forms are separate inputs and are not derived from FullName or the name parts,
        /// so changing FullName leaves them as they were.
        /// </summary>
        [JsonProperty("полноеИмяРодПадеж")]
        public string FullNameGenetive { get; set; }

        [JsonProperty("сокрИмяРодПадеж")]
        public string ShortNameGenetive { get; set; }

        [JsonProperty("полноеИмяДатПадеж")]
        public string FullNameDative { get; set; }

        [JsonProperty("полноеИмяТворПадеж")]
        public string FullNameAblative { get; set; }

        [JsonProperty("рукПолноеИмяДатПадеж")]
        public string DirectorFullNameDative { get; set; }

        [JsonProperty("датаРожд")]
        public string BirthDate { get; set; }

        [JsonProperty("местоРожд")]
        public string BirthPlace { get; set; }

        [JsonProperty("снилс")]
        public string SNILS { get; set; }

        [JsonProperty("инн")]
        public string INN { get; set; }

        [JsonProperty("огрн")]
        public string OGRN { get; set; }

        [JsonProperty("кпп")]
        public string KPP { get; set; }

        /// <summary>
        /// JuridicalAddress is structured, while PostAddress is a single string, so the two
        /// addresses are read and shown differently.
        /// </summary>
        [JsonProperty("юрАдрес")]
        public DebtorAddress JuridicalAddress { get; set; }

        [JsonProperty("почтАдрес")]
        public string PostAddress { get; set; }

        /// <summary>
        /// Регион почтового адреса
        /// </summary>
        [JsonProperty("почтАдресРегион")]
        public string PostRegion { get; set; }

        //информация о директоре
        [JsonProperty("рукФамилия")]
        public string DirectorLastName { get; set; }

        [JsonProperty("рукИмя")]
        public string DirectorFirstName { get; set; }

        [JsonProperty("рукОтчество")]
        public string DirectorMiddleName { get; set; }

        [JsonProperty("рукПолноеИмя")]
        public string DirectorFullName { get; set; }

        [JsonProperty("руководительТип")]
        public string DirectorType { get; set; }

        //паспортные данные
        [JsonProperty("паспДанные")]
        public DebtorPassportData PassportData { get; set; }

        //предыдущие паспортные данные
        [JsonProperty("предПаспДанные")]
        public DebtorPreviousPassportData PreviousPassportData { get; set; }


        //контактная информация
        [JsonProperty("факс")]
        public string Fax { get; set; }

        [JsonProperty("мобТел")]
        public string CellPhone { get; set; }

        [JsonProperty("тел")]
        public string Phone { get; set; }

        /// <summary>
        /// Sex is a non-nullable bool, so a missing key reads as false and cannot be told apart
        /// from an explicit false.
        /// </summary>
        [JsonProperty("пол")]
        public bool Sex { get; set; }

        [JsonProperty("элПочта")]
        public string Email { get; set; }

        /// <summary>
        /// Spouses uses the obsolete DebtorPhysicalModelToLoad type, which carries the base income
        /// and expense fields plus spouse, dependent and heir lists under this one key.
        /// </summary>
        [JsonProperty("супругиИждивенцы")]
        public DebtorPhysicalModelToLoad Spouses { get; set; }

        //предыдущие ФИО
        [JsonProperty("предыдущиеФИО")]
        public DebtorFIO[] PreviousFIOs { get; set; }

        /// <summary>
        /// The formulation strings arrive ready-made; nothing here builds them from PreviousFIOs,
        /// so the two can differ if only one of them is updated.
        /// </summary>
        [JsonProperty("формулировкаПредыдущиеФИО")]
        public string FormulationPreviousFIOs { get; set; }

        [JsonProperty("сокрФормулировкаПредыдущиеФИО")]
        public string ShortFormulationPreviousFIOs { get; set; }

        [JsonProperty("сокрФормулировкаПолныхПредыдущихФИО")]
        public string ShortFormulationFullPreviousFIOs { get; set; }

        [JsonProperty("формулировкаПолныхПредыдущихФИО")]
        public string FormulationFullPreviousFIOs { get; set; }

        [JsonProperty("данныеОСмерти")]
        public DebtorDeceasedInfo DeceasedInfo { get; set; }
    }
}
