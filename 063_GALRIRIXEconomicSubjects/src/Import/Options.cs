using System;
using System.Linq;
using System.Xml.Serialization;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Import
{
	/// <summary>
	/// Summary description for Options.
	/// </summary>
	[Serializable]
	public class Options : GALRIRIX.Economic.Import.OptionsBase
	{
    [XmlIgnore]
    public Option OptUseInitialForDuplicates = new Option("Проверять совпадение по инициалам");
    [XmlIgnore]
    public Option OptUpdateContragents = new Option("Обновлять контрагентов при импорте");

    public bool UseInitialForDuplicates
    {
     get { return OptUseInitialForDuplicates.Checked; }
     set { OptUseInitialForDuplicates.Checked = value; }
    }

    public bool UpdateContragents
    {
      get { return OptUpdateContragents.Checked; }
      set { OptUpdateContragents.Checked = value; }
    }

    /// <summary>
    /// The two options are added after the base options, keeping their order in ListOptions.
    /// </summary>
    public Options() : base()
    {
      ListOptions = ListOptions.Concat(new Option[] { 
        OptUseInitialForDuplicates,
        OptUpdateContragents
      }).ToArray();
    }

    public Options(Options o) : this()
    {
      Load(o);
    }

    /// <summary>
    /// The option values are copied into the objects made in the constructor, so after this call
    /// the list and the fields still refer to the same objects.
    /// </summary>
    public void Load(Options o)
    {
      base.Load(o);
      OptUseInitialForDuplicates.Checked = o.OptUseInitialForDuplicates.Checked;
      OptUpdateContragents.Checked = o.OptUpdateContragents.Checked;
    }
  }
}
