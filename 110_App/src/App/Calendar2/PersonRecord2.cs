/*
 * Holds one person or organisation search result as seven string properties.
 * DataContract/DataMember attributes give them lowercase wire names, which Json.NET honours when
 * PersonSearchClient deserializes the response.
 */
namespace App.Calendar2
{
    using System.Runtime.Serialization;

    /// <summary>
    /// With DataContract present, only members marked DataMember are read or written, under the
    /// Name given rather than the property name.
    /// </summary>
    [DataContractAttribute()]
    public class PersonRecord2
	{
		private string surname;
		private string name;
		private string middleName;
		private string inn;
		private string ogrn;
        private string okved;
        private string address;
        
		[DataMemberAttribute(Name = "surname")]
		public string Surname { 
			get { return this.surname; } 
			set { this.surname = value;}
		}
		
		[DataMemberAttribute(Name = "name")]
		public string Name
		{
			get { return this.name; }
			set { this.name = value; }
		}
		
		/// <summary>
		/// The wire name differs from the property name only here and in its underscore form,
		/// middle_name.
		/// </summary>
		[DataMemberAttribute(Name = "middle_name")]
		public string MiddleName
		{
			get { return this.middleName; }
			set { this.middleName = value; }
		}

        [DataMemberAttribute(Name = "inn")]
		public string Inn
		{
			get { return this.inn; }
			set { this.inn = value; }
		}
		
		[DataMemberAttribute(Name = "ogrn")]
		public string Ogrn
		{
			get { return this.ogrn; }
			set { this.ogrn = value; }
		}
		
		[DataMemberAttribute(Name = "okved")]
		public string Okved
		{
			get { return this.okved; }
			set { this.okved = value; }
		}
		
		[DataMemberAttribute(Name = "address")]
		public string Address
		{
			get { return this.address; }
			set { this.address = value; }
		}
	}
}
