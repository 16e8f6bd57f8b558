/*
 * A link label that opens the name declension dialog when clicked and keeps what the dialog
 * returns. A click builds a NameDeclensionClickEventArgs so that Click handlers can choose the
 * dialog title. OpenDeclensionForm then passes the stored data and gender flag to the dialog. Only
 * when the dialog returns OK does it take the edited data back, create an id if none exists yet,
 * and raise DeclensionSavedByForm.
 */
using GARTARO.NameDeclension.Forms.Forms;
using OBVEVO.Domain.Declension;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace OBVEVO.NameDeclension.Forms.Controls
{
    [Serializable]
    public class LinkNameDeclension : LinkLabel
    {
        private const String DEFAULT_FORM_TITLE = "Склонение ФИО гражданина";

        public Guid DeclensionId { get; set; } = Guid.Empty;

        private DeclensionFIOInfo _declensionInfo = new DeclensionFIOInfo();

        public Boolean IsWomen { get; set; } = false;
        
        public event Action DeclensionSavedByForm = null;

        public LinkNameDeclension()
        {
            this.Text = "Склонение ФИО";
        }

        /// <summary>
        /// Hidden from the designer and the property grid, so the designer does not write this
        /// object into generated code.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        public DeclensionFIOInfo DeclensionInfo { get => _declensionInfo ?? (_declensionInfo = new DeclensionFIOInfo()); set => _declensionInfo = value; }

        public void OpenDeclensionForm(String title = DEFAULT_FORM_TITLE)
        {
            FormNameDeclension formNameDeclension = new FormNameDeclension();
            formNameDeclension.Text = title;
            // The raw field is passed; if it is null, the form's getter supplies an empty
            // instance.
            formNameDeclension.DeclensionInfo = _declensionInfo;
            formNameDeclension.IsWomen = IsWomen;
            // The result is read inside the using block, before the form is disposed.
            using (formNameDeclension)
            {
                if (formNameDeclension.ShowDialog() == DialogResult.OK)
                {
                    this.DeclensionInfo = formNameDeclension.DeclensionInfo;
                    // An id is created only on the first successful save and is kept on later
                    // saves.
                    if (DeclensionId == Guid.Empty) DeclensionId = Guid.NewGuid();
                    if (DeclensionSavedByForm != null) DeclensionSavedByForm();
                }
            }
        }

        protected override void OnClick(EventArgs e)
        {
            // The incoming arguments are replaced so that Click handlers receive this type. A
            // handler that assigns FormTitle changes the dialog's caption; otherwise the default
            // title is used.
            e = new NameDeclensionClickEventArgs();
            base.OnClick(e);
            String title = DEFAULT_FORM_TITLE;
            if (e is NameDeclensionClickEventArgs) title = ((NameDeclensionClickEventArgs)e).FormTitle;
            this.OpenDeclensionForm(title);
        }
    }

    /// <summary>
    /// Carries the dialog title from Click handlers back to OnClick, starting from the same default
    /// as the link.
    /// </summary>
    public class NameDeclensionClickEventArgs : EventArgs
    {
        private const String DEFAULT_FORM_TITLE = "Склонение ФИО гражданина";

        public String FormTitle { get; set; } = DEFAULT_FORM_TITLE;
    }
}
