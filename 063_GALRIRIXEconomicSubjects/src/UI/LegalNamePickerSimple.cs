/*
 * Owns the three text boxes for a legal name and hands all load, save, read-only and visibility
 * work to a LegalNameControls helper bound to those boxes. The boxes stack at y 0, 24 and 48, and
 * their Left and Right anchors make them stretch with the control's width. The designer limits are
 * 250 characters for the name and 200 each for the short name and name-to.
 */
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using System;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Пользовательский элемент управления для ввода (просмотра) данных об названии юридического лица.
    /// </summary>
    public class LegalNamePickerSimple : System.Windows.Forms.UserControl, ILegalNameControls
    {
        System.Windows.Forms.TextBox txtName;
        System.Windows.Forms.TextBox txtShortName;
        System.Windows.Forms.TextBox txtNameTo;


        #region Constructors
        /// <summary>
        /// Public so a host can call helper members that are not on the interface, such as
        /// InitMaxLengthForControlsByChecker or FreeEvents.
        /// </summary>
        public LegalNameControls m_LegalNameControls = new LegalNameControls();

        public LegalNamePickerSimple()
        {
            InitializeComponent();
            // Must follow InitializeComponent, because before it the three box fields are null and
            // Init would throw when attaching the Enter handlers.
            m_LegalNameControls.Init(txtName, txtShortName, txtNameTo);
        }
        #endregion Constructors

        #region Interface implementations

        #region ILegalNameControls Members

        public bool ReadOnly
        {
            set { m_LegalNameControls.ReadOnly = value; }
        }

        public bool isToVisible
        {
            get
            {
                return m_LegalNameControls.isToVisible;
            }

            set
            {
                m_LegalNameControls.isToVisible = value;
            }
        }

        public void DataLoad(ILegalPerson lp)
        {
            m_LegalNameControls.DataLoad(lp);
        }
        public void DataLoad(ISubject em)
        {
            m_LegalNameControls.DataLoad(em);
        }
        public void DataSave(ILegalPerson lp)
        {
            m_LegalNameControls.DataSave(lp);
        }

        #endregion

        #endregion Interface implementations

        #region IDisposable members

        /// <summary>
        /// Освобождает используемые ресурсы.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion IDisposable members

        #region Component Designer generated code
        /// <summary>
        /// Обязательная переменная конструктора.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Метод, необходимый для всех типов бинразмещения (binding types).
        /// Содержимое метода заполняется конструктором.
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
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(0, 0);
            this.txtName.MaxLength = 250;
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(33, 20);
            this.txtName.TabIndex = 27;
            this.txtName.Text = "";
            // 
            // txtShortName
            // 
            this.txtShortName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtShortName.Location = new System.Drawing.Point(0, 24);
            this.txtShortName.MaxLength = 200;
            this.txtShortName.Name = "txtShortName";
            this.txtShortName.Size = new System.Drawing.Size(33, 20);
            this.txtShortName.TabIndex = 28;
            this.txtShortName.Text = "";
            // 
            // txtNameTo
            // 
            this.txtNameTo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtNameTo.Location = new System.Drawing.Point(0, 48);
            this.txtNameTo.MaxLength = 200;
            this.txtNameTo.Name = "txtNameTo";
            this.txtNameTo.Size = new System.Drawing.Size(33, 20);
            this.txtNameTo.TabIndex = 31;
            this.txtNameTo.Text = "";
            // 
            // LegalNamePickerSimple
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
        #endregion Component Designer generated code
    }
}
