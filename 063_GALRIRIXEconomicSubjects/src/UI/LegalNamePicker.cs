/*
 * Shows labels for name, short name and name-to beside a nested LegalNamePickerSimple, and passes
 * every ILegalNameControls member straight to that control, where the text boxes and their data
 * handling live. The labels sit at y 4, 28 and 52, four pixels below the nested boxes at 0, 24 and
 * 48. The nested control starts at x 100, to the right of the labels.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.UI
{
	/// <summary>
	/// Пользовательский элемент управления для ввода (просмотра) данных об названии юридического лица.
	/// </summary>
    public class LegalNamePicker : System.Windows.Forms.UserControl, ILegalNameControls
	{
		#region Fields
		System.Windows.Forms.Label lbName;
		System.Windows.Forms.Label lbShortName;
		System.Windows.Forms.Label lbNameTo;
        /// <summary>
        /// Public so that containers can reach the nested control and its helper. It is created in
        /// InitializeComponent and is null before then.
        /// </summary>
        public LegalNamePickerSimple legalNamePickerSimple;


		#endregion Fields

		#region Constructors
		/// <summary>
		/// Создание и инициализация экземпляра элемента управления.
		/// </summary>
        public LegalNamePicker()
		{
			// Этот вызов необходим для поддержки конструктора форм Windows.Forms.
			InitializeComponent();
		}
		#endregion Constructors

        #region Interface implementations

        #region ILegalNameControls Members

        public bool ReadOnly
        {
            // ReadOnly has no getter here or in the nested control, so it can only be set.
            set { legalNamePickerSimple.ReadOnly = value; }
        }

        public bool isToVisible
        {
            get
            {
                return legalNamePickerSimple.isToVisible;
            }

            set
            {
                legalNamePickerSimple.isToVisible = value;
            }
        }

        public void DataLoad(ILegalPerson lp)
        {
            legalNamePickerSimple.DataLoad(lp);
        }
        public void DataLoad(ISubject em)
        {
            legalNamePickerSimple.DataLoad(em);
        }
        public void DataSave(ILegalPerson lp)
        {
            legalNamePickerSimple.DataSave(lp);
        }

        #endregion

        #endregion Interface implementations

		#region IDisposable members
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
            this.lbName = new System.Windows.Forms.Label();
            this.lbShortName = new System.Windows.Forms.Label();
            this.lbNameTo = new System.Windows.Forms.Label();
            this.legalNamePickerSimple = new GALRIRIX.Economic.Subjects.UI.LegalNamePickerSimple();
            this.SuspendLayout();
            // 
            // lblName
            // 
            this.lbName.AutoSize = true;
            this.lbName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbName.Location = new System.Drawing.Point(4, 4);
            this.lbName.Name = "lblName";
            this.lbName.Size = new System.Drawing.Size(59, 16);
            this.lbName.TabIndex = 29;
            this.lbName.Text = "Название:";
            this.lbName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblShortName
            //             
            this.lbShortName.AutoSize = true;
            this.lbShortName.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbShortName.Location = new System.Drawing.Point(4, 28);
            this.lbShortName.Name = "lblShortName";
            this.lbShortName.Size = new System.Drawing.Size(89, 16);
            this.lbShortName.TabIndex = 30;
            this.lbShortName.Text = "Сокр. название:";
            this.lbShortName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblNameTo
            // 
            this.lbNameTo.AutoSize = true;
            this.lbNameTo.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lbNameTo.Location = new System.Drawing.Point(4, 52);
            this.lbNameTo.Name = "lblNameTo";
            this.lbNameTo.Size = new System.Drawing.Size(35, 16);
            this.lbNameTo.TabIndex = 32;
            this.lbNameTo.Text = "Кому:";
            this.lbNameTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // legalNamePickerSimple
            // 
            this.legalNamePickerSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.legalNamePickerSimple.AutoScroll = true;
            this.legalNamePickerSimple.AutoScrollMinSize = new System.Drawing.Size(36, 68);
            this.legalNamePickerSimple.isToVisible = true;
            this.legalNamePickerSimple.Location = new System.Drawing.Point(100, 0);
            this.legalNamePickerSimple.Name = "legalNamePickerSimple";
            this.legalNamePickerSimple.Size = new System.Drawing.Size(36, 72);
            this.legalNamePickerSimple.TabIndex = 33;
            // 
            // LegalNamePicker
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.legalNamePickerSimple);
            this.Controls.Add(this.lbNameTo);
            this.Controls.Add(this.lbName);
            this.Controls.Add(this.lbShortName);
            this.Name = "LegalNamePicker";
            this.Size = new System.Drawing.Size(136, 72);
            this.ResumeLayout(false);

        }
		#endregion Component Designer generated code
	}
}
