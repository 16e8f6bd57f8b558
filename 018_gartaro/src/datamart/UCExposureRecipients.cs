/*
 * Shows who may see an object's information as a clickable link and opens an exposure settings
 * dialog to edit it. The control holds its own ExposureRecipients. DataLoad copies the caller's
 * object into it and DataSave copies it back, both through ExposureRecipients.CopyFromTo. Each
 * load, save or accepted dialog ends with RecreateText. Settings is handed to the dialog each time
 * it opens.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace gartaro.datamart
{
    public partial class UCExposureRecipients : UserControl
        , IExposureRecipients_editor
    {
        public Exposure_settings Settings = new Exposure_settings();


        ExposureRecipients er = new ExposureRecipients();


        public UCExposureRecipients()
        {
            InitializeComponent();
            // Trimmed designer text, shown whenever there are no recipients.
            normal_text = linkLabelRecipients.Text.Trim();
        }


        public void DataLoad(ExposureRecipients er)
        {
            ExposureRecipients.CopyFromTo(er, this.er);
            RecreateText();
        }


        public void DataSave(ExposureRecipients er)
        {
            ExposureRecipients.CopyFromTo(this.er, er);
            RecreateText();
        }


        string normal_text;


        private void RecreateText()
        {
            if (er.HasNoRecipients())
            {
                linkLabelRecipients.Text = normal_text;
            }
            else
            {
                // The parts are joined with ", "; ToAll plus one selected expert named N gives
                // "все заинтересованные лица, N".
                List<string> txts = new List<string>();
                if (er.ToAll)
                {
                    txts.Add("все заинтересованные лица");
                }
                if (er.ToSelectedPro)
                {
                    foreach (ExposureRecipientPro pro in er.SelectedPro)
                    {
                        txts.Add(pro.name);
                    }
                }
                // When neither flag adds a name, the result is an empty string, and the LinkArea
                // step below is skipped.
                linkLabelRecipients.Text = String.Join(", ", txts.ToArray());
            }

            if (!string.IsNullOrEmpty(linkLabelRecipients.Text))
            {
                // Marks the whole current text as the link, so text of any length stays fully
                // clickable.
                linkLabelRecipients.LinkArea = new LinkArea(0, linkLabelRecipients.Text.Length);
            }
        }


        private void linkLabelMounthAndTime_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (App.Browser.ExposureSettingsForm form = new App.Browser.ExposureSettingsForm())
            {
                form.settings = Settings;
                form.LoadRecipients(er);
                DialogResult dlgResult = form.ShowDialog(this);
                if (DialogResult.OK == dlgResult)
                {
                    // The recipients change only when the dialog returns OK.
                    form.SaveRecipients(er);
                    RecreateText();
                }
            }
        }

        void resized(object sender, EventArgs e)
        {
            Size sz = Size;
            // Keeps the label 30 pixels narrower and 2 pixels shorter than the control so the text
            // wraps within it.
            linkLabelRecipients.MaximumSize = new Size(sz.Width - 30, sz.Height - 2);
        }


    }
}
