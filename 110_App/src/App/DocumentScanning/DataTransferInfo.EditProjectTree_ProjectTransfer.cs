/*
 * Holds the data for a dialog that picks a target project group: the groups bound to the combo
 * box, two label texts, and the group chosen on OK. The OK handler finds that group by matching
 * the combo's selected value against the group ids.
 */
namespace App.DocumentScanning {
    using System.Collections.Generic;
    using System.Windows.Forms;
    using GARTARO.Domain;

    public partial class ProjectGroupPickerForm : Form {
        private readonly IList<ProjectGroup> projectGroups;
        private readonly User user;
        private readonly string transferTargetText;
        private readonly string currentProjectGroupText;
        private ProjectGroup selectedProjectGroup;

        public ProjectGroupPickerForm() {
            this.InitializeComponent();
        }

        public ProjectGroupPickerForm(User user, IList<ProjectGroup> projectGroups, string transferTargetText, string currentProjectGroupText) {
            this.InitializeComponent();
            this.user = user;
            this.projectGroups = projectGroups;
            this.transferTargetText = transferTargetText;
            this.currentProjectGroupText = currentProjectGroupText;
        }

        /// <summary>
        /// Null until OK is clicked, and stays null if no group id matches the selected value.
        /// </summary>
        public ProjectGroup SelectedProjectGroup {
            get { return this.selectedProjectGroup; }
            set { this.selectedProjectGroup = value; }
        }
    }
}
