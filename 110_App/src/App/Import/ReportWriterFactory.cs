/*
 * Maps string keys to writer types in a single shared instance, filled in the constructor with
 * four writers under StringTable keys. Resolve creates a new writer on each call, and an unknown
 * key is logged and raises ApplicationException. ReportControlFactory does the same for control
 * hosts but starts empty, so every host type must be bound before it is resolved.
 */
namespace App.Import
{
	using System;
	using System.Collections;
	using App.Appointments;
	using App.Resources;

	public sealed class ReportWriterFactory:IResolverAlt
	{
		public const string WordXsltKey = "WORD_XSLT";
		public const string WordDocKey = "WORD_DOC";
		public const string ExcelXsltKey = "EXCEL_XSLT";
		public const string ExcelXlsKey = "EXCEL_XLS";
		public const string DocxKey = "DOCX";

		public static readonly ReportWriterFactory Instance = new ReportWriterFactory();


		private Hashtable writers;

		private ReportWriterFactory()
		{
			writers = new Hashtable();

			this.Bind(StringTable.dId(), typeof(ExcelFileReportWriter));
			this.Bind(StringTable.CaF(), typeof(ExcelReportWriter));
			this.Bind(StringTable.dIE(), typeof(WordFileReportWriter));
			this.Bind(StringTable.Caf(), typeof(WordReportWriter));
		}

		public void Bind(string key , Type writerType)
		{
			// The indexer replaces any existing entry, so binding a key again overrides the
			// earlier type.
			writers[key] = writerType;
		}

		public IDocumentLoader Resolve(string key)
		{
			Type writerType = (Type)writers[key];

			if (writerType == null)
			{
				AppSettings2.Logger.ErrorFormat(StringTable.dIe(), key);
				throw new ApplicationException(String.Format(StringTable.dIF(), key));}

			return (IDocumentLoader)Activator.CreateInstance(writerType);
		}
	}

	public class ReportControlFactory:IBinderAlt
	{
		public static readonly ReportControlFactory Instance = new ReportControlFactory();

		private Hashtable controlTypes;

		private ReportControlFactory()
		{
			controlTypes = new Hashtable();
		}

		public void Bind(string key , Type controlType)
		{
			controlTypes[key] = controlType;
		}

		public IControlHost Resolve(string key)
		{
			// An unbound key yields null from the Hashtable, and CreateInstance then throws
			// ArgumentNullException.
			return (IControlHost)Activator.CreateInstance((Type)controlTypes[key]);
		}
	}
}
