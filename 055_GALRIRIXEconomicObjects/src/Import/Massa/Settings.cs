/*
 * Massa import settings persisted as XML. Settings exposes its inherited column list and options
 * through public properties that XmlSerializer writes. It offers one shared list of import
 * possibilities holding an Xls specification, and it creates ColumnFormat columns. Those columns
 * resolve cell parsers by id through the predefined massa set chosen by the static
 * ColumnFormat.TypeMassa.
 */
using System;
using System.Collections;
using GALRIRIX.Economic.Objects.AccountTransactions;
using GALRIRIX.Economic.Import;
using System.Xml.Serialization;

namespace GALRIRIX.Economic.Objects.Import.Massa
{
  [Serializable()]
  public class Options : OptionsBase
  {
    public Options() : base() { }
    public Options(Options o) { Load(o); }

    public new void Load(Options o) { base.Load(o as OptionsBase); }
  }

  /// <summary>
  /// XmlInclude lets the serializer recognise these derived types inside the untyped ArrayList and
  /// the options element.
  /// </summary>
  [XmlInclude(typeof(Massa.Options))]
  [XmlInclude(typeof(ColumnFormat))]

  [Serializable()]
  [XmlRoot(Namespace = "Settings")]
  public class Settings : SettingsBase
  {
    public Settings()
    {
      options = new Options();
    }

    [XmlArray(ElementName = "ColumnFormats")]
    [XmlArrayItem(typeof(ColumnFormat))]
    public ArrayList columns_for_save
    {
      get { return columns; }
      set { columns = value; }
    }

    [XmlElement("options")]
    public Options options_for_save
    {
      // Reads as null when the stored options are not a massa Options.
      get { return options as Options; }
      set { options = value; }
    }

    public override void FixParsers()
    {
      base.FixParsers();
    }

    private static ArrayList possibilities = null;
    [XmlIgnore]
    public override ArrayList Possibilities
    {
      get
      {
        return PossibilitiesStatic;
      }
    }

    /// <summary>
    /// Built once on first read and shared by every Settings instance and by the extension check.
    /// </summary>
    public static ArrayList PossibilitiesStatic
    {
      get
      {
        return possibilities ??
              (possibilities = new ArrayList() { new GALRIRIX.Economic.Import.Xls.Specification() });
      }
    }

    public override ColumnFormatBase CreateColumn()
    {
      return new ColumnFormat();
    }

    // deserializing massa settings
    public static new Settings Load(string filename)
    {
      // Yields null if the base loader returns something other than a Settings.
      return SettingsBase.Load(filename, typeof(Settings)) as Settings;
    }
  }

  [Serializable()]
  public class ColumnFormat : ColumnFormatBase
  {
    public ColumnFormat() { }
    public ColumnFormat(string name, ArrayList parsers, bool mandatory) : base(name, parsers, mandatory) { }

    /// <summary>
    /// This is one static value for all columns, so changing it redirects parser lookup in every
    /// ColumnFormat at once.
    /// </summary>
    public static Type TypeMassa = typeof(IMassaObject);

    public override ICellParser FindParserById(char id)
    {
      return PredefinedMassa.GetPredefined(TypeMassa).FindParserById(id);
    }
  }
}
