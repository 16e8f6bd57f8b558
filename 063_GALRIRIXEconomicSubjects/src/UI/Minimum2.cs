/*
 * Panel item for entering a subject's name, email, note and addresses. Load and save take an
 * IEconomicItem and cast it to ISubject. They pass it first to the TypedNamePicker, then to the
 * email and note boxes, and then to the AddressesPicker through a cast to IFullAddressed.
 * CurrentType comes from the name picker and decides which mock subject CreateMockSubject builds.
 * The constructor records the designer widths and positions, and the Resize handler scales the
 * name picker, address picker and email box from those saved values.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;
using OBVEVO.Common.CS;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Базовый пользовательский элемент управления для ввода данных об объекта экономического мира
	/// </summary>
	public class Minimum2 : PanelItem, IPrintable
    {
		#region Fields

        TypedNamePicker typedNamePicker;
        AddressesPicker addressesPicker;
        System.Windows.Forms.Label lbEmail;
		System.Windows.Forms.TextBox txtEmail;
		System.Windows.Forms.Label lbNote;
		System.Windows.Forms.TextBox txtNote;
        #endregion

        #region Methods
        public Minimum2()
		{
			InitializeComponent();
            addressesPicker.AddressText();
            // These baselines are taken once, right after InitializeComponent, so every resize is
            // measured from the designer layout rather than from the previous resize.
            oldControlWidth = this.Width;
            oldAddrPickerWidth = addressesPicker.Width;
            oldTituPickerWidth = typedNamePicker.Width;
            oldEmailWidth = this.txtEmail.Width;
            oldApLocationX = this.addressesPicker.Location.X;
            oldEmLocationX = this.txtEmail.Location.X;
            oldLBWebLocationX = this.lbEmail.Location.X;
		}
		#region IDisposable Members
		/// <summary>
		/// Освобождает используемые ресурсы.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		#endregion IDisposable Members
        private void DataLoadDetails(ISubject em)
        {
            txtEmail.Text = em.Email;
            txtNote.Text = em.Note; 
            // The subject must also implement IFullAddressed, or the cast throws
            // InvalidCastException; DataSaveDetails has the same requirement.
            this.addressesPicker.DataLoad((IFullAddressed)em);
        }
        private void DataSaveDetails(ISubject em)
        {
            em.Email = this.txtEmail.Text;
            em.Note = this.txtNote.Text;
            addressesPicker.DataSave((IFullAddressed)em);
        }

        /// <summary>
        /// The cast throws InvalidCastException for items that are not subjects.
        /// </summary>
        public override void DataLoad(IEconomicItem em)
        {
            DataLoad((ISubject)em);
        }
        public void DataLoad(ISubject em)
        {
            typedNamePicker.DataLoad(em);
            DataLoadDetails(em);
        }

        public override void DataSave(IEconomicItem em)
        {
            DataSave((ISubject)em);
        }
        public void DataSave(ISubject em) 
        {
            typedNamePicker.DataSave(em);
            DataSaveDetails(em);
        }

        public override Type CurrentType
        {
            get
            {
                return typedNamePicker.CurrentType;
            }
        }
        #endregion
        public ISubject CreateMockSubject()
        {
            // Any CurrentType not assignable to ILegalPerson, including null, yields a natural
            // person. The mock is filled through the same DataSave path as a real subject.
            if (typeof(ILegalPerson).IsAssignableFrom(CurrentType))
            {
                ILegalPerson lp = new GALRIRIX.Economic.Subjects.Mock.LegalPerson();
                DataSave(lp);
                return lp;
            }
            else
            {
                INaturalPerson np = new GALRIRIX.Economic.Subjects.Mock.NaturalPerson();
                DataSave(np);
                return np;
            }
        }

        public bool ReadOnly
        {
            set
            {
                typedNamePicker.ReadOnly = value;
                txtEmail.ReadOnly = value;
                txtNote.ReadOnly = value;
            }
        }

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
            this.typedNamePicker = new GALRIRIX.Economic.Subjects.UI.TypedNamePicker();
            this.lbEmail = new System.Windows.Forms.Label();
            this.txtEmail = new System.Windows.Forms.TextBox();
            this.lbNote = new System.Windows.Forms.Label();
            this.txtNote = new System.Windows.Forms.TextBox();
            this.addressesPicker = new GALRIRIX.Economic.Subjects.UI.AddressesPicker();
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
            this.txtNote.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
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
            this.Resize += new System.EventHandler(this.UCEconomicBaseItem_Resize);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion Component Designer generated code

        #region Events

        void UCEconomicBaseItem_Resize(object sender, EventArgs e)
        {            
            // Half the width change goes to each of the two side-by-side pickers, and the full
            // change goes to the email box. Example: a width change from 592 to 692 gives delta
            // 50. The name picker goes from 288 to 338, the address picker's X from 295 to 345 and
            // its width from 294 to 344, and the email box from 425 to 525. An odd change of 101
            // also gives 50 by integer division.
            int delta = (this.Width - oldControlWidth) / 2;
            this.typedNamePicker.Width = this.oldTituPickerWidth + delta;
            // On every resize, Y is reset to 14 below the name picker's top.
            this.addressesPicker.Location = new System.Drawing.Point(this.oldApLocationX + delta, this.typedNamePicker.Location.Y + 14);
            this.addressesPicker.Width = this.oldAddrPickerWidth + delta;
            this.txtEmail.Width = oldEmailWidth + 2 * delta;
        }

        #endregion

        private int oldControlWidth;
        private int oldAddrPickerWidth;
        private int oldTituPickerWidth;
        private int oldApLocationX;
        private int oldEmailWidth;
        private int oldEmLocationX;
        private int oldLBWebLocationX;
    }
}
