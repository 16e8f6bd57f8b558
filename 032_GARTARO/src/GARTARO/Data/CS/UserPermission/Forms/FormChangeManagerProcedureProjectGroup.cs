/*
 * Shows a dialog that lets the user move a procedure into another project group. The caller passes
 * in the candidate groups and the titles of the current group and procedure. On Load, the groups
 * are bound to the combo box, the titles go into the labels, and the form is rescaled for the
 * screen DPI. Assign sets DialogResult to OK and exposes the chosen group through NewProjectGroup,
 * while Close sets Cancel.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using OBVEVO.Analytics;
using GARTARO.Domain;
using System.Windows.Forms;

namespace GARTARO.Data.CS.UserPermission.Forms
{
    public partial class FormChangeManagerProcedureProjectGroup : Form
    {
        private readonly IList<ProjectGroup> _availableProjectGroups;
        private readonly User _user;
        private readonly string _pgrTitle;
        private readonly string _manProcTitle;
        /// <summary>
        /// Stays null until Assign picks a group from the list. Callers should read NewProjectGroup
        /// only after an OK result.
        /// </summary>
        private ProjectGroup _pgr;

        public ProjectGroup NewProjectGroup
        {
            get { return _pgr; }
            set { _pgr = value; }
        }
        public FormChangeManagerProcedureProjectGroup()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor so the controls exist first. The stored fields
        /// are read later, in the Load handler.
        /// </summary>
        public FormChangeManagerProcedureProjectGroup(User user, IList<ProjectGroup> availableProjectGroups, string pgrTitle, string manProcTitle):this()
        {
            _user = user;
            _availableProjectGroups = availableProjectGroups;
            _pgrTitle = pgrTitle;
            _manProcTitle = manProcTitle;
        }

        private void btnAssignManagerProcedure_Click(object sender, EventArgs e)
        {
            if (cbAvailableProjectGroups.SelectedValue == null)
            {
                return;
            }
            DialogResult = DialogResult.OK;
            // SelectedValue is cast to int, so group Ids must be ints and a group must be
            // selected; with no selection the dialog stays open.
            NewProjectGroup = _availableProjectGroups.FirstOrDefault(pg => pg.Id == (int)cbAvailableProjectGroups.SelectedValue);
            GoogleAnalytics.Instance().SendAction("Рабочие группы","Изменение рабочей группы","Перенос процедуры в рабочую группу");
            Close();
        }

        private void btnCloseForm_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void FormChangeManagerProcedureProjectGroup_Load(object sender, EventArgs e)
        {
            FillInFields();
            DisplayProperlyOnThisMonitorResolution();
        }

        /// <summary>
        /// Scales the whole form by horizontal DPI divided by 96. At 120 DPI the factor is 1.25 and
        /// every control grows by a quarter; at 96 DPI the method returns at once. Font-based
        /// autoscaling is switched off first, so only this factor is applied.
        /// </summary>
        private void DisplayProperlyOnThisMonitorResolution()
        {
            float fontSize = 1;
            float DrawingWidth = 96;
            using (Graphics graphics = this.CreateGraphics())
            {
                fontSize = graphics.DpiX / DrawingWidth;
            }

            if (fontSize == 1)
            {
                return;
            }

            this.AutoScaleMode = AutoScaleMode.None;
            this.Scale(new SizeF(fontSize, fontSize));
        }

        private void FillInFields()
        {
            // With DisplayMember Title and ValueMember Id, SelectedValue is the chosen group's Id,
            // which the Assign handler matches against this same list.
            cbAvailableProjectGroups.Items.Clear();
            cbAvailableProjectGroups.DataSource = _availableProjectGroups;
            cbAvailableProjectGroups.DisplayMember = "Title";
            cbAvailableProjectGroups.ValueMember = "Id";

            lblCurrentProjectGroup.Text = _pgrTitle;
            lblCurrentManProcTitle.Text = _manProcTitle;
        }
    }
}
