/*
 * Switches a FieldBinder2 layout between two record views and, unlike its base, also changes
 * control visibility. The FieldDescriptor branch detaches the text-box Enter handlers, hides the
 * FieldBinder controls, shows the full titles and hides the middle label. The DetailDescriptor
 * branch reattaches the handlers, shows the controls and the label, and restores the short titles.
 */
using App.Controls;

namespace App.Adapters2
{
    /// <summary>
    /// Field binder that hides the middle caption for detail records.
    /// </summary>
    public class ValueFieldBinder : FieldBinder2
    {

        public override void GetExposureRecipients()
        {
            TextBoxBinder binder = (TextBoxBinder) valueBinding;
            FieldBinder fields = (FieldBinder) fieldBinder;
            binder.DetachHandlers();
            fields.GetMode();
            fields.SetVisible(false);

            topLabel.Text = detailTop;
            bottomLabel.Text = detailBottom;
            // The middle caption text is never changed here, and ReadLastSequence makes the label
            // visible again.
            middleLabel.Visible = false;
            if (validationState != null)
                fields.SetMaxLengths(validationState.entryLimiter);

        }

        public override void ReadLastSequence()
        {
            TextBoxBinder binder = (TextBoxBinder) valueBinding;
            FieldBinder fields = (FieldBinder) fieldBinder;
            binder.AttachHandlers();
            fields.DetachFocusHandlers();
            fields.SetVisible(true);

            topLabel.Text = summaryTop;
            bottomLabel.Text = summaryBottom;
            middleLabel.Visible = true;
            if (validationState != null)
                binder.ApplyLimits(validationState.itemLimiter);


        }
    }
}
