/*
 * XML-serializable import settings for subjects. They add a natural-person checker,
 * subject-specific options and ColumnFormat columns to the base settings. The set of supported
 * file formats is built once in a static list shared by every instance and by the extension
 * lookup. Load reads a file through the base loader and casts the result to this type.
 */
using System.Collections;
using System.Collections;
using System;
using System.Xml.Serialization;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Import.CSVTools;
using GALRIRIX.Economic.Subjects.Import.XML;
using GALRIRIX.Economic.Subjects.NumberingProcessor;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Summary description for Settings.
	/// </summary>
	[Serializable]
  [XmlRoot(Namespace = "Settings")]
  [XmlInclude(typeof(NaturalPerson_Checker))]
	[XmlInclude(typeof(Options))]
	[XmlInclude(typeof(ColumnFormat))]
	[XmlInclude(typeof(GALRIRIX.Economic.Import.CSVTools.CSVProperties))]
	public class Settings : GALRIRIX.Economic.Import.SettingsBase
  {
   /// <summary>
   /// Public field, so it is written to and read from the XML with the settings.
   /// </summary>
   public NaturalPerson_Checker natural_person_checker = new NaturalPerson_Checker();

   public Settings() : base()
   {
    // Replaces the base options with the subject Options, so the cast in options_for_save works
    // for settings built here.
    options = new Options();
   }

   [XmlArray(ElementName = "ColumnFormats")]
   [XmlArrayItem(typeof(ColumnFormat))]
   public System.Collections.ArrayList columns_for_save
   {
    // Exposes the base columns list under the ColumnFormats element, with items serialized as
    // ColumnFormat.
    get { return columns; }
    set { columns = value; }
   }

   [XmlElement("options")]
   public Options options_for_save
   {
    // Throws InvalidCastException if options holds an options object of another type.
    get { return (Options)options; }
    set { options = value; }
   }

   [XmlIgnore]
   public override System.Collections.ArrayList Possibilities
   {
    get { return PossibilitiesStatic; }
   }

   static System.Collections.ArrayList possibilities;
   public static System.Collections.ArrayList PossibilitiesStatic
   {
    get
    {
     // Built on first access and then reused. The five format specifications keep the order in
     // which they are added.
     if (possibilities == null)
     {
      possibilities = new System.Collections.ArrayList();
      possibilities.Add(new GALRIRIX.Economic.Import.Xls.Specification());
      possibilities.Add(new Specification());
      possibilities.Add(new CSV_AO.Specification());
      possibilities.Add(new CSV.Specification());
      possibilities.Add(new OpeOfficeCSV.Specification());
     }
     return possibilities;
    }
   }

   public override GALRIRIX.Economic.Import.ColumnFormatBase CreateColumn()
   {
    return new ColumnFormat();
   }

    public override void FixParsers()
    {
      // Three replacement passes run in this order. The name-format pair is swapped in both
      // directions after the short-name pass.
      FixParserByParser(ShortNameFormat.Instance, LastFirstMiddleNameParser.Instance);

      FixParserByParser(NameFormat.Instance, ShortNameFormat.Instance);
      FixParserByParser(ShortNameFormat.Instance, NameFormat.Instance);
    }

    public static Settings Load(string filename)
    {
      // The base loader is told to deserialize this type, so the cast matches what it reads.
      return (Settings)GALRIRIX.Economic.Import.SettingsBase.Load(filename, typeof(Settings));
    }
  }
}
