/*
 * Places a LegalNamePicker and a NaturalNamePicker over each other in the same bounds, and
 * forwards every INameControls member to a NameControls helper initialised with both. The
 * constructor moves both pickers to the origin and doubles the designer width from 108 to 216.
 * That matches the control's own width of 216, so each picker spans the whole control, and their
 * height of 76 equals the control's height.
 */
using System.ComponentModel;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
    /// <summary>
    /// Пользовательский элемент управления для ввода (просмотра) данных об названии объекта экономического мира.
    /// </summary>
    public class NamePicker : UserControl, INameControls
    {
        #region Fields
        private LegalNamePicker legalNamePicker;
        private NaturalNamePicker naturalNamePicker;
        private NameControls m_NameControls = new NameControls();

        #endregion Fields
        #region Constructors

        /// <summary>
        /// Создание и инициализация экземпляра элемента управления.
        /// </summary>
        public NamePicker()
        {
            // Этот вызов необходим для поддержки конструктора форм Windows.Forms.
            InitializeComponent();
            System.Drawing.Size size = legalNamePicker.Size;
            // Anchors are cleared while the pickers are moved and resized, then set to all four
            // sides, so both pickers stretch with the control from these new bounds.
            legalNamePicker.Anchor = AnchorStyles.None;
            naturalNamePicker.Anchor = AnchorStyles.None;
            legalNamePicker.Location = new System.Drawing.Point(0, 0);
            naturalNamePicker.Location = new System.Drawing.Point(0, 0);
            System.Drawing.Size newSize = new System.Drawing.Size(size.Width * 2, size.Height);
            legalNamePicker.Size = newSize;
            naturalNamePicker.Size = newSize;
            AnchorStyles anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            legalNamePicker.Anchor = anchor;
            naturalNamePicker.Anchor = anchor;
            // Init comes last, so the helper gets both pickers with their final bounds and
            // anchors.
            m_NameControls.Init(legalNamePicker, naturalNamePicker);
        }
        #endregion Constructors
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
            this.legalNamePicker = new GALRIRIX.Economic.Subjects.UI.LegalNamePicker();
            this.naturalNamePicker = new GALRIRIX.Economic.Subjects.UI.NaturalNamePicker();
            this.SuspendLayout();
            // 
            // legalNamePicker
            // 
            this.legalNamePicker.AutoScroll = true;
            this.legalNamePicker.AutoScrollMinSize = new System.Drawing.Size(212, 52);
            this.legalNamePicker.isToVisible = true;
            this.legalNamePicker.Location = new System.Drawing.Point(0, 0);
            this.legalNamePicker.Name = "legalNamePicker";
            this.legalNamePicker.Size = new System.Drawing.Size(108, 76);
            this.legalNamePicker.TabIndex = 0;
            // 
            // naturalNamePicker
            // 
            this.naturalNamePicker.Location = new System.Drawing.Point(109, 0);
            this.naturalNamePicker.Name = "naturalNamePicker";
            this.naturalNamePicker.Size = new System.Drawing.Size(108, 76);
            this.naturalNamePicker.TabIndex = 1;
            this.Controls.Add(this.naturalNamePicker);
            this.Controls.Add(this.legalNamePicker);
            this.Name = "NamePicker";
            this.Size = new System.Drawing.Size(216, 76);
            this.ResumeLayout(false);
        }
        #endregion Component Designer generated code
        #region Interface implementations

        #region INameControls Members
        /// <summary>
        /// Each INameControls member below only forwards to m_NameControls, which receives both
        /// pickers.
        /// </summary>
        public void DataLoad(ISubject em)
        {
            m_NameControls.DataLoad(em);
        }

        public void SetModeForType(System.Type type)
        {
            m_NameControls.SetModeForType(type);
        }

        public void SetLegalPersonMode()
        {
            m_NameControls.SetLegalPersonMode();
        }

        public void SetNaturalPersonMode()
        {
            m_NameControls.SetNaturalPersonMode();
        }

        public void DataSave(ISubject em)
        {
            m_NameControls.DataSave(em);
        }


        public bool ReadOnly
        {
            set
            {
                m_NameControls.ReadOnly = value;
            }
        }
        #endregion
        #endregion Interface implementations
    }
}
