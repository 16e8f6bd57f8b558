/*
 * Binds three text boxes to the fields of a record. The load methods copy record values into the
 * boxes, SaveValues copies them back, and the read-only and visibility switches act on the boxes
 * directly. Bind must run before any other member, because every other method uses the stored
 * boxes, and the parameterless constructor leaves them null. Bind also subscribes the Enter
 * handlers through GetMode, and DetachFocusHandlers undoes that.
 */
using System;
using System.Windows.Forms;
using App.Forms3;
using App.Adapters2;
using App.Binding;
using App.Lists;

namespace App.Controls
{
    public class FieldBinder : IFormCommands
    {
        #region Member Variable
        /// <summary>
        /// Set only by Bind and null until then.
        /// </summary>
        private TextBox firstTextBox;
        private TextBox secondTextBox;
        private TextBox thirdTextBox;
        /// <summary>
        /// Kept as fields so that DetachFocusHandlers removes the same delegate instances that
        /// GetMode added.
        /// </summary>
        private EventHandler firstEnterHandler;
        private EventHandler secondEnterHandler;
        #endregion

        #region - - - Constructor - - -
        /// <summary>
        /// Ctor.
        /// </summary>
        public FieldBinder()
        {
        }

        public FieldBinder(TextBox first, TextBox second, TextBox third)
        {
            // Same as calling the parameterless constructor and then Bind.
            this.Bind(first, second, third);
        }

        #endregion

        #region - - - Initialise - - -
        public void Bind(TextBox first, TextBox second, TextBox third)
        {
            this.firstTextBox = first;
            this.secondTextBox = second;
            this.thirdTextBox = third;
            // The delegates are created before GetMode runs so that it has non-null handlers to
            // attach.
            this.firstEnterHandler = this.FirstTextBoxEnter;
            this.secondEnterHandler = this.SecondTextBoxEnter;

            this.GetMode();
        }

        public void SetMaxLengths(EntryLimiter limiter)
        {
            // The limiter's three limits go to the boxes in order: title to the first, value to
            // the second, note to the third. They replace any MaxLength set earlier.
            this.firstTextBox.MaxLength = limiter.titleLimit;
            this.secondTextBox.MaxLength = limiter.valueLimit;
            this.thirdTextBox.MaxLength = limiter.noteLimit;
        }
        #endregion

        #region - - - Cursor Control - - -
        public void GetMode()
        {
            // Each call adds one more subscription, so calling GetMode twice without
            // DetachFocusHandlers in between makes each handler run twice per Enter.
            this.firstTextBox.Enter += this.firstEnterHandler;
            this.secondTextBox.Enter += this.secondEnterHandler;
        }

        public void DetachFocusHandlers()
        {
            // Removes one subscription per box; the third box never gets one.
            this.firstTextBox.Enter -= this.firstEnterHandler;
            this.secondTextBox.Enter -= this.secondEnterHandler;
        }
        #endregion

        #region - - - Properties - - -
        /// <summary> 
        /// read only Flag
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void SetReadOnly(bool b)
        {
            this.firstTextBox.ReadOnly = b;
            this.secondTextBox.ReadOnly = b;
            this.thirdTextBox.ReadOnly = b;
        }

        void IFormCommands.SetEnabled(bool b)
        {
            // Passing true through the interface makes the boxes read-only, because the flag is
            // passed on as it is.
            this.SetReadOnly(b);
        }

        [System.Runtime.CompilerServices.SpecialName]
        public bool IsEnabled()
        {
            // Reports the third box's Visible flag, which is the one SetVisible sets; the first
            // two boxes are not consulted.
            return this.thirdTextBox.Visible;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetVisible(bool b)
        {
            // Only the third box is shown or hidden, and the first two keep their visibility.
            this.thirdTextBox.Visible = b;
        }
        #endregion

        #region - - - Load and Save - - -
        /// <summary>
        /// Set Text of Controls.
        /// </summary>
        public void LoadValues(IFieldItem item)
        {
            // Street, City and Postcode fill the boxes from top to bottom, and SaveValues writes
            // them back in the same order.
            this.firstTextBox.Text = item.Street;
            this.secondTextBox.Text = item.City;
            this.thirdTextBox.Text = item.Postcode;
        }

        /// <summary>
        /// Set Text of Controls.
        /// </summary>
        public void LoadRecord(IReportable2 record)
        {
            // The mapping is chosen from the type that record.GetErrorCount() returns. When that
            // type is IListItem or implements it, Fax, Email and Phone fill the boxes; otherwise
            // the record is read as an IFieldItem.
            if (typeof(IListItem).IsAssignableFrom(record.GetErrorCount()))
            {
                IListItem listItem = record as IListItem;
                this.firstTextBox.Text = listItem.Fax;
                this.secondTextBox.Text = listItem.Email;
                this.thirdTextBox.Text = listItem.Phone;
            }
            else
            {
                IFieldItem item = record as IFieldItem;
                this.firstTextBox.Text = item.Street;
                this.secondTextBox.Text = item.City;
                this.thirdTextBox.Text = item.Postcode;
            }
        }

        /// <summary>
        /// Get Text from Controls.
        /// </summary>
        public void SaveValues(IFieldItem item)
        {
            ((IAddressBook) item).Street = this.firstTextBox.Text;
            item.City = this.secondTextBox.Text;
            item.Postcode = this.thirdTextBox.Text;
        }
        #endregion

        #region - - - Event Handling - - -
        /// <summary>
        /// Attached by GetMode to the first box's Enter event.
        /// </summary>
        private void FirstTextBoxEnter(object sender, EventArgs e)
        {
            this.firstTextBox.Focus();
        }

        private void SecondTextBoxEnter(object sender, EventArgs e)
        {
            this.secondTextBox.Focus();
        }
        #endregion
    }
}
