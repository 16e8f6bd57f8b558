/*
 * Holds the import configuration for subjects and the list of supported input formats. Settings
 * owns an Options instance and a NaturalPerson_Checker, and exposes the inherited columns and
 * options to XmlSerializer through the *_for_save properties. PossibilitiesStatic builds one
 * shared list of file specifications on first use. Both Settings.Possibilities and
 * TypeSpecificationStatic read that list. ColumnFormat joins parser names for display and looks
 * parsers up in the predefined set.
 */
using System;
using System.Collections;
using System.Linq;
using System.Text;
using System.Xml.Serialization;
#pragma warning disable CS0169

using log4net;
using log4net.Config;

using OBVEVO.Common.CS.BLL;

using GALRIRIX.Economic.Subjects.Mock;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;

namespace GALRIRIX.Economic.Subjects.Import
{
    public class NaturalPerson_Checker
    {
        public bool ParseTypePerson = true;
        public bool MustHaveFirstName = true;
        public bool MustHaveMiddleName = true;
        public bool MustHaveLastName = true;

        /// <summary>
        /// A non-empty TypePerson, with ParseTypePerson on, decides the result alone and skips
        /// every name check. Otherwise each enabled name check rejects a null or empty name. For
        /// example, TypePerson "" with FirstName "A" and an empty MiddleName gives false while
        /// MustHaveMiddleName is true.
        /// </summary>
        public bool IsRightNaturalPerson(string TypePerson, INaturalPerson np)
        {
            // A null TypePerson also takes this branch, because null != "" is true. String.Compare
            // then returns nonzero, so the result is false.
            if (ParseTypePerson && TypePerson != "")
                return String.Compare(TypePerson, "ЧастноеЛицо") == 0;
            else if (MustHaveFirstName && (np.FirstName == null || np.FirstName == String.Empty)) return false;
            else if (MustHaveMiddleName && (np.MiddleName == null || np.MiddleName == String.Empty)) return false;
            else if (MustHaveLastName && (np.LastName == null || np.LastName == String.Empty)) return false;
            else return true;
        }
    }
	#region
	[Serializable]
	public class Options : OptionsBase
	{		
		[XmlIgnore]
        public Option OptUseInitialForDuplicates = new Option("Проверять совпадение по инициалам");
		[XmlIgnore]
        public Option OptUpdateContragents = new Option("Обновлять контрагентов при импорте");

		public Options()
		{
			// Appends the two subject options after whatever the base already placed in
			// ListOptions, so the base options keep their positions.
			ListOptions = ListOptions.Concat(
				new Option[]
				{
					OptUseInitialForDuplicates,
					OptUpdateContragents,
				}).ToArray();
		}
		
		public Options(Options o)
			: this()
		{
			// this() first builds the list with fresh option objects, and Load then swaps those
			// objects for copies taken from o.
			Load(o);
		}

		/// <summary>
		/// Replaces the option fields with copies and puts the copies in ListOptions in place of
		/// the objects created in the constructor.
		/// </summary>
		public void Load(Options o)
		{
			base.Load(o);
			OptUseInitialForDuplicates = o.OptUseInitialForDuplicates.Copy();
			OptUpdateContragents = o.OptUpdateContragents.Copy();
			Option[] copies = { OptUseInitialForDuplicates, OptUpdateContragents };
			// Any entry that equals neither copy is kept as it is.
			ListOptions = Array.ConvertAll(ListOptions, opt => Array.Find(copies, c => c.Equals(opt)) ?? opt);
		}

        public bool UseInitialForDuplicates
        {
			set { OptUseInitialForDuplicates.Checked = value; }
		
			get { return OptUseInitialForDuplicates.Checked; }
        }

        public bool UpdateContragents
        {
            set { OptUpdateContragents.Checked = value; }

            get { return OptUpdateContragents.Checked; }
        }
    }

    [System.Xml.Serialization.XmlRoot(Namespace="Settings")]
    [System.Xml.Serialization.XmlInclude(typeof(GALRIRIX.Economic.Subjects.Import.NaturalPerson_Checker))]
    [System.Xml.Serialization.XmlInclude(typeof(GALRIRIX.Economic.Subjects.Import.Options))]
    [System.Xml.Serialization.XmlInclude(typeof(GALRIRIX.Economic.Subjects.Import.ColumnFormat))]
    [System.Xml.Serialization.XmlInclude(typeof(GALRIRIX.Economic.Import.CSVTools.CSVProperties))]
    [Serializable]
	public class Settings: SettingsBase
	{
		public NaturalPerson_Checker natural_person_checker = new NaturalPerson_Checker();

