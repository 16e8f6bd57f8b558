/*
 * Defines the XML-serialized settings document: its column formats are stored in the inherited
 * Groups list, and its options are a GridOptions. The exported format list is a static list built
 * on first use with one ProfileFormatter, and it is shared by every instance and by NameFilter.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using App.Import2;
using App.Processing;

namespace App.Forms3
{
	[Serializable]
	[XmlRoot(Namespace = "Settings")]
	[XmlInclude(typeof(GridOptions))]
	[XmlInclude(typeof(ColumnFormat))]
	public class AppSettings2 : Document2
	{
		private static ArrayList exportedFormats;
		/// <summary>
		/// Setting a GridOptions here keeps the cast in the Options getter valid for new documents.
		/// </summary>
		public AppSettings2()
		{
			base.Options = new GridOptions();
		}
		[XmlArray(ElementName = "ColumnFormats")]
		[XmlArrayItem(typeof(ColumnFormat))]
		public ArrayList ColumnFormats
		{
			get
			{
				return this.Groups;
			}
			set
			{
				this.Groups = value;
			}
		}
		[XmlElement("options")]
		public new GridOptions Options
		{
			get
			{
				return (GridOptions)base.Options;
			}
			set
			{
				base.Options = value;
			}
		}
		public override void Reset()
		{
			base.Reset();
		}
		/// <summary>
		/// Kept out of the XML because it returns the shared static list rather than data belonging
		/// to one document.
		/// </summary>
		[XmlIgnore]
		public override ArrayList FormattedText
		{
			get
			{
				return AppSettings2.Exported();
			}
		}
		[global::System.Runtime.CompilerServices.SpecialName]
		public static ArrayList Exported()
		{
			if (AppSettings2.exportedFormats == null)
			{
				AppSettings2.exportedFormats = new ArrayList();
				AppSettings2.exportedFormats.Add(new ProfileFormatter());
			}
			return AppSettings2.exportedFormats;
		}
		public override Rule GetRootGroup()
		{
			return new ColumnFormat();
		}
		public static AppSettings2 Load(string path)
		{
			return (AppSettings2)Document2.Load(path, typeof(AppSettings2));
		}
	}
}
