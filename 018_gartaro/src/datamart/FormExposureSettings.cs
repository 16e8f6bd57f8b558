using System.Windows.Forms;

namespace gartaro.datamart
{
    /// <summary>
    /// Диалог начала экспозиции объектов КМ: круг получателей (через UCExposureRecipients) и выбор,
    /// передавать выбранные объекты или все объекты списка.
    /// </summary>
    public class FormExposureSettings : Form
    {
        private readonly Label labelProcedure = new Label { Dock = DockStyle.Top, Height = 24 };
        private readonly RadioButton radioSelected = new RadioButton { Dock = DockStyle.Top, Checked = true };
        private readonly RadioButton radioAll = new RadioButton { Dock = DockStyle.Top, Text = "Все объекты" };
        private readonly UCExposureRecipients ucExposureRecipients = new UCExposureRecipients { Dock = DockStyle.Fill };
        private int countOfSelectedObjects;

        public FormExposureSettings()
        {
            var okButton = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
            var cancelButton = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
            var buttons = new Panel { Dock = DockStyle.Bottom, Height = 28 };
            buttons.Controls.Add(okButton);
            buttons.Controls.Add(cancelButton);
            Controls.Add(ucExposureRecipients);
            Controls.Add(radioAll);
            Controls.Add(radioSelected);
            Controls.Add(labelProcedure);
            Controls.Add(buttons);
            AcceptButton = okButton;
            CancelButton = cancelButton;
            ClientSize = new System.Drawing.Size(480, 200);
            StartPosition = FormStartPosition.CenterParent;
            ShowIcon = false;
            ShowInTaskbar = false;
            CountOfSelectedObjects = 0;
        }

        /// <summary>
        /// Настройки страницы получателей: список профессиональных организаторов торгов.
        /// </summary>
        public Exposure_settings Settings
        {
            get { return ucExposureRecipients.Settings; }
            set { ucExposureRecipients.Settings = value; }
        }

        public string ProcedureName
        {
            get { return labelProcedure.Text; }
            set { labelProcedure.Text = value; }
        }

        public int CountOfSelectedObjects
        {
            get { return countOfSelectedObjects; }
            set
            {
                countOfSelectedObjects = value;
                radioSelected.Text = "Выбранные объекты: " + value;
            }
        }

        /// <summary>
        /// True, когда передаются все объекты списка, а не только выбранные.
        /// </summary>
        public bool IsSelectedAllObjects
        {
            get { return radioAll.Checked; }
        }

        /// <summary>
        /// Записывает выбранный круг получателей в er.
        /// </summary>
        public void DataSave(ExposureRecipients er)
        {
            ucExposureRecipients.DataSave(er);
        }
    }
}
