/*
 * Recognizes a whole passport cell. The series, number and issuing authority are each taken from a
 * PasportParser match, trimmed of commas and spaces, and stored only when non-empty, so a failed
 * match keeps the earlier value. If any of the three is still empty afterwards, the raw cell text
 * is stored as the issuing authority.
 */
using System;
using System.Text.RegularExpressions;
using GALRIRIX.Economic.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class PassportFullParser : ICellParser
	{
		static public PassportFullParser Instance =new PassportFullParser ();
		#region ICellParser Members

		public string Name
		{
			get { return "Распознать: Данные паспорта"; }
			set {  }
		}

		public string Type
		{
			get { return OutType.NaturalPerson; }
		}

		public char Id
		{
			get { return 'J'; }
		}

		public void ParseToItem (string txt, IEconomicItem em)
		{
			IAdditionalDataNaturalPerson pass = em as IAdditionalDataNaturalPerson;
			// Items without additional natural-person data, and null or empty text, are left
			// untouched.
			if( pass == null || String.IsNullOrEmpty (txt) ) return;
			SerialNumberParse (pass, txt);
			NumberParse (pass, txt);
			WhoIssuedParse (pass, txt);
			// The check reads the passport's current fields, so values set earlier by other
			// columns also count as recognized.
			if( String.IsNullOrEmpty (pass.Passport.Series) || String.IsNullOrEmpty (pass.Passport.Number) || String.IsNullOrEmpty (pass.Passport.WhoIssued) ) //Значит не распознали
				pass.Passport.WhoIssued = txt;
		}
		static private void SerialNumberParse(IAdditionalDataNaturalPerson pass, string txt)
		{
			Match mt = PasportParser.Series (txt);
			if( mt.Success )
			{
				string sr = mt.Value.Trim (new char[]{',',' '});
				if( sr != "" )
					pass.Passport.Series = sr;
			}
		}
		static private void NumberParse(IAdditionalDataNaturalPerson pass, string txt)
		{
			Match mt = PasportParser.Number (txt);
			if( mt.Success )
			{
				string sr = mt.Value.Trim (new char[]{',',' '});
				if( sr != "" )
					pass.Passport.Number = sr;
			}
		}
		static private void WhoIssuedParse(IAdditionalDataNaturalPerson pass, string txt)
		{
			Match mt = PasportParser.WhoIssued (txt);
			if( mt.Success )
			{
				string sr = mt.Value.Trim (new char[]{',',' '});
				if( sr != "" )
					pass.Passport.WhoIssued = sr;
			}
		}
		#endregion

	}
}
