/*
 * Chooses between two data templates for ComboBox items. When the container's templated parent is
 * the ComboBox itself, as for the selection box showing the current item, it returns
 * SelectedItemTemplate. For dropdown entries and any other container, including one that is not a
 * FrameworkElement, it returns ItemTemplate.
 */
using System.Windows;
using System.Windows.Controls;
using Newtonsoft.Json;
namespace GARTARO.Data.CS.DebtorWorkers
{
    public class ComboBoxItemTemplateSelector : DataTemplateSelector
    {
        #region Свойства
        public DataTemplate SelectedItemTemplate { get; set; }
        public DataTemplate ItemTemplate { get; set; }
        #endregion
 
        #region Переопределенные методы
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            var isSelectedBox = false;
            var FE = container as FrameworkElement;
            if (FE != null)
            {
                var templatedParent = FE.TemplatedParent;
                if (templatedParent != null && templatedParent is ComboBox)
                    isSelectedBox = true;
            }
 
            return isSelectedBox ? SelectedItemTemplate : ItemTemplate;
        }
        #endregion
    }
}
