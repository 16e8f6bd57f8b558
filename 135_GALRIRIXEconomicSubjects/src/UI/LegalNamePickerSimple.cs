/*
 * Two types work together here. LegalNamePickerSimple is a user control holding three stacked text
 * boxes. LegalNameControls wraps any three text boxes and does the real work of copying name
 * fields between them and a person object. The control's constructor builds the boxes and then
 * hands them to its LegalNameControls through Init, and every public member of the control
 * forwards to that helper. A LegalNameControls must receive its boxes through Init or the
 * three-argument constructor before any other member is used, because each of those members reads
 * the stored boxes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
    public class LegalNamePickerSimple : System.Windows.Forms.UserControl, ILegalNameControls
    {
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.TextBox txtShortName;
        private System.Windows.Forms.TextBox txtNameTo;

        /// <summary>
        /// The helper exists from field initialization, but it holds no text boxes until the
        /// constructor calls Init on it.
        /// </summary>
        public LegalNameControls m_LegalNameControls = new LegalNameControls();

        private System.ComponentModel.Container components = null;

        /// <summary>
        /// InitializeComponent must run before the Init call, because Init stores the text box
        /// references and subscribes to their events.
        /// </summary>
        public LegalNamePickerSimple()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // Инициализация вэй-контролов в едином формате
            m_LegalNameControls.Init(this.txtName, this.txtShortName, this.txtNameTo);
        }

        //-------------------------------------------------------------

        public bool ReadOnly
        {
            set
            {                
                this.m_LegalNameControls.ReadOnly = value; 
            }
        }

        public bool isToVisible
        {   
            get { return this.m_LegalNameControls.isToVisible; }
            set { this.m_LegalNameControls.isToVisible = value; }
        }

        public void DataLoad(ILegalPerson lp)
        {
            this.m_LegalNameControls.DataLoad(lp);
        }

        //------------------------------------------------------

        public void DataLoad(ISubject em)
        {
            this.m_LegalNameControls.DataLoad(em);
        }

        //-----------------------------------------------------------

        public void DataSave(ILegalPerson lp)
        {
            this.m_LegalNameControls.DataSave(lp);
        }

        //-----------------------------------------------------------

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The designer limits are 250 characters for the name and 200 for the other two.
        /// InitMaxLengthForControlsByChecker can replace them later.
        /// </summary>
        private void InitializeComponent()
        {
            this.txtName = new System.Windows.Forms.TextBox();
            this.txtShortName = new System.Windows.Forms.TextBox();
            this.txtNameTo = new System.Windows.Forms.TextBox();

            this.SuspendLayout();
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right));
            this.txtName.Location = new System.Drawing.Point(0, 0);
            this.txtName.MaxLength = 250;
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(33, 20);
            this.txtName.TabIndex = 27;
            this.txtName.Text = "";
            // 
            // txtShortName
            // 
            this.txtShortName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right));
            this.txtShortName.Location = new System.Drawing.Point(0, 24);
            this.txtShortName.MaxLength = 200;
            this.txtShortName.Name = "txtShortName";
            this.txtShortName.Size = new System.Drawing.Size(33, 20);
            this.txtShortName.TabIndex = 28;
            this.txtShortName.Text = "";
            // 
            // txtNameTo
            // 
            this.txtNameTo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right));
            this.txtNameTo.Location = new System.Drawing.Point(0, 48);
            this.txtNameTo.MaxLength = 200;
            this.txtNameTo.Name = "txtNameTo";
            this.txtNameTo.Size = new System.Drawing.Size(33, 20);
            this.txtNameTo.TabIndex = 31;
            this.txtNameTo.Text = "";
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(36, 68);
            this.Controls.Add(this.txtNameTo);
            this.Controls.Add(this.txtShortName);
            this.Controls.Add(this.txtName);
            this.Name = "LegalNamePickerSimple";
            this.Size = new System.Drawing.Size(36, 68);
            this.ResumeLayout(false);
        }
    }

    /// <summary>
    /// Holds references to text boxes owned by some other control and never disposes them. The same
    /// three boxes can therefore be driven from more than one container.
    /// </summary>
    public class LegalNameControls : ILegalNameControls
    {
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.TextBox txtShortName;
        private System.Windows.Forms.TextBox txtNameTo;
        

        /// <summary>
        /// Leaves all three boxes null, so Init has to be called before anything else.
        /// </summary>
        public LegalNameControls()
        {
        }

        public LegalNameControls(TextBox txtName, 
                                 TextBox txtShortName,
                                 TextBox txtNameTo)
        {
            Init(txtName, txtShortName, txtNameTo);
        }

        /// <summary>
        /// Each handler delegate is created once and kept in a field, so FreeEvents can remove
        /// exactly the instances that InitEvents added. Calling Init a second time makes new
        /// delegates, and the old subscriptions can then no longer be removed.
        /// </summary>
        public void Init(TextBox txtName, 
                         TextBox txtShortName,
                         TextBox txtNameTo)
        {
            this.txtName      = txtName;
            this.txtShortName = txtShortName;
            this.txtNameTo    = txtNameTo;

            _enterNameTextBox      = new EventHandler(txtName_Enter);
            _enterShortNameTextBox = new EventHandler(txtShortName_Enter);
            
            InitEvents();
        }


        /// <summary>
        /// Copies the three maximum lengths from the checker, overriding whatever limits the boxes
        /// had before.
        /// </summary>
        public void InitMaxLengthForControlsByChecker(LegalPersonLengthFieldsChecker c)
        {
            txtName.MaxLength = c.MaxLength_Name;
            txtShortName.MaxLength = c.MaxLength_ShortName;
            txtNameTo.MaxLength = c.MaxLength_NameTo;
        }

        private EventHandler _enterNameTextBox;
        private EventHandler _enterShortNameTextBox;

        /// <summary>
        /// Only the name and short-name boxes get Enter handlers; the third box gets none. Each
        /// call adds the handlers again, so it should be paired one-to-one with FreeEvents.
        /// </summary>
        public void InitEvents()
        {   
            txtName.Enter += _enterNameTextBox;
            txtShortName.Enter += _enterShortNameTextBox;

        }

        public void FreeEvents()
        {
            txtName.Enter -= _enterNameTextBox;
            txtShortName.Enter -= _enterShortNameTextBox;
        }

        public bool ReadOnly
        {
            set
            {
                txtName.ReadOnly      = value;
                txtShortName.ReadOnly = value;
                txtNameTo.ReadOnly    = value;
            }
        }

        /// <summary>
        /// Reflects only the Visible state of the third box.
        /// </summary>
        public bool isToVisible
        {
            get { return this.txtNameTo.Visible; }
            set { this.txtNameTo.Visible = value; }
        }

        public void DataLoad(ILegalPerson lp)
        {
            this.txtName.Text      = lp.Name;
            this.txtShortName.Text = lp.ShortName;
            this.txtNameTo.Text    = lp.NameTo;
        }

        //------------------------------------------------------

        public void DataLoad(ISubject em)
        {
            // The branch is chosen from em.Type, not from the runtime type of the object. For a
            // natural person the three boxes are reused for last, first and middle name, in that
            // order. Any other type is read as a legal person's name, short name and "to" name.
            if (typeof(INaturalPerson).IsAssignableFrom(em.Type))
            {
                INaturalPerson np = em as INaturalPerson;
                this.txtName.Text = np.LastName;
                this.txtShortName.Text = np.FirstName;
                this.txtNameTo.Text = np.MiddleName;

            }
            else
            {
                ILegalPerson lp = em as ILegalPerson;
                this.txtName.Text = lp.Name;
                this.txtShortName.Text = lp.ShortName;
                this.txtNameTo.Text = lp.NameTo;

            }
        }

        //-----------------------------------------------------------

        public void DataSave(ILegalPerson lp)
        {   
            lp.Name      = this.txtName.Text;
            lp.ShortName = this.txtShortName.Text;
            lp.NameTo    = this.txtNameTo.Text;
        }

        //-----------------------------------------------------------
        private void txtName_Enter(object  sender, EventArgs e)
        {
            // Moves focus to this box when it raises Enter.
            this.txtName.Focus();
        }

        private void txtShortName_Enter(object  sender, EventArgs e)
        {
            this.txtShortName.Focus();
        }
    }
}
