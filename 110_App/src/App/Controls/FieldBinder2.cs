/*
 * Keeps three caption labels and three text boxes in step with the record type routed through
 * Binder. Setup builds a TextBoxBinder and a FieldBinder over the same text boxes and stores them
 * as the inherited valueBinding and fieldBinder. It also records each label with a full title and
 * a short title. When Binder.RouteByType sees a FieldDescriptor, GetExposureRecipients shows the
 * full titles and applies entry limits; for a DetailDescriptor, ReadLastSequence shows the short
 * titles and applies item limits. Setup must run before either switch and before ApplyValidation,
 * since both cast and use the stored binders and labels.
 */
using System.Windows.Forms;
using App.Forms3;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Binds three labels and three text boxes and switches the label captions between full and short titles.
    /// </summary>
    public class FieldBinder2 : App.Lists.Binder
    {
        protected Label topLabel;
        protected Label bottomLabel;
        protected Label middleLabel;
        /// <summary>
        /// Full titles, written to the labels by GetExposureRecipients.
        /// </summary>
        protected string detailTop;
        protected string detailBottom;
        protected string detailMiddle;
        /// <summary>
        /// Short titles, written to the labels by ReadLastSequence.
        /// </summary>
        protected string summaryTop;
        protected string summaryBottom;
        protected string summaryMiddle;
        /// <summary>
        /// Null until ApplyValidation runs, and while it is null the switches leave the MaxLength
        /// values unchanged.
        /// </summary>
        protected LimitApplier validationState;

        public FieldBinder2()
        {
        }

        public FieldBinder2(Label TbL,
            string TbLtitle, 
            string TbLshorttitle, 
            TextBox TbFile, 
            Label TbFYr, 
            string TbFYrtitle, 
            string TbFYrshorttitle, 
            TextBox TbFsYR, 
            Label TbEtxt, 
            string TbEtxttitle,
            string TbEtxtshorttitle, 
            TextBox TbEtxtbox)
        {

            Setup(TbL,TbLtitle,TbLshorttitle,
                TbFile,TbFYr,TbFYrtitle,TbFYrshorttitle,
                TbFsYR,TbEtxt,TbEtxttitle,TbEtxtshorttitle,TbEtxtbox);
        }
		
        public FieldBinder2(Label TbL, 
            TextBox TbFile, 
            Label TbFYr, 
            TextBox TbFsYR, 
            Label TbEtxt, 
            TextBox TbEtxtbox)
        {
            Setup(TbL,TbFile,TbFYr,TbFsYR,TbEtxt,TbEtxtbox);

        }

        public void Setup(Label TbL, 
                    TextBox TbFile, 
                    Label TbFYr, 
                    TextBox TbFsYR, 
                    Label TbEtxt, 
                    TextBox TbEtxtbox)
        {
            // Supplies the default captions from StringTable, each with its short form: Research
            // for the top label, Year for the bottom label and Result for the middle label.
            Setup(TbL, StringTable.Research(), StringTable.ShortResearch(),
            TbFile, TbFYr, StringTable.Year(), StringTable.ShortYear(),
            TbFsYR, TbEtxt, StringTable.Result(), StringTable.ShortResult(),
            TbEtxtbox);            

        }


        public void Setup(Label TbL,
            string TbLtitle,
            string TbLshorttitle,
            TextBox TbFile,
            Label TbFYr,
            string TbFYrtitle,
            string TbFYrshorttitle,
            TextBox TbFsYR,
            Label TbEtxt,
            string TbEtxttitle,
            string TbEtxtshorttitle,
            TextBox TbEtxtbox)
        {
            // Argument order matters because TextBoxBinder.Setup reassigns its parameters
            // crosswise. As a result Email ends up in TbFsYR, Phone in TbEtxtbox and Fax in
            // TbFile.
            TextBoxBinder binder = new TextBoxBinder(TbFsYR, TbEtxtbox, TbFile);
            // The TextBoxBinder constructor attaches its Enter handlers, and they are removed here
            // at once. The boxes therefore start without them until ReadLastSequence reattaches
            // them.
            binder.DetachHandlers();

            FieldBinder fields = new FieldBinder(TbFile, TbFsYR, TbEtxtbox);
            fields.DetachFocusHandlers();

            valueBinding = binder;
            fieldBinder = fields;

            detailBottom = TbFYrtitle ;
            detailTop = TbLtitle;
            detailMiddle = TbEtxttitle;
            topLabel = TbL;
            bottomLabel = TbFYr;
            middleLabel = TbEtxt ;

            summaryBottom = TbFYrshorttitle;
            summaryTop = TbLshorttitle;
            summaryMiddle = TbEtxtshorttitle;

        }
		
        public override void GetExposureRecipients()
        {
            TextBoxBinder binder = (TextBoxBinder) valueBinding;
            FieldBinder fields = (FieldBinder) fieldBinder;
            binder.DetachHandlers();
            fields.GetMode();

            topLabel.Text  = detailTop;
            bottomLabel.Text  = detailBottom ;
            middleLabel.Text  = detailMiddle;
            if (validationState != null)
                fields.SetMaxLengths(validationState.entryLimiter);

        }

        public override void ReadLastSequence()
        {
            TextBoxBinder binder = (TextBoxBinder) valueBinding;
            FieldBinder fields = (FieldBinder) fieldBinder;
            binder.AttachHandlers();
            fields.DetachFocusHandlers();

            topLabel.Text  = summaryTop;
            bottomLabel.Text  = summaryBottom ;
            middleLabel.Text  = summaryMiddle;

            if (validationState != null)
                binder.ApplyLimits(validationState.itemLimiter);
        }
        /// <summary>
        /// Stores the limits and applies the item limits right away. limits must not be null, since
        /// itemLimiter is read without a check.
        /// </summary>
        public void ApplyValidation(LimitApplier limits)
        {
            validationState = limits;
            TextBoxBinder binder = (TextBoxBinder) valueBinding;
            binder.ApplyLimits(validationState.itemLimiter);

        }

        
    }
}
