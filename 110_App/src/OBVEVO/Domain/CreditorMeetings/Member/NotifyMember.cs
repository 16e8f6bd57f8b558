/*
 * Describes the people a notification goes to. NotifyMember holds identity, status, a selection
 * flag, a postal address and passport data, and RepresentativeMember adds a document reference and
 * a person flag. MemberAddress stores address parts and turns them into a single line in ToString.
 * String members start as empty strings and nested objects are created up front, so a new or
 * partly deserialized instance has no nulls there unless the JSON explicitly sets them.
 */
using Newtonsoft.Json;
using System;

namespace OBVEVO.Domain.CreditorMeetings.Member
{
    public class NotifyMember
    {
        [JsonProperty("id")]
        public Guid? Id {get; set;}

        [JsonProperty("наименованиеУчастника")]
        public string FullName { get; set; } = string.Empty;

        [JsonProperty("краткоеНаименованиеУчастника")]
        public string ShortName { get; set; } = string.Empty;

        [JsonProperty("статус")]
        public string Status { get; set; } = string.Empty;

        [JsonProperty("выбран")]
        public bool IsChecked { get; set; }

        [JsonProperty("адрес")]
        public MemberAddress Address {get; set;} = new MemberAddress();

        /// <summary>
        /// With NullValueHandling.Ignore, a JSON null here keeps the preset empty passport, and a
        /// null Passport is left out when writing.
        /// </summary>
        [JsonProperty("паспортныеДанные", NullValueHandling = NullValueHandling.Ignore)]
        public MemberPassport Passport {get; set;} = new MemberPassport();
    }

    public class MemberAddress 
    {
        [JsonProperty("индекс")]
        public string Index {get; set;} = string.Empty;

        [JsonProperty("субъект")]
        public AddressField Subject {get; set;} = new AddressField();

        [JsonProperty("район")]
        public AddressField Area {get; set;} = new AddressField();

        [JsonProperty("город")]
        public AddressField City {get; set;} = new AddressField();

        [JsonProperty("улица")]
        public AddressField Street {get; set;} = new AddressField();

        [JsonProperty("дом")]
        public string House {get; set;} = string.Empty;

        [JsonProperty("корпус")]
        public string Building {get; set;} = string.Empty;

        [JsonProperty("квартира")]
        public string Housing {get; set;} = string.Empty;

        /// <summary>
        /// Поле содержит всю строку с адресом
        /// </summary>
        [JsonProperty("полныйАдрес")]
        public string AddressString {get; set;} = string.Empty;

        /// <summary>
        /// Joins the non-empty parts with ", " in this order: index, subject, area, city, street,
        /// house, building, housing. For example, Index "I", City text "C" and House "H" give "I,
        /// C, H".
        /// </summary>
        public override string ToString()
        {
            var list = new System.Collections.Generic.List<string>();

            if (!string.IsNullOrEmpty(Index))
            {
                list.Add(Index);
            }

            // The AddressField parts are checked for null because JSON can set them to null; the
            // string parts only need the IsNullOrEmpty test.
            if (Subject != null && !string.IsNullOrEmpty(Subject.Text))
            {
                list.Add(Subject.Text);
            }

            if (Area != null && !string.IsNullOrEmpty(Area.Text))
            {
                list.Add(Area.Text);
            }

            if (City != null && !string.IsNullOrEmpty(City.Text))
            {
                list.Add(City.Text);
            }

            if (Street != null && !string.IsNullOrEmpty(Street.Text))
            {
                list.Add(Street.Text);
            }

            if (!string.IsNullOrEmpty(House))
            {
                list.Add(House);
            }

            if (!string.IsNullOrEmpty(Building))
            {
                list.Add(Building);
            }

            if (!string.IsNullOrEmpty(Housing))
            {
                list.Add(Housing);
            }

            // AddressString is used only when no part contributed anything. If any part is present
            // it is ignored, and if it was set to null then null is returned.
            if (list.Count == 0)
            {
                return AddressString;
            }

            return string.Join(", ", list);
        }
    }

    /// <summary>
    /// ToString reads only Text; Id is carried along but not used in this file.
    /// </summary>
    public class AddressField
    {
        [JsonProperty("text")]
        public string Text {get; set;} = string.Empty;

        [JsonProperty("id")]
        public string Id {get; set;} = string.Empty;
    }

    /// <summary>
    /// Every passport field, including the date, is kept as an unparsed string.
    /// </summary>
    public class MemberPassport
    {
        [JsonProperty("серия")]
        public string Serial {get; set;} = string.Empty;

        [JsonProperty("номер")]
        public string Number {get; set;} = string.Empty;

        [JsonProperty("выдан")]
        public string GivenBy {get; set;} = string.Empty;

        [JsonProperty("дата")]
        public string GivenDate {get; set;} = string.Empty;

        [JsonProperty("кодПодразделения")]
        public string GivenCode {get; set;} = string.Empty;
    }

    public class RepresentativeMember : NotifyMember
    {
        [JsonProperty("реквизитыДокумента")]
        public string Document { get; set; }

        /// <summary>
        /// IsPerson starts as true, so a representative counts as a person unless the JSON supplies
        /// false.
        /// </summary>
        [JsonProperty("физЛицо")]
        public bool IsPerson { get; set; } = true;
    }
}
