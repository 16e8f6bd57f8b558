/*
 * Base for reports: the constructor creates the two lists that derived constructors fill, and
 * virtual getters expose those lists.
 */
using System.Collections;
using System.Runtime.InteropServices;
using App.Controls2;

namespace App.Data4
{
    [ComVisible(true)]
    public abstract class ReportBase
    {
        /// <summary>
        /// Set by derived constructors; a report that does not assign one leaves it null.
        /// </summary>
        public NamedGroup TitleSection;
        public NamedGroup TotalsSection;

        protected ArrayList SectionItems;
        protected ArrayList SummaryItems;

        protected ReportBase()
        {
            SectionItems = new ArrayList();
            SummaryItems = new ArrayList();
        }

        #region Properties
        public virtual ArrayList GetSectionItems()
        {
            return SectionItems;
        }

        public virtual ArrayList GetSummaryItems()
        {
            return SummaryItems;
        }
        #endregion
    }
}
