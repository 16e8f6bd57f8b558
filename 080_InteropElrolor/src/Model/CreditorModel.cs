/*
 * Builds the JSON shape of a creditor from a contact row. For a person, the name is assembled from
 * first, middle and last name. For anyone else, the last name serves as the name. Null columns
 * become empty text, and a null row leaves every property at its default.
 */
using Newtonsoft.Json;

namespace Interop.Elrolor.Model
{
	public class CreditorModel
	{
		[JsonProperty( "name" )]
		public string Name { get; set; }

		[JsonProperty( "isPhysical" )]
		public bool IsPhysical { get; set; }

		[JsonProperty( "inn" )]
		public string INN { get; set; }

		[JsonProperty( "ogrn" )]
		public string OGRN { get; set; }

		public CreditorModel( OBVEVO.Data.ContactDS.ContactRow contactRow )
		{
			if( contactRow == null ) return;

			// IsPhysical is true only when the row's type matches the Person contact type GUID.
			IsPhysical = contactRow.type_id == OBVEVO.Data.DBCommon.GetGuid( OBVEVO.Data.DBCommon.ContactType.Person );

			if( IsPhysical )
			{
				Name = OBVEVO.Common.StringUtils.FullName( contactRow.IsfirstnameNull() ? string.Empty : contactRow.firstname ,
					contactRow.IsmiddlenameNull() ? string.Empty : contactRow.middlename ,
					contactRow.IslastnameNull() ? string.Empty : contactRow.lastname );
			}
			else
			{
				Name = contactRow.IslastnameNull() ? string.Empty : contactRow.lastname;
			}

			// INN and OGRN stay null when their columns are null.
			if( !contactRow.IsinnNull() ) INN = contactRow.inn;
			if( !contactRow.IsogrnNull() ) OGRN = contactRow.ogrn;
		}

	}
}
