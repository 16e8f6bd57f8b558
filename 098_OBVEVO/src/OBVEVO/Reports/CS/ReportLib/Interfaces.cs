using System;
using System.Collections;
using System.Windows.Forms;
using System.Xml;

namespace OBVEVO.Reports.CS.ReportLib
{
	/// <summary>
	/// Illitid Report Framework - Attribute abstraction
	/// </summary>
	public interface IAttribute
	{
		string Name { get; }
		object Value { get; set; }
		object Tag { get; set; }

		/// <summary>
		/// Sets the attribute from its string form.
		/// </summary>
		void Eval(string val);

		XmlElement ConvertToXmlElement(XmlDocument dom);
	}

	/// <summary>
	/// Illitid Report Framework - Document abstraction
	/// </summary>
	public interface IDocument : IDocumentMetaInfo
	{
		/// <summary>
		/// Object handed to Produce(key, context) when the document was created; no setter is
		/// declared here.
		/// </summary>
		object Context { get;}

		void AddElement(IElement elem);
		ICollection GetElements();

		bool IsInteractive();

		XmlDocument ConvertToXmlDom();

		/// <summary>
		/// Writes the document structure to the file named by fname.
		/// </summary>
		void WriteSkeleton(string fname);
	}

	public interface IDocumentMetaInfo
	{
		string Id { get; }
		string Name { get; }
		string Engine { get; }
		string Blank { get; }
		string Form { get; }
		ArrayList ElementIdList { get; }
	}

	public interface IDocumentCard
	{
		void Bind(IDocument doc);
	}

	public interface IDocumentEditor
	{
		void Save();
		void Show();
		void Quit();
	}

	public interface IDocumentFactory
	{
		void Register(string key, Type documentType);
		void LoadDocumentMetainfo();
		void AddMetaInfo(DocumentMetaInfo meta);
		DocumentMetaInfo GetMetaInfo(string documentId);
		/// <summary>
		/// Same as the context overload, with no context supplied.
		/// </summary>
		IDocument Produce(string key);
		IDocument Produce(string key, object context);
	}

	/// <summary>
	/// Illitid Report Framework - Element abstraction
	/// </summary>
	public interface IElement
	{
		string Name { get; }
		string Value { get; set; }
		string Desc { get; }
		ElementKind Kind { get; set; }

		bool HasAttributes();
		void CreateAttribute(IAttribute param);
		/// <summary>
		/// Builds an attribute from a name and a tag and returns it; the other overload adds one
		/// already built.
		/// </summary>
		IAttribute CreateAttribute(string name, object tag);
		ICollection GetAttributes();
		bool HasChildElements();
		ICollection GetChildElements();
		void AppendChild(IElement elem);
		/// <summary>
		/// showProgress is on by default, so callers that must not touch the progress display have
		/// to pass false.
		/// </summary>
		void Eval(object context, bool showProgress = true);

		XmlElement ConvertToXmlElement(XmlDocument dom);
	}

	public interface IElementFactory
	{
		void Register(string key, Type elementType);
		IElement Produce(string key);
	}

	public interface IElementWidget
	{
		Control Parent { get; set; }
		DockStyle Dock { get; set; }
		void Bind(IElement elem);
		void ApplyChanges(object context);
	}

	public interface IElementWidgetFactory
	{
		void Register(string key, Type widgetType);
		IElementWidget Produce(string key);
	}

	/// <summary>
	/// Фабрика процедур генерации отчетов.
	/// </summary>
	public interface IEngineFactory
	{
		void Register(string key, Type engineType);
		IGenerationEngine Produce(string key);
	}

	/// <summary>
	/// Процедура генерации отчета
	/// </summary>
	public interface IGenerationEngine
	{
		/// <summary>
		/// Инициализация генератора перед началом процесса
		/// </summary>
		/// <param name="doc">Отчет, подлежащий генерации</param>
		/// <param name="controller">Контроллер процесса генерации</param>
		void Initialize(IDocument doc, IGenerationController controller);

		/// <summary>
		/// Основная процедура генерации отчета
		/// </summary>
		void Generate();

		void Generate(string dstFileName);
		/// <summary>
		/// showDocument chooses whether the finished file is shown after it is written.
		/// </summary>
		void Generate(string dstFileName, bool showDocument);
	}

	/// <summary>
	/// Базовый интерфейс для виджетов контроля прогресса
	/// </summary>
	public interface IProgressItemCtl
	{
		DialogResult Result { get; }
	}
}
