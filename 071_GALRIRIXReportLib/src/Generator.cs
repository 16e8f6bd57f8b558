/*
 * Declares the report-generation contracts: attributes and elements that take values through Eval
 * and become XmlElement nodes, widgets that bind to an IElement and apply edits to a context, an
 * engine given a document and a controller through Initialize, and a controller that raises
 * progress events and counts steps.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.ReportLib
{
    public enum ElementKind
    {
        AUTO,
        USER
    }

    public interface IAttribute
    {
        string Name { get; }
        object Value { get; set; }
        object Tag { get; set; }

        void Eval(string val);
        System.Xml.XmlElement ConvertToXmlElement(System.Xml.XmlDocument dom);
    }

    public interface IElementWidget
    {
        Control Parent { get; set; }
        DockStyle Dock { get; set; }

        void Bind(IElement elem);
        void ApplyChanges(object context);
    }

    public interface IGenerationEngine
    {
        void Initialize(IDocument doc, IGenerationController controller);
        void Generate();
        void Generate(string dstFileName);
        void Generate(string dstFileName, bool showDocument);
    }

    public interface IGenerationController
    {
        /// <summary>
        /// GenerationInit and GenerationUpdate carry GenerationEventArgs through the
        /// GenerationEventHandler delegate, while GenerationStep and GenerationFinish use plain
        /// EventArgs.
        /// </summary>
        event GenerationEventHandler GenerationInit;
        event GenerationEventHandler GenerationUpdate;
        event EventHandler GenerationStep;
        event EventHandler GenerationFinish;

        void RegisterProcess(int nsteps);
        void UpdateProcess(int nsteps);

        bool IsInterrupted();
        bool Generate();
        bool Generate(Form parentForm);

        void DoStep();
    }
}
