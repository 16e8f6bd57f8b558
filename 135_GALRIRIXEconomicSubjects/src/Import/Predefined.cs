/*
 * Builds the catalogue of cell parsers for importing subjects. Static arrays of parser singletons
 * are handed by PrepTableParsers to a TableParsers as named groups. The static constructor also
 * puts the parsers into a table keyed by their Id character, so a parser can be found again by its
 * Id.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Import;
namespace GALRIRIX.Economic.Subjects.Import
{
	public class Predefined :PredefinedBase
	{
		/// <summary>
		/// Created on the first read of Instance and reused after that.
		/// </summary>
		static private Predefined _instance;
		static public Predefined Instance
		{
			get
			{
				if(_instance == null ) _instance = new Predefined ();
				return _instance;
			}
		}
		/// <summary>
		/// Maps an Id character, boxed as the key, to its parser; filled only by the static
		/// constructor.
		/// </summary>
		static Hashtable _parsers = new Hashtable ();
		protected override Type[] TypesUsualParsers
		{
			get
			{
				// No parser types are listed, so the groups come only from the arrays given in
				// PrepTableParsers.
				return new Type[]{};
			}
		}
		protected override void PrepTableParsers (TableParsers table_parsers)
		{
			List<GroupParsers> group_parsers = new List<GroupParsers>();
			
			group_parsers.Add (new GroupParsers("Обычные форматы", UsualParsers));
			group_parsers.Add (new GroupParsers("Умные правила распознавания", SmartParsers));
			group_parsers.Add (new GroupParsers("Данные об адресе", DataFor));
			group_parsers.Add (new GroupParsers("Паспортные данные", PassportDataParsers));
			group_parsers.Add (new GroupParsers("Реквизиты организации", RussianTaxInfoParsers));
			group_parsers.Add (new GroupParsers("Банковские реквизиты", BankAccountParser));
			group_parsers.Add (new GroupParsers("Личные данные", PersonalDataParser));
			group_parsers.Add (new GroupParsers("Данные об организации", OrganizationInfoParser));
			
			// Captions repeat: the address caption is used for both DataFor and AddressParsers,
			// and the full-name caption for both NamesForParser and NamesParsers, so each pair
			// gives two groups with one title.
			group_parsers.Add (new GroupParsers("ФИО", NamesForParser));
			group_parsers.Add (new GroupParsers("Данные об адресе", AddressParsers));
			
			group_parsers.Add (new GroupParsers("ФИО", NamesParsers));
			
			table_parsers.GroupParsers = group_parsers.ToArray ();
		}
		static public ICellParser[] UsualParsers = new ICellParser[]{
			NameFormat.Instance,
			ShortNameFormat.Instance,
			NameToFormat.Instance,
			EmailFormat.Instance,
			NoteFormat.Instance,
			PhoneFormat.Instance,
		};

		static public ICellParser[] NamesParsers = new ICellParser[]
		 {
			LastNameFormat.Instance,
			FirstNameFormat.Instance,
			MiddleNameFormat.Instance,
		};

		static public ICellParser[] AddressShortParsers = new ICellParser[]
		{
			ZipCodeFormat.Instance,
			ProvinceFormat.Instance,
			CityFormat.Instance,
			AddressLineFormat.Instance,
		 };

		static public ICellParser[] AddressParsers = new ICellParser[]
		{
			AddressLineFormat.Instance,
			ProvinceFormat.Instance,
			CityFormat.Instance,
			ZipCodeFormat.Instance,
			StreetFormat.Instance,
			HouseNumberFormat.Instance,
			BuildingFormat.Instance,
			FlatNumberFormat.Instance,
		 };

		static public ICellParser[] SmartParsers = new ICellParser[]
		{
			LastFirstMiddleNameParser.Instance,
			AddressFullParser.Instance,
			AddressLineParser.Instance,
			ProvinceParser.Instance,
			CityParser.Instance,
			ZipCodeParser.Instance,
			PassportFullParser.Instance,
		};

		static public ICellParser[] DataFor = new ICellParser[]
		{
			AddressLegal.Instance,
			AddressReal.Instance,
			AddressPost.Instance,
		};
		static public ICellParser[] PassportDataParsers = new ICellParser[]
		{
			PassportNumberFormat.Instance,
			PassportSeriaFormat.Instance,
			PassportDateOutFormat.Instance,
			PassportWhoIssuedFormat.Instance,
		};

		static public ICellParser[] RussianTaxInfoShortParsers = new ICellParser[]
		{
			INNFormat.Instance,
			KPPFormat.Instance,
			OGRNFormat.Instance,
		};
		static public ICellParser[] RussianTaxInfoParsers = new ICellParser[]
		{
			INNFormat.Instance,
			KPPFormat.Instance,
			OGRNFormat.Instance,
			OKPOFormat.Instance,
			OKVEDFormat.Instance,
			OKFSFormat.Instance,
			OKOPFormat.Instance,
		};
		static public ICellParser[] BankAccountParser = new ICellParser[]
		{
			RSFormat.Instance,
			NameBankFormat.Instance,
			BIKFormat.Instance,
			RKCFormat.Instance,
			KSFormat.Instance,
		};
		static public ICellParser[] PersonalDataParser = new ICellParser[]
		{
			BirthDateFormat.Instance,
			BirthPlaceFormat.Instance,
		};
		static public ICellParser[] OrganizationInfoParser = new ICellParser[]
		{
			UnderFormat.Instance,
			PositionJobFormat.Instance,
			OrganizationFormat.Instance,
		};
		static public ICellParser[] NamesForParser = new ICellParser[]
		{
			NamesNaturalFormat.Instance,
			NamesLegalFormat.Instance,
		};

		static public ICellParser[] CustomFieldsParser = new ICellParser[]{
			CustomFieldFormat.Instance
		};



		/// <summary>
		/// Hashtable.Add throws on a key already present, so every Id across the arrays added here
		/// must be unique, or type initialization of Predefined fails. The static field
		/// initializers, including _parsers and every array, run before this body.
		/// </summary>
		static Predefined ()
		{
			foreach(ICellParser f in DataFor) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in UsualParsers) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in SmartParsers) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in PassportDataParsers) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in RussianTaxInfoParsers) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in BankAccountParser) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in PersonalDataParser) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in OrganizationInfoParser) _parsers.Add (f.Id, f); 
		
			foreach(ICellParser f in NamesForParser) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in AddressParsers) _parsers.Add (f.Id, f); 
			foreach(ICellParser f in NamesParsers) _parsers.Add (f.Id, f);
			foreach(ICellParser f in CustomFieldsParser) _parsers.Add (f.Id, f);

		}

		/// <summary>
		/// Forwards to the static lookup, so every Predefined object uses the same table.
		/// </summary>
		public override ICellParser FindParserById(char id)
		{
			return StaticFindParserById (id);
		}
		
		static public ICellParser StaticFindParserById(char id)
		{
			// Id 'G' yields a new CustomFieldFormat, made with the parameterless constructor, on
			// each call. Any other Id missing from the table returns null, since the Hashtable
			// indexer gives null for an absent key.
			if( id == 'G' ) return new CustomFieldFormat ();
			return (ICellParser)_parsers[id];
		}
	}
}
