/*
 * Shows the chosen property classes as a clickable bullet list and lets the user edit them in an
 * item-browser dialog. The control keeps its own list. DataLoad clears it and fills it with Clone
 * of each caller item. DataSave clears the caller's list and refills it with Clone of each held
 * item. Every change to the held list is followed by RecreateText, which refreshes the label.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;


namespace gartaro.datamart
{
    public partial class UCEfrsbClasses : UserControl
        , IEfrsb_property_classes_editor
    {

        string normal_text;

        List<Efrsb_property_class> classes = new List<Efrsb_property_class>();


        public UCEfrsbClasses()
        {
            InitializeComponent();
            // Keeps the designer text as the placeholder for an empty list, so this must run after
            // InitializeComponent.
            normal_text = linkLabelClasses.Text;
        }


        public void DataLoad(IList<Efrsb_property_class> classes)
        {
            this.classes.Clear();
            foreach (Efrsb_property_class cl in classes)
            {
                this.classes.Add(cl.Clone());
            }
            RecreateText();
        }

        public void DataSave(List<Efrsb_property_class> classes)
        {
            // The target list is emptied first, so anything the caller had in it is replaced.
            classes.Clear();
            foreach (Efrsb_property_class cl in this.classes)
            {
                classes.Add(cl.Clone());
            }
        }


        private void RecreateText()
        {
            if (classes == null || classes.Count == 0)
            {
                linkLabelClasses.Text = normal_text;
            }
            else
            {
                // Each class becomes one line; classes named A and B give " • A;" and " • B;" on
                // separate lines.
                StringBuilder sb = new StringBuilder();
                foreach (Efrsb_property_class cl in classes)
                {
                    sb.Append(" • ");
                    sb.Append(cl.name);
                    sb.AppendLine(";");
                }
                linkLabelClasses.Text = sb.ToString();
            }
        }


        private void ucEfrsbClasses_Resize(object sender, System.EventArgs e)
        {
            System.Drawing.Size sz = Size;
            // Keeps the label 30 pixels narrower than the control so long text wraps inside it; a
            // height of 0 means no height limit.
            linkLabelClasses.MaximumSize = new System.Drawing.Size(sz.Width - 30, 0);
        }


        private void linkLabelClasses_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (App.Clients.ItemsBrowserForm form = new App.Clients.ItemsBrowserForm())
            {
                form.SetItems(classes);
                DialogResult dlgResult = form.ShowDialog(this);
                if (DialogResult.OK == dlgResult)
                {
                    // The list changes only when the dialog returns OK; Cancel leaves it
                    // untouched.
                    form.CopyItemsTo(classes);
                    RecreateText();
                }
            }
        }
    }
}
