/*
 * Hosts a LabeledFieldPanel and a LabelPanel in the same bounds and hands both to a ViewSwitcher.
 * Every data-exchange member forwards its call to that switcher. The constructor replaces the
 * designer's side-by-side layout with the overlapping one.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    public class SplitRecordView : UserControl, IActionHandler
    {
        #region fMemberVariables
        private LabeledFieldPanel fieldPanel;
        private LabelPanel labelPanel;
        
        private Container components;

        /// <summary>
        /// Created with the control; the constructor's call to Init gives it both panels before any
        /// forwarding method can run.
        /// </summary>
        private ViewSwitcher switcher = new ViewSwitcher();

        #endregion

        public SplitRecordView()
        {
            this.InitializeComponent();
             
            // Resize
            System.Drawing.Size originalSize = this.fieldPanel.Size;

            // Anchors are cleared while the bounds change and set on all four sides afterwards, so
            // both panels then stretch with the control starting from their new bounds.
            this.fieldPanel.Anchor = AnchorStyles.None;
            this.labelPanel.Anchor = AnchorStyles.None;

            this.fieldPanel.Location = new System.Drawing.Point(0, 0);
            this.labelPanel.Location = new System.Drawing.Point(0, 0);

            // Doubling the width gives 216 by 76, the control's own designer size, so each panel
            // fills the control.
            System.Drawing.Size doubledSize = new System.Drawing.Size(originalSize.Width * 2, originalSize.Height);
            this.fieldPanel.Size = doubledSize;
            this.labelPanel.Size = doubledSize;

            AnchorStyles anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.fieldPanel.Anchor = anchor;
            this.labelPanel.Anchor = anchor;
        
            this.switcher.Init(this.fieldPanel, this.labelPanel);


        }
        #region - - - Component-Designer generated Code - - -
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.fieldPanel = new LabeledFieldPanel();
            this.labelPanel = new LabelPanel();
            this.SuspendLayout();

            this.fieldPanel.AutoScroll = true;
            this.fieldPanel.AutoScrollMinSize = new System.Drawing.Size(212, 52);
            this.fieldPanel.SetVisible(true);
            this.fieldPanel.Location = new System.Drawing.Point(0, 0);
            this.fieldPanel.Name = StringTable.dPe();
            this.fieldPanel.Size = new System.Drawing.Size(108, 76);
            this.fieldPanel.TabIndex = 0;

            this.labelPanel.Location = new System.Drawing.Point(109, 0);
            this.labelPanel.Name = StringTable.dPF();
            this.labelPanel.Size = new System.Drawing.Size(108, 76);
            this.labelPanel.TabIndex = 1;

            this.Controls.Add(this.labelPanel);
            this.Controls.Add(this.fieldPanel);
            this.Name = StringTable.dPf();
            this.Size = new System.Drawing.Size(216, 76);
            this.ResumeLayout(false);
        }
        #endregion

        #region - - - Data Exchange - - -

        public void LoadRecord(IReportable2 record)
        {
            // Each data-exchange member passes its argument to the switcher and adds no logic of
            // its own.
            this.switcher.A(record);
        }

        public void SetRecordType(Type t)
        {
            this.switcher.A(t);
        }

        public void Handle()
        {
            this.switcher.GetExposureRecipients();
        }

        public void Commit()
        {
            this.switcher.ReadLastSequence();
        }

        public void SaveRecord(IReportable2 record)
        {
            this.switcher.a(record);
        }
        /// <summary> 
        /// read only Flag
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void SetReadOnly(bool b)
        {
            this.switcher.A(b);
        }
        #endregion
    }
}
