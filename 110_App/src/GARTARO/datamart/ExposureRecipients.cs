using System.Collections.Generic;

namespace gartaro.datamart
{
    /// <summary>
    /// Who may see an item: everyone, selected professionals, or nobody.
    /// </summary>
    public class ExposureRecipients
    {
        public bool Transmit;

        public bool ToAll;
        public bool ToSelectedPro;
        public List<ExposureRecipientPro> SelectedPro = new List<ExposureRecipientPro>();

        /// <summary>
        /// Deep-copies the recipients into the existing target, so target keeps its own list
        /// instance. Passing the same object as source and target would clear the list before it is
        /// copied.
        /// </summary>
        public static void CopyFromTo(ExposureRecipients source, ExposureRecipients target)
        {
            target.Transmit = source.Transmit;
            target.ToAll = source.ToAll;
            target.ToSelectedPro = source.ToSelectedPro;
            target.SelectedPro.Clear();
            foreach (ExposureRecipientPro pro in source.SelectedPro)
            {
                target.SelectedPro.Add(pro.Clone());
            }
        }

        /// <summary>
        /// True when ToAll is off and either the selected-pro option is off or its list is empty.
        /// Example: ToSelectedPro on with 0 entries still counts as no recipients.
        /// </summary>
        public bool HasNoRecipients()
        {
            return !ToAll && (!ToSelectedPro || SelectedPro.Count == 0);
        }
    }
}
