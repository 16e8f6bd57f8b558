/*
 * Binds three text boxes to a subject's name fields. It copies a legal person's name, short name
 * and name-to into the boxes, or a natural person's last, first and middle names, and on save
 * copies the box text back into a legal person. Init must run before any other member, because the
 * parameterless constructor leaves every box null and every member dereferences them. The class
 * also sets the boxes' read-only state, the third box's visibility and their maximum lengths, and
 * it attaches or detaches Enter handlers on the first two boxes.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class LegalNameControls : ILegalNameControls
    {
        System.Windows.Forms.TextBox txtName;
        System.Windows.Forms.TextBox txtShortName;
        System.Windows.Forms.TextBox txtNameTo;
        /// <summary>
        /// Init creates the handler delegates once and keeps them here, so FreeEvents detaches the
        /// same delegates that InitEvents attached.
        /// </summary>
        private EventHandler OnNameEnter;
        private EventHandler OnShortNameEnter;

        public LegalNameControls()
        { }

        public LegalNameControls(TextBox txtName, TextBox txtShortName, TextBox txtNameTo)
        {
            Init(txtName, txtShortName, txtNameTo);
        }

        public void Init(TextBox txtName, TextBox txtShortName, TextBox txtNameTo)
        {
            this.txtName = txtName;
            this.txtShortName = txtShortName;
            this.txtNameTo = txtNameTo;
            OnNameEnter = new EventHandler(this.txtName_Enter);
            OnShortNameEnter = new EventHandler(this.txtShortName_Enter);
            InitEvents();
        }

        /// <summary>
        /// Copies each limit from the checker onto its box, replacing whatever MaxLength the boxes
        /// were given before.
        /// </summary>
        public void InitMaxLengthForControlsByChecker(
                                LegalPersonLengthFieldsChecker c)
        {
            txtName.MaxLength = c.MaxLength_Name;
            txtShortName.MaxLength = c.MaxLength_ShortName;
            txtNameTo.MaxLength = c.MaxLength_NameTo;
        }
        /// <summary>
        /// Init already calls this. Each further call without FreeEvents in between adds another
        /// subscription to the same boxes.
        /// </summary>
        public void InitEvents()
        {
            txtName.Enter += OnNameEnter;
            txtShortName.Enter += OnShortNameEnter;
        }

        public void FreeEvents()
        {
            txtName.Enter -= OnNameEnter;
            txtShortName.Enter -= OnShortNameEnter;
        }

        #region ILegalNameControls Members

        public bool ReadOnly
        {
            set
            {
                txtName.ReadOnly = value;
                txtShortName.ReadOnly = value;
                txtNameTo.ReadOnly = value;
            }
        }

        public bool isToVisible
        {
            get
            {
                return txtNameTo.Visible;
            }

            set
            {
                txtNameTo.Visible = value;
            }
        }
        public void DataLoad(ILegalPerson lp)
        {
            txtName.Text = lp.Name;
            txtShortName.Text = lp.ShortName;
            txtNameTo.Text = lp.NameTo; 
        }
        public void DataLoad(ISubject em)
        {
            // The branch is chosen by em.Type, not by the object's runtime class. For a natural
            // person the three boxes hold the last, first and middle names. Any other subject is
            // cast to ILegalPerson, which throws InvalidCastException if the object does not
            // implement it.
            if (typeof(INaturalPerson).IsAssignableFrom(em.Type))
            {
                INaturalPerson NP = (INaturalPerson)em;
                txtName.Text = NP.LastName;
                txtShortName.Text = NP.FirstName;
                txtNameTo.Text = NP.MiddleName;
            }
            else
            {
                ILegalPerson LP = (ILegalPerson)em;
                txtName.Text = LP.Name;
                txtShortName.Text = LP.ShortName;
                txtNameTo.Text = LP.NameTo; 
            }
        }
        /// <summary>
        /// Only legal persons can be saved here; natural-person names loaded by the ISubject
        /// overload have no matching save.
        /// </summary>
        public void DataSave(ILegalPerson lp)
        {
            lp.Name = txtName.Text;
            lp.ShortName = txtShortName.Text;
            lp.NameTo = txtNameTo.Text;
        }
        #endregion

        #region Events
        private void txtName_Enter(object sender, System.EventArgs e)
        {
            txtName.Focus();
        }

        private void txtShortName_Enter(object sender, System.EventArgs e)
        {
            txtShortName.Focus();
        }

        #endregion

    }
}
