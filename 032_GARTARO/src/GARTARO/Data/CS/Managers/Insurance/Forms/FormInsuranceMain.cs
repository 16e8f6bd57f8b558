using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using GARTARO.Data.CS.Managers.Insurance.Models;

namespace GARTARO.Data.CS.Managers.Insurance.Forms
{
    /// <summary>
    /// The manager's liability-insurance contracts. The window edits CommonInsurance.InsurancesList,
    /// read from the manager's insurance_json; a manager that has only the old single contract
    /// (ensurence_name, ensurence_number) gets it as the first entry. After OK the callers store
    /// CommonInsurance.GetJson() and blank the old columns. The fields are bound to the contract's
    /// Valid* properties, whose IDataErrorInfo checks mark wrong input.
    /// </summary>
    public class FormInsuranceMain : Form
    {
        private readonly BindingSource _source = new BindingSource();
        private readonly ListBox lstInsurances = new ListBox();
        private readonly ErrorProvider errorProvider = new ErrorProvider();

        public FormInsuranceMain(string insuranceJson, string ensurenceName, string ensurenceNumber)
        {
            CommonInsurance.SetListJson(string.IsNullOrEmpty(insuranceJson) ? "[]" : insuranceJson);
            if (CommonInsurance.InsurancesList.Count == 0 && !(string.IsNullOrEmpty(ensurenceName) && string.IsNullOrEmpty(ensurenceNumber)))
            {
                CommonInsurance.InsurancesList.Add(new DataInsurance { Name = ensurenceName, Number = ensurenceNumber });
            }

            Text = "Договоры страхования ответственности";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new Size(640, 300);

            _source.DataSource = CommonInsurance.InsurancesList;
            lstInsurances.SetBounds(10, 10, 330, 240);
            lstInsurances.DataSource = _source;
            Controls.Add(lstInsurances);

            AddField(0, "Страховая компания", "ValidName");
            AddField(1, "Номер договора", "ValidNumber");
            AddField(2, "Дата начала", "ValidStartDate");
            AddField(3, "Дата окончания", "ValidEndDate");
            errorProvider.DataSource = _source;

            AddButton("Добавить", 10, 260, (s, e) => AddInsurance());
            AddButton("Удалить", 110, 260, (s, e) => { if (_source.Current != null) _source.RemoveCurrent(); });
            var btnOk = AddButton("ОК", 440, 260, (s, e) => Accept());
            var btnCancel = AddButton("Отмена", 540, 260, null);
            btnCancel.DialogResult = DialogResult.Cancel;
            AcceptButton = btnOk;
            CancelButton = btnCancel;
        }

        /// <summary>Appends an empty contract and selects it.</summary>
        public DataInsurance AddInsurance()
        {
            var insurance = new DataInsurance();
            _source.Add(insurance);
            _source.Position = _source.Count - 1;
            return insurance;
        }

        private void AddField(int row, string caption, string property)
        {
            int top = 10 + row * 50;
            Controls.Add(new Label { Text = caption, Location = new Point(355, top), Size = new Size(270, 18) });
            var box = new TextBox { Location = new Point(355, top + 20), Size = new Size(250, 20) };
            box.DataBindings.Add("Text", _source, property, false, DataSourceUpdateMode.OnPropertyChanged);
            // The list shows each contract's text, which changes with the fields.
            box.Leave += (s, e) => _source.ResetCurrentItem();
            Controls.Add(box);
        }

        private Button AddButton(string text, int left, int top, EventHandler click)
        {
            var button = new Button { Text = text, Location = new Point(left, top), Size = new Size(90, 26) };
            if (click != null) button.Click += click;
            Controls.Add(button);
            return button;
        }

        /// <summary>OK closes the window only when every contract passes its checks.</summary>
        private void Accept()
        {
            Validate();
            foreach (DataInsurance insurance in CommonInsurance.InsurancesList.ToList())
            {
                RunChecks(insurance);
                if (!insurance.IsFormValid)
                {
                    _source.Position = CommonInsurance.InsurancesList.IndexOf(insurance);
                    return;
                }
            }
            DialogResult = DialogResult.OK;
        }

        /// <summary>Reading the IDataErrorInfo indexer sets the contract's Is*Valid flags.</summary>
        private static void RunChecks(DataInsurance insurance)
        {
            foreach (var column in new[] { "ValidName", "ValidNumber", "ValidStartDate", "ValidEndDate" })
            {
                var unused = insurance[column];
            }
        }
    }
}
