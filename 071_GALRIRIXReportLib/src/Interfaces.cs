/*
 * Declares the element, document and factory contracts of the report library, along with the
 * delegate type of the generation controller's init and update events. An IDocument combines its
 * meta info with a data context and a collection of IElement objects, each of which may hold
 * attributes and child elements, and it converts itself to an XmlDocument. Engines, elements,
 * element widgets and documents each come from a factory that pairs a string key with a Type
 * through Register and hands out instances through Produce.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
    /// <summary>
    /// Handler type for the GenerationInit and GenerationUpdate events of IGenerationController.
    /// </summary>
    public delegate void GenerationEventHandler(object sender, GenerationEventArgs e);
    /// <summary>
    /// Interface for progress items widgets
    /// Actualy custom buttons without default result
    /// </summary>
    public interface IProgressItemCtl
    {
        DialogResult Result { get; }
    }

    public interface IElement
    {
        string Name { get; }
        string Value { get; set; }
        string Desc { get; }
        ElementKind Kind { get; set; }
        bool HasAttributes();
        void CreateAttribute(IAttribute param);
        /// <summary>
        /// An attribute can be added in two ways: pass a ready IAttribute, or give a name and tag
        /// and get the created attribute back.
        /// </summary>
        IAttribute CreateAttribute(string name, object tag);
        System.Collections.ICollection GetAttributes();
        bool HasChildElements();
        System.Collections.ICollection GetChildElements();
        void AppendChild(IElement elem);

        void Eval(object context);
        System.Xml.XmlElement ConvertToXmlElement(System.Xml.XmlDocument dom);
    }

    #region Element

    #endregion

    #region Document edit

    public interface IDocumentMetaInfo
    {
        string Id { get; }
        string Name { get; }
        string Engine { get; }
        string Blank { get; }
        string Form { get; }
        /// <summary>
        /// Untyped ArrayList, so callers cast each entry themselves.
        /// </summary>
        System.Collections.ArrayList ElementIdList { get; }
    }

    #endregion

    #region Document Card

    public interface IDocumentCard
    {
        void Bind(IDocument doc);
    }

    #endregion

    #region Document Editor


    public interface IDocumentEditor
    {
        void Save();
        void Show();
        void Quit();
    }

    #endregion

    


    #region Device

    #endregion

    #region Factory

    #region Engine Factory

    public interface IEngineFactory
    {
        void Register(string key, Type engineType);
        IGenerationEngine Produce(string key);
    }
    #endregion Engine Factory

    #region Element factory

    public interface IElementFactory
    {
        void Register(string key, Type elementType);
        IElement Produce(string key);
    }

    #endregion Element factory

    #region Element Widget factory

    public interface IElementWidgetFactory
    {
        void Register(string key, Type widgetType);
        IElementWidget Produce(string key);
    }

    #endregion Element Widget factory

    #region Document factory

    /// <summary>
    /// Extends IDocumentMetaInfo, so every document exposes its id, name, engine, blank and form
    /// besides its elements.
    /// </summary>
    public interface IDocument : IDocumentMetaInfo
    {
        /// <summary>
        /// Context containet data for document source
        /// simple implementation: object - instance of DataSet
        /// in this case data provider not nessesary
        /// </summary>
        object Context { get; }
        void AddElement(IElement elem);
        System.Collections.ICollection GetElements();
        bool IsInteractive();

        /// <summary>
        /// Create xml document from element
        /// </summary>
        System.Xml.XmlDocument ConvertToXmlDom();
        void WriteSkeleton(string fname);
    }

    public interface IDocumentFactory
    {
        void Register(string key, Type documentType);
        void LoadDocumentMetainfo();
        /// <summary>
        /// Meta info goes in and out as the DocumentMetaInfo class rather than as
        /// IDocumentMetaInfo, and GetMetaInfo looks it up by document id.
        /// </summary>
        void AddMetaInfo(DocumentMetaInfo meta);
        DocumentMetaInfo GetMetaInfo(string documentId);
        IDocument Produce(string key);
        IDocument Produce(string key, object context);
    }

    #endregion Document factory
    #endregion Factory
}
