/*
 * A panel item that edits the basic data of a subject. It combines a typed name picker, an address
 * picker, and e-mail and note boxes. The base-class DataLoad and DataSave cast the item to
 * ISubject. They then run the name picker first and the details second, and the details cover
 * e-mail, note, and addresses through an IFullAddressed cast. The constructor records widths and X
 * positions once after layout, and the Resize handler recomputes sizes from those baselines.
 * CreateMockSubject builds a mock person whose kind follows the name picker's current type and
 * fills it through DataSave.
 */
using System;
using System.Windows.Forms;


namespace GALRIRIX.Economic.Subjects.UI
{
    public class Minimum2 : Economic.Import.PanelItem
    {
        private TypedNamePicker typedNamePicker;
        private AddressesPicker addressesPicker;
        private System.Windows.Forms.Label lbEmail;
        private System.Windows.Forms.TextBox txtEmail;
        private System.Windows.Forms.Label lbNote;
        private System.Windows.Forms.TextBox txtNote;

        /// <summary>
        /// These baselines are captured once in the constructor and never updated, so each resize
        /// is computed from the original layout and the changes do not build up.
        /// </summary>
        private int m_widthInitial;           // ширина компоненты до изменения размеров
        private int m_widthAdrPicker;         // ширина адресного пикера до изменения размеров
        private int m_widthInitialPicker;     // ширина типового пикера до изменения размеров
        private int m_widthEmailTxt;          // ширина поля e-mail до изменения размеров
        private int m_locationXAdrPicker;     // положение по оси X адресного пикера до изменения размеров
        private int m_locationXEmailTxt;      // положение по оси X поля e-mail до изменения размеров
        private int m_locationXLabelEmail;    // положение по оси X поля надписи к e-mail до изменения размеров

        private System.ComponentModel.Container components = null;

        public Minimum2()
        {
           InitializeComponent();
           // AddressText runs before the baselines are recorded, so any size change it makes
           // becomes part of the baseline.
           this.addressesPicker.AddressText();

           m_widthInitial = this.Width;
           m_widthAdrPicker = this.addressesPicker.Width;
           m_widthInitialPicker = this.typedNamePicker.Width;
           m_widthEmailTxt = this.txtEmail.Width;
           m_locationXAdrPicker = this.addressesPicker.Location.X;
           m_locationXEmailTxt = this.txtEmail.Location.X;
           m_locationXLabelEmail = this.lbEmail.Location.X;
        }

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

        private void LoadDetails(ISubject em)
        {
            this.txtEmail.Text  = em.Email; // Electronic Address -- элетронный адрес
            this.txtNote.  Text  = em.Note;               // Примечания. 

            // The explicit cast throws InvalidCastException when the subject does not implement
            // IFullAddressed. The same holds for saving.
            this.addressesPicker.DataLoad((IFullAddressed)em); // Управление перенесено в адресный пикер. Дальнейшее углубление бесссмысленно, если для компонент несколько разные:
                                               // иерархии вариантов.
        }
        private void SaveDetails(ISubject em)
        {
            em.Email =  this.txtEmail.Text;  // Electronic Address -- элетронный адрес
            em.Note =   this.txtNote.Text;   // Примечания.

            this.addressesPicker.DataSave((IFullAddressed)em); // Управление перенесено в адресный пикер. Дальнейшее углубление бесссмысленно, если для компонент несколько разные:
                                               // иерархии вариантов.
        }
        
        //--------------  IMDataLoad ----------------
        public override void DataLoad(Economic.Import.IEconomicItem em)
        {
            // The explicit cast throws if the import item is not an ISubject.
            DataLoad((ISubject)em);
        }
        public void DataLoad(ISubject em)
        {
            // The name fields are loaded before the details; saving keeps the same order.
            this.typedNamePicker.DataLoad(em);
            this.LoadDetails(em);
        }
        //--------------  IMDataSave ----------------
        public override void DataSave(Economic.Import.IEconomicItem em)
        {
            DataSave((ISubject)em);
        }
        public void DataSave(ISubject em)
        {
            this.typedNamePicker.DataSave(em);
            this.SaveDetails(em);
        }

        //--------------------------------------------------------------


        public override System.Type CurrentType
        {
            get
            {
                return this.typedNamePicker.CurrentType;
            }
        }

        //------------------------------------------------------

        public ISubject CreateMockSubject()
        {
            // Any current type that is not assignable to ILegalPerson, not only natural-person
            // types, produces a NaturalPerson mock. The mock is filled by the normal DataSave
            // path, so it holds exactly what the panel would save.
            if (typeof(ILegalPerson).IsAssignableFrom(this.CurrentType))
            {
                ILegalPerson lp = new Economic.Subjects.Mock.LegalPerson();
                DataSave(lp);
                return lp;
            }
            else
            {
                INaturalPerson np = new Economic.Subjects.Mock.NaturalPerson();
                DataSave(np);
                return np;
            }
        }

