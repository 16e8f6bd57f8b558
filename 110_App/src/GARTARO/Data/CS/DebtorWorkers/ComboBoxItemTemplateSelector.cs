/*
 * Chooses ComboBoxTemplate for items rendered inside a ComboBox's template and DefaultTemplate for
 * all other items. Both templates are set through plain properties, and either may be null, which
 * is then returned as is.
 */
using System.Windows;
using System.Windows.Controls;

namespace GARTARO.Data.CS.DebtorWorkers
{
    public class ComboBoxItemTemplateSelector : DataTemplateSelector
    {
        private DataTemplate _comboBoxTemplate;
        private DataTemplate _defaultTemplate;

        public DataTemplate ComboBoxTemplate
        {
            get { return _comboBoxTemplate; }
            set { _comboBoxTemplate = value; }
        }

        public DataTemplate DefaultTemplate
        {
            get { return _defaultTemplate; }
            set { _defaultTemplate = value; }
        }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            bool found = false;
            var elem = container as FrameworkElement;
            if (elem != null)
            {
                // A container that is not a FrameworkElement, or one whose TemplatedParent is null
                // or not a ComboBox, falls through to DefaultTemplate.
                var control = elem.TemplatedParent;
                if (control != null && control is ComboBox)
                {
                    found = true;
                }
            }
            if (found)
            {
                return ComboBoxTemplate;
            }
            return DefaultTemplate;
        }
    }
}
