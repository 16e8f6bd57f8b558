using GARTARO.Data.CS.Debtor.Model;
using OBVEVO.Domain.Debtor;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.Debtor.Forms
{
    /// <summary>
    /// The debtor's incomes, as the physical-person page of the debtor form hands them over: a list
    /// that can be edited in place, and a new income entered in the income form
    /// (FormDebtorIncomeProps). OK hands the list back through GetFormData.
    /// </summary>
    public class PhysicIncomeWindow : Form
    {
        private readonly BindingList<PhysicIncomes> _incomes;
        private readonly string _licenseId;
        private readonly DateTime _maxSupportDate;
        private readonly DataGridView _grid;

        /// <summary>Raised after an income was added in the income form.</summary>
        public event Action AddedIncome;

        /// <summary>Raised after incomes were imported into the list.</summary>
        public event Action ImportIncome;

        public PhysicIncomeWindow(Guid debtorId, List<PhysicIncomes> incomes, string licenseId, bool readOnlyMode, DateTime maxSupportDate)
        {
            _incomes = new BindingList<PhysicIncomes>((incomes ?? new List<PhysicIncomes>()).ToList());
            _licenseId = licenseId;
            _maxSupportDate = maxSupportDate;

            Text = "Доходы должника";
            ClientSize = new System.Drawing.Size(760, 360);
            MinimizeBox = false;
            MaximizeBox = false;
            ShowInTaskbar = false;

            _grid = new DataGridView
            {
                Dock = DockStyle.Fill,
                DataSource = _incomes,
                ReadOnly = readOnlyMode,
                AllowUserToAddRows = false,
                AllowUserToDeleteRows = !readOnlyMode,
                AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            };

            var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };
            var cancel = new Button { Text = "Отмена", DialogResult = DialogResult.Cancel };
            var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = !readOnlyMode };
            var add = new Button { Text = "Добавить", Enabled = !readOnlyMode };
            add.Click += (s, e) => AddIncome();
            buttons.Controls.AddRange(new Control[] { cancel, ok, add });

            Controls.Add(_grid);
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The incomes as the list shows them now.</summary>
        public List<PhysicIncomes> GetFormData()
        {
            _grid.EndEdit();
            return _incomes.ToList();
        }

        private void AddIncome()
        {
            PhysicIncomes added = null;
            using (var form = new FormDebtorIncomeProps(null, info => added = ToPhysicIncome(info), _licenseId, _maxSupportDate))
            {
                form.ShowDialog(this);
            }
            if (added == null)
                return;
            _incomes.Add(added);
            AddedIncome?.Invoke();
        }

        private static PhysicIncomes ToPhysicIncome(IncomeInfo info)
        {
            return new PhysicIncomes
            {
                JobOwner = info.JobOwner,
                IncomeAll = info.IncomeAll,
                AverageIncome = info.AverageIncome,
                StartMonth = info.StartMonth,
                EndMonth = info.EndMonth,
                Year = info.Year,
                InfoSource = info.InfoSource,
                IncomeSource = info.IncomeSource
            };
        }
    }
}
