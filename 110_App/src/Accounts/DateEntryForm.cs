/*
 * A modal date-and-time dialog. Both masked text boxes call ValidateInputs on every text change,
 * and OK is enabled only while the validator's IsEmpty returns true. On OK, the two texts are
 * joined with a string-table separator and parsed into SelectedDate. Then
 * ControlPersonCache.A().ProcessById runs for recordId with DocumentCode.DA; Cancel makes the same
 * call with DocumentCode.Da.
 */
using System;
using System.Windows.Forms;
using System.Globalization;
using App.Calendar2;
using App.Data4;
using App.Grid;
using App.Resources;

namespace Accounts {
    public partial class DateEntryForm : Form {
        public DateEntryForm(DateTime minDate, Guid recordId){
            InitializeComponent();

            this.minDate = minDate;
            this.recordId = recordId;
        }

        public void OnOkClicked( object sender, EventArgs e ) {
            // Set before the check, so the dialog's result is OK whether or not the branch below
            // runs.
            DialogResult = DialogResult.OK;

            if ((dateTextBox.Text != StringTable.CachedString997()) && 
				(timeTextBox.Text != StringTable.CachedString997())) {

                // Convert.ToDateTime throws FormatException when the joined text does not parse
                // under that culture.
                SelectedDate = Convert.ToDateTime(
					dateTextBox.Text + StringTable.d() + timeTextBox.Text, 
					CultureInfo.CreateSpecificCulture(StringTable.cEb())
				);
				ControlPersonCache.A().ProcessById(
					DbConnectionManager.Connection,
					recordId, 
					DocumentCode.DA, 
					null
				);
            }
        }

         void ValidateInputs() {

            FormValidator validator = new FormValidator(toolTip);
            validator.Activate();

            validator.CheckFilled(dateTextBox, true);

            validator.CheckTime(timeTextBox);
            validator.MarkValid(timeTextBox);

            if (HasInput(timeTextBox)) {
                validator.CheckTime(timeTextBox);
            }

            if (FormValidator.IsFilledDate(dateTextBox, true)) {
                // minDate comes from the constructor and is the lower bound for the entered date.
                validator.CheckDateNotBefore(dateTextBox, this.minDate, StringTable.ao());
            }

            okButton.Enabled = validator.IsEmpty();
        }

        /// <summary>
        /// LastAssignedPosition is -1 while no editable position holds a character, so a box
        /// showing only mask prompts counts as empty.
        /// </summary>
        bool HasInput( MaskedTextBox textBox ) { return textBox.MaskedTextProvider.LastAssignedPosition >= 0; }

        void OnInputChanged( object sender, EventArgs e ) {
            ValidateInputs();
        }

        void OnCancelClicked( object sender, EventArgs e ) {
            ControlPersonCache.A().ProcessById(	
				DbConnectionManager.Connection, 
				recordId, 
				DocumentCode.Da, 
				null
			);
        }

        protected override void Dispose( bool disposing ) {
            if ((disposing ) && (this.components != null)) 
                this.components.Dispose();
            
            base.Dispose(disposing);
        }
    }
}