        //------------------------------------------------------

        public bool ReadOnly
        {
            // The address picker is not switched here; only the name picker, e-mail and note are.
            set
            {
                this.typedNamePicker.ReadOnly = value;
                this.txtEmail.ReadOnly = value;
                this.txtNote.ReadOnly = value;
            }
        }

        private void InitializeComponent()
        {
            this.typedNamePicker = new TypedNamePicker();
            this.lbEmail = new System.Windows.Forms.Label();
            this.txtEmail = new System.Windows.Forms.TextBox();
            this.lbNote = new System.Windows.Forms.Label();
            this.txtNote = new System.Windows.Forms.TextBox();
            this.addressesPicker = new AddressesPicker();
            this.SuspendLayout();
            // 
            // typedNamePicker
            // 
            this.typedNamePicker.Location = new System.Drawing.Point(4, 0);
            this.typedNamePicker.Name = "typedNamePicker";
            this.typedNamePicker.Size = new System.Drawing.Size(288, 128);
            this.typedNamePicker.TabIndex = 0;
            // 
            // lbEmail
            // 
            this.lbEmail.AutoSize = true;
            this.lbEmail.Location = new System.Drawing.Point(6, 128);
            this.lbEmail.Name = "lbEmail";
            this.lbEmail.Size = new System.Drawing.Size(111, 13);
            this.lbEmail.TabIndex = 3;
            this.lbEmail.Text = "Электронный адрес:";
            this.lbEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtEmail
            // 
            this.txtEmail.Location = new System.Drawing.Point(156, 128);
            this.txtEmail.Name = "txtEmail";
            this.txtEmail.Size = new System.Drawing.Size(425, 20);
            this.txtEmail.TabIndex = 4;
            // 
            // lbNote
            // 
            this.lbNote.Location = new System.Drawing.Point(6, 155);
            this.lbNote.Name = "lbNote";
            this.lbNote.Size = new System.Drawing.Size(156, 20);
            this.lbNote.TabIndex = 5;
            this.lbNote.Text = "Примечания:";
            // 
            // txtNote
            // 
            this.txtNote.AcceptsReturn = true;
            this.txtNote.AcceptsTab = true;
            this.txtNote.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                | System.Windows.Forms.AnchorStyles.Left)
                | System.Windows.Forms.AnchorStyles.Right)));
            this.txtNote.Location = new System.Drawing.Point(8, 174);
            this.txtNote.Multiline = true;
            this.txtNote.Name = "txtNote";
            this.txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtNote.Size = new System.Drawing.Size(573, 51);
            this.txtNote.TabIndex = 6;
            this.txtNote.WordWrap = false;
            // 
            // addressesPicker
            // 
            this.addressesPicker.AutoScroll = true;
            this.addressesPicker.AutoScrollMinSize = new System.Drawing.Size(285, 216);
            this.addressesPicker.Location = new System.Drawing.Point(295, 14);
            this.addressesPicker.Name = "addressesPicker";
            this.addressesPicker.Size = new System.Drawing.Size(294, 140);
            this.addressesPicker.TabIndex = 7;
            // 
            // Minimum2
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(590, 210);
            this.Controls.Add(this.addressesPicker);
            this.Controls.Add(this.txtNote);
            this.Controls.Add(this.lbNote);
            this.Controls.Add(this.txtEmail);
            this.Controls.Add(this.lbEmail);
            this.Controls.Add(this.typedNamePicker);
            this.Name = "Minimum2";
            this.Size = new System.Drawing.Size(592, 233);
            this.Resize += new System.EventHandler(this.Minimum2_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Half of the width change goes to the name picker and to the address picker. The address
        /// picker also shifts right by that half, and the e-mail box takes the full change. For
        /// example, from an initial width of 592 to 792, addForScale is 100: the name picker goes
        /// from 288 to 388, the address picker moves from x 295 to 395 and widens from 294 to 394,
        /// and e-mail grows from 425 to 625. Integer division drops an odd pixel, and shrinking
        /// gives negative additions.
        /// </summary>
        private void Minimum2_Resize(object sender, System.EventArgs e)
        {
           int addForScale = (this.Width - m_widthInitial) / 2;
           // установление ширин и положений по оси X
           this.typedNamePicker.Width  = m_widthInitialPicker + addForScale;
           // The Y position is rebuilt as 14 below the name picker, which matches the designer
           // value of 14 when the picker sits at y 0.
           this.addressesPicker.Location  = new System.Drawing.Point(m_locationXAdrPicker + addForScale, this.typedNamePicker.Location.Y + 14);
           this.addressesPicker.Width  = m_widthAdrPicker + addForScale;
           this.txtEmail.Width         = m_widthEmailTxt + 2 * addForScale;
        }
    }
}