		public Settings() 
		{
			// Starts as an Options object, so the cast in options_for_save holds unless something
			// else is assigned to options.
			options = new Options();
		}

		#region XML SERIALIZATION

		[XmlArray(ElementName="ColumnFormats"), XmlArrayItem(typeof(GALRIRIX.Economic.Subjects.Import.ColumnFormat))]
        public System.Collections.ArrayList columns_for_save
		{
			get { return this.columns; }
			set { this.columns = value; }
		}

		[XmlElement("options")]	
		public Options options_for_save
		{
			// A hard cast, so it throws InvalidCastException if options holds some other
			// OptionsBase type.
			get { return (Options) options; }
			set { options = value; }
		}
		#endregion

		[XmlIgnore]
		public override ArrayList Possibilities
		{
			get 
			{
				return PossibilitiesStatic;
			}
		}

		/// <summary>
		/// Built on the first access and then reused by every caller. The order of the entries is
		/// the order of the Add calls.
		/// </summary>
		public static ArrayList PossibilitiesStatic
		{
			get 
			{
				if (possibilities == null)
				{
					possibilities = new ArrayList();
					possibilities.Add(new GALRIRIX.Economic.Import.Xls.Specification());
					possibilities.Add(new XML.Specification());
					possibilities.Add(new CSV_AO.Specification());
					possibilities.Add(new CSV.Specification());
                    possibilities.Add(new OpeOfficeCSV.Specification());
                }
				return possibilities;
			}
		}
		
		public override ColumnFormatBase CreateColumn()
		{
            return new ColumnFormat();
		}

		public override void FixParsers()
		{
			base.FixParserByParser(ShortNameFormat.Instance, LastFirstMiddleNameParser.Instance);
			base.FixParserByParser(NameFormat.Instance, ShortNameFormat.Instance);
			base.FixParserByParser(ShortNameFormat.Instance, NameFormat.Instance);
		}

		/// <summary>
		/// Passes the concrete type to the base loader and casts the object it returns.
		/// </summary>
		public static Settings Load(string filename)
		{
			return (Settings) SettingsBase.Load(filename, typeof(Settings));
		}

		static ArrayList possibilities;
	}

	[Serializable]
	public class ColumnFormat: ColumnFormatBase
	{
		#region XML SERIALIZATION

		#endregion

		public ColumnFormat()
		{
		}
        
		public ColumnFormat(string name, ArrayList parsers, bool mandatory)
			:base(name, parsers, mandatory)
		{
		}
		
		#region IColumnFormat Members

		/// <summary>
		/// Separates parser names with a comma and a line break, e.g. parsers "A" and "B" give
		/// "A,\r\nB". Address parsers contribute their typeAddress instead of Name.
		/// </summary>
		override public string BuildLineParserNames()
		{
			StringBuilder sb = new StringBuilder();
			foreach (ICellParser p in this.Parsers)
			{
                if (sb.Length != 0) sb.Append(",\r\n");
                // A parser whose Type is "Address" must implement ITypeAddress, or the cast
                // throws.
                if (p.Type == "Address")
                    sb.Append(((ITypeAddress)p).typeAddress);
                else sb.Append(p.Name);
            }

            return sb.ToString();
		}

        override public ICellParser FindParserById(char id)
		{
			// Ignores this column's own Parsers and searches only the shared predefined set.
			return Predefined.Instance.FindParserById(id);
		}
		

		#endregion

	}

	public abstract class TypeSpecificationStatic
	{
		/// <summary>
		/// Trims and lower-cases the input, then accepts it with or without a leading dot. For
		/// example, " .XLS " becomes ".xls", which matches a specification extension "xls" through
		/// the dotted form. Entries that are not FileTypeSpecification are skipped.
		/// </summary>
		public static  bool IsExtensionOfImport(string extension)
		{
			string fileExtension = extension.Trim().ToLower();
			foreach (var pos in Settings.PossibilitiesStatic)
			{
				if (pos is FileTypeSpecification)
				{
					string extentionByOfSpecification = (pos as FileTypeSpecification).Extension.Trim().ToLower();
					if (fileExtension == extentionByOfSpecification || 
						fileExtension == ("."+extentionByOfSpecification))
					{
						return true;
					}
				}
			}
			return false;
		}
	}
	#endregion
	
}
