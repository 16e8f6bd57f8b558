/*
 * Extends the address with street, house, building and flat fields and, when no address line was
 * set, builds one from them. Setting AddressLine to a non-empty value overrides the composed text,
 * and setting it back to an empty string returns to composing.
 */
using GALRIRIX.Economic.Subjects; 
using System.ComponentModel;
using System.Text;

namespace GALRIRIX.Economic.Subjects.Mock
{
	public class AddressWithExtraFields:Address
	{
		private string m_HouseNumber="";
		private string m_FlatNumber="";
		private string m_Building="";
		private string m_Street="";


		[Localizable(true)]
		public string HouseNumber
		{
			get
			{
				return m_HouseNumber;
			}
			set
			{
				m_HouseNumber = value;
			}
		}

		[Localizable(true)]
		public string FlatNumber
		{
			get
			{
				return m_FlatNumber;
			}
			set
			{
				m_FlatNumber = value;
			}
		}
		
		[Localizable(true)]
		public string Building
		{
			get
			{
				return m_Building;
			}
			set
			{
				m_Building = value;
			}
		}
		
		[Localizable(true)]
		public string Street
		{
			get
			{
				return m_Street;
			}
			set
			{
				m_Street = value;
			}
		}


		public override string  AddressLine
		{
			get
			{
				return base.AddressLine == "" ? GetAddressLine() : base.AddressLine;
			}
			set
			{
				base.AddressLine = value;
			}
		}

		private string GetAddressLine()
		{
			StringBuilder al = new StringBuilder();
			if (Street != "") al.AppendFormat("{0}", Street);
			// Each part after the first is preceded by a comma and a space. With Street "Main" and
			// HouseNumber "5" the result is "Main, д. 5"; with only HouseNumber it is "д. 5".
			if (HouseNumber != "") al.AppendFormat("{0}д. {1}", al.Length > 0 ? ", " : "", HouseNumber);
			if (Building != "") al.AppendFormat("{0}корп. {1}",al.Length > 0 ? ", " : "", Building);
			if (FlatNumber != "") al.AppendFormat("{0}кв. {1}",al.Length > 0 ? ", " : "", FlatNumber);
			return al.ToString();
		}

    }

}
