/*
 * Shows a list of Efrsb_property_class items as link text and lets the user edit it in a modal
 * dialog. Data comes in through SetClassifications or the importing Export overload, is kept in a
 * private list, and goes out through CopyClassificationsTo. UpdateText re-renders the link after
 * each change.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using gartaro.datamart;
using App.Bridge;
using App.Resources;

namespace App.Browser
{
    public class ClassificationView : UserControl, IPropertyExporter
    {
        private String defaultText;
        private IContainer components;
        private LinkLabel selectionLink;

        /// <summary>
        /// The list instance is never replaced; loading and the dialog both refill it in place.
        /// </summary>
        private List<Efrsb_property_class> classifications = new List<Efrsb_property_class>();

        public ClassificationView()
        {
            InitializeComponent();
            // Captured after InitializeComponent, so it holds the designer text that UpdateText
            // restores when the list is empty.
            defaultText = selectionLink.Text;
        }

        public void SetClassifications(IList<Efrsb_property_class> source)
        {
            classifications.Clear();
            foreach (Efrsb_property_class item in source)
                classifications.Add(item.A());
            UpdateText();
        }

        public void CopyClassificationsTo(List<Efrsb_property_class> target)
        {
            target.Clear();
            foreach (Efrsb_property_class item in classifications)
                target.Add(item.A());
        }

        /// <summary>
        /// Through the interface, a caller passing a List&lt;Efrsb_property_class&gt; binds to the
        /// other overload and receives a copy instead of loading one.
        /// </summary>
        void IPropertyExporter.Export(IList<Efrsb_property_class> source)
        {
            SetClassifications(source);
        }

        void IPropertyExporter.Export(List<Efrsb_property_class> target)
        {
            CopyClassificationsTo(target);
        }

        private void UpdateText()
        {
            if (classifications == null || classifications.Count == 0)
            {
                selectionLink.Text = defaultText;
                return;
            }
            StringBuilder text = new StringBuilder();
            foreach (Efrsb_property_class item in classifications)
            {
                text.Append(StringTable.dtA());
                text.Append(item.name);
                text.AppendLine(StringTable.aeE());
            }
            selectionLink.Text = text.ToString();
        }

        private void OnResize(object sender, EventArgs e)
        {
            System.Drawing.Size size = Size;
            // A MaximumSize height of 0 leaves height unlimited; the width is the control width
            // less 30, so a width of 449 gives 419.
            selectionLink.MaximumSize = new System.Drawing.Size(size.Width - 30, 0);
        }

        private void OnLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (App.Clients.ItemsBrowserForm form = new App.Clients.ItemsBrowserForm())
            {
                form.SetItems(classifications);
                DialogResult result = form.ShowDialog(this);
                // Only an OK result writes the dialog's items back; cancelling leaves the list as
                // it was.
                if (DialogResult.OK == result)
                {
                    form.CopyItemsTo(classifications);
                    UpdateText();
                }
            }
        }

        protected override void Dispose(Boolean disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.selectionLink = new System.Windows.Forms.LinkLabel();
            this.SuspendLayout();
            // 
            // selectionLink
            // 
            this.selectionLink.AutoEllipsis = true;
            this.selectionLink.AutoSize = true;
            this.selectionLink.Location = new System.Drawing.Point(0, 0);
            this.selectionLink.MaximumSize = new System.Drawing.Size(150, 0);
            this.selectionLink.Name = StringTable.dta();
            this.selectionLink.Size = new System.Drawing.Size(144, 30);
            this.selectionLink.TabIndex = 0;
            this.selectionLink.TabStop = true;
            this.selectionLink.Text = StringTable.dtB();
            this.selectionLink.UseCompatibleTextRendering = true;
            this.selectionLink.LinkClicked += new LinkLabelLinkClickedEventHandler(this.OnLinkClicked);
            // 
            // ClassificationView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.selectionLink);
            this.Name = StringTable.dtb();
            this.Resize += new System.EventHandler(this.OnResize);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
