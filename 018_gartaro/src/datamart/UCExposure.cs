/*
 * Edits an object's exposure tab: a property category, a work stage, a class set and a recipient
 * set. DataLoad and DataSave move one data record in and out of the control. The category and
 * stage are stored as combo text, and the classes and recipients are delegated to the two child
 * editors. StateChanged tells listeners whenever the stage selection changes. The combos are
 * filled once in the constructor, before any load.
 */
using gartaro.valvinia;
using System;
using System.Windows.Forms;

namespace gartaro.datamart
{
	public partial class UCExposure : UserControl
		, IВкладка_экспозиция_объекта_КМ
	{
        /// <summary>
        /// Unlike the other child controls, this one is public.
        /// </summary>
        public UCExposureRecipients ucExposureRecipients;

        public event Action<string> StateChanged;

        public UCExposure()
		{
			InitializeComponent();

            // The added anchors make the child editors and combos stretch with the control when it
            // is resized.
            ucExposureRecipients.BorderStyle = BorderStyle.None;
            ucExposureRecipients.Anchor |= AnchorStyles.Right;

            ucEfrsbClasses.Anchor |= AnchorStyles.Bottom | AnchorStyles.Right ;
            comboBoxCategory.Anchor |= AnchorStyles.Right;
            comboBoxState.Anchor |= AnchorStyles.Right;

            Категория_ОбъектаКМ_для_экспозиции.FillComboBox(comboBoxCategory);
            Стадия_экспозиции_ОбъектаКМ.FillComboBox(comboBoxState);
        }

        public void DataLoad(Данные_вкладки_экспозиция_объекта_КМ r)
        {
            comboBoxCategory.SelectedItem = r.Категория;
            // A changed stage selection raises SelectedIndexChanged, so StateChanged can fire
            // during a load.
            comboBoxState.SelectedItem = r.Стадия;
            ucEfrsbClasses.DataLoad(r.КлассификацияЕФРСБ);
            ucExposureRecipients.DataLoad(r.Круг_лиц_с_доступом);
        }

        public void DataSave(Данные_вкладки_экспозиция_объекта_КМ w)
        {
            // When nothing is selected, null is stored.
            w.Категория = comboBoxCategory.SelectedItem == null ? null : comboBoxCategory.SelectedItem.ToString();
            w.Стадия = comboBoxState.SelectedItem == null ? null : comboBoxState.SelectedItem.ToString();
            ucEfrsbClasses.DataSave(w.КлассификацияЕФРСБ);
            ucExposureRecipients.DataSave(w.Круг_лиц_с_доступом);
        }

        void comboBoxState_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (null != StateChanged)
            {
                // When the stage has no selection, listeners get an empty string, not null.
                string сomboboxState = string.Empty;
                if (comboBoxState.SelectedIndex != -1)
                {
                    int i = comboBoxState.SelectedIndex;
                    сomboboxState = comboBoxState.Items[i].ToString();
                }
                StateChanged(сomboboxState);
            }
        }
    }
}
