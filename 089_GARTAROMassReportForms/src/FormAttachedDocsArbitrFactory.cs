/*
 * Builds attached-document forms for a given report, each sharing the one controller passed in
 * when the factory was constructed.
 */
using GARTARO.MassReport.Forms.Forms;
using GARTARO.MassReport.Interfaces;
using GARTARO.MassReport.Interfaces.AttachedDocs;
using OBVEVO.Domain.MassReport;

namespace GARTARO.MassReport.Forms
{
    public class FormAttachedDocsArbitrFactory
    {
        private readonly IAttachedDocsArbitrController controller;
        public FormAttachedDocsArbitrFactory(IAttachedDocsArbitrController docsArbitrController)
        {
            controller = docsArbitrController;
        }

        /// <summary>
        /// Each call makes a new form bound to the supplied report; no form is cached or reused.
        /// </summary>
        public IAttachedDocsArbitrExternal Create(Report report)
        {
            return new FormAttachedDocsArbitr(controller, report);
        }
    }
}
