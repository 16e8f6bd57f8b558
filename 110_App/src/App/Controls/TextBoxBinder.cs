/*
 * Moves the three contact values of a record between three text boxes and manages one Enter
 * handler per box. Setup must run first, either through the three-argument constructor or
 * explicitly after the empty one, and it attaches the handlers. Dispatch and Bind fill the boxes,
 * Push writes them back, and ApplyLimits sets their maximum lengths.
 */
using System;
using System.Windows.Forms;
using App.Adapters2;
using App.Binding;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Moves record values to and from three text boxes.
    /// </summary>
    public class TextBoxBinder : IUnitHandler
    {
        private TextBox textmessage;
        private TextBox textwhoid;
        private TextBox textishst;
        private EventHandler EventTextFocus1;
        private EventHandler EventTextFocus2;
        private EventHandler EventTextFocus3;

        public TextBoxBinder()
        {
        }

        public TextBoxBinder(TextBox m, TextBox whoid, TextBox ishst)
        {
            this.Setup(m, whoid, ishst);
        }

        /// <summary>
        /// Parameters are reassigned crosswise: the second box becomes textmessage (Phone), the
        /// third becomes textwhoid (Fax) and the first becomes textishst (Email). For example,
        /// TextBoxPanel passes middle, bottom, top, so Email shows in its middle box, Phone in the
        /// bottom one and Fax in the top one.
        /// </summary>
        public void Setup(TextBox m, TextBox whoid, TextBox ishst)
        {
            textmessage = whoid;
            textwhoid = ishst;
            textishst = m;
            EventTextFocus1 = new EventHandler(this.FocusWhoid);
            EventTextFocus2 = new EventHandler(this.FindIshstForm);
            EventTextFocus3 = new EventHandler(this.FocusMessage);

            this.AttachHandlers();
        }

        

        public void ApplyLimits(ItemLimiter aMax)
        {
            textmessage.MaxLength = aMax.labelLimit;
            textwhoid.MaxLength = aMax.summaryLimit;
            textishst.MaxLength = aMax.keyLimit;
        }

        /// <summary>
        /// Each call adds one more subscription and DetachHandlers removes one, so calls should
        /// stay paired.
        /// </summary>
        public void AttachHandlers()
        {
            textwhoid.Enter += EventTextFocus1;
            textishst.Enter += EventTextFocus2;
            textmessage.Enter += EventTextFocus3;
        }

        public void DetachHandlers()
        {
            textwhoid.Enter -= EventTextFocus1;
            textishst.Enter -= EventTextFocus2;
            textmessage.Enter -= EventTextFocus3;
        }


        public void Bind(DetailDescriptor writable)
        {
            textishst.Text = writable.Email;
            textmessage.Text = writable.Phone;
            textwhoid.Text = writable.Fax;
        }

        /// <summary>
        /// Branches on GetRecordType rather than on the object itself. A DetailDescriptor type
        /// fills all three boxes, while any other type is read as a FieldDescriptor and textmessage
        /// is cleared. The object must be an instance of the reported type, otherwise the as-cast
        /// yields null and the property read throws.
        /// </summary>
        public void Dispatch(IReportable2 readble)
        {
            if (typeof(DetailDescriptor).IsAssignableFrom(readble.GetRecordType()))
            {
                DetailDescriptor writeble = readble as DetailDescriptor;
                textishst.Text = writeble.Email;
                textmessage.Text = writeble.Phone;
                textwhoid.Text = writeble.Fax;
                return;
            }
           
            FieldDescriptor rd = readble as FieldDescriptor;
            textishst.Text = rd.Email;
            textwhoid.Text = rd.Fax;
            textmessage.Text = StringTable.Empty();

        }

        /// <summary>
        /// Writes through IContactDetails, so DetailDescriptor has to implement that interface or
        /// the cast throws.
        /// </summary>
        public void Push(DetailDescriptor writeble)
        {
            ((IContactDetails)writeble).Email = textishst.Text;
            ((IContactDetails)writeble).Phone = textmessage.Text;
            ((IContactDetails)writeble).Fax = textwhoid.Text;

        }

        public void SetReadOnly(bool value)
        {
            textishst.ReadOnly = value;
            textmessage.ReadOnly = value;
            textwhoid.ReadOnly = value;
        }

        private void FocusWhoid(object sender, EventArgs e)
        {
            textwhoid.Focus();        
        }
        
        /// <summary>
        /// Unlike the other two handlers, this one does not focus its box; it only calls FindForm.
        /// </summary>
        private void FindIshstForm(object sender, EventArgs e)
        {
            textishst.FindForm();
        }
        
        private void FocusMessage(object sender, EventArgs e)
        {
            textmessage.Focus();
        }
    }
}
