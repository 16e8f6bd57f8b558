/*
 * Lays out three stacked text boxes and hands all of their behaviour to a FieldBinder. Read-only,
 * visibility, loading and saving calls go straight to Binder. InitializeComponent creates the
 * boxes, and only after that are they handed to Binder.Bind, which also attaches its Enter
 * handlers.
 */
using System.ComponentModel;
using System.Windows.Forms;
using App.Forms3;
using App.Adapters2;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    public class TextFieldGroup : UserControl, IFormCommands
    {
        #region fMemberVariables
        private TextBox firstTextBox;
        private TextBox secondTextBox;
        private TextBox thirdTextBox;

        /// <summary>
        /// Public and created with the control; it holds no boxes until the constructor calls Bind.
        /// </summary>
        public FieldBinder Binder = new FieldBinder();

        private Container components;

        #endregion

        /// <summary>
        /// Ctor.
        /// </summary>
        public TextFieldGroup()
        {
            this.InitializeComponent();

            // Must follow InitializeComponent, because the box fields are null before it runs.
            this.Binder.Bind(firstTextBox, secondTextBox, thirdTextBox);
        }

        #region - - - Properties - - -

        /// <summary> 
        /// read only Flag
        /// </summary>
        [System.Runtime.CompilerServices.SpecialName]
        public void Configure(bool b)
        {
            // Passing true makes all three boxes read-only.
            this.Binder.SetReadOnly(b);
        }

        void IFormCommands.SetEnabled(bool b)
        {
            this.Configure(b);
        }

        [System.Runtime.CompilerServices.SpecialName]
        public bool IsEnabled()
        {
            // Returns the third box's visibility, as read by FieldBinder.IsEnabled.
            return this.Binder.IsEnabled();
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetVisible(bool b)
        {
            this.Binder.SetVisible(b);
        }
        #endregion

        #region - - - Load and Save - - -
        public void LoadValues(IFieldItem item)
        {
            this.Binder.LoadValues(item);
        }

        public void LoadRecord(IReportable2 record)
        {
            this.Binder.LoadRecord(record);
        }

        public void SaveValues(IFieldItem item)
        {
            this.Binder.SaveValues(item);
        }
        #endregion

        #region - - - Component Designer generated code - - -
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The boxes are 24 pixels apart, at y 0, 24 and 48. MaxLength starts at 250, 200 and 200
        /// and can be replaced by FieldBinder.SetMaxLengths.
        /// </summary>
        private void InitializeComponent()
        {
            this.firstTextBox = new TextBox();
            this.secondTextBox = new TextBox();
            this.thirdTextBox = new TextBox();
            this.SuspendLayout();

            this.firstTextBox.Anchor =
                ((AnchorStyles)
                    (((AnchorStyles.Top | AnchorStyles.Left)
                      | AnchorStyles.Right)));
            this.firstTextBox.Location = new System.Drawing.Point(0, 0);
            this.firstTextBox.MaxLength = 250;
            this.firstTextBox.Name = StringTable.lg();
            this.firstTextBox.Size = new System.Drawing.Size(33, 20);
            this.firstTextBox.TabIndex = 27;
            this.firstTextBox.Text = StringTable.ao();

            this.secondTextBox.Anchor =
                ((AnchorStyles)
                    (((AnchorStyles.Top | AnchorStyles.Left)
                      | AnchorStyles.Right)));
            this.secondTextBox.Location = new System.Drawing.Point(0, 24);
            this.secondTextBox.MaxLength = 200;
            this.secondTextBox.Name = StringTable.dPD();
            this.secondTextBox.Size = new System.Drawing.Size(33, 20);
            this.secondTextBox.TabIndex = 28;
            this.secondTextBox.Text = StringTable.ao();

            this.thirdTextBox.Anchor =
                ((AnchorStyles)
                    (((AnchorStyles.Top | AnchorStyles.Left)
                      | AnchorStyles.Right)));
            this.thirdTextBox.Location = new System.Drawing.Point(0, 48);
            this.thirdTextBox.MaxLength = 200;
            this.thirdTextBox.Name = StringTable.dPd();
            this.thirdTextBox.Size = new System.Drawing.Size(33, 20);
            this.thirdTextBox.TabIndex = 31;
            this.thirdTextBox.Text = StringTable.ao();

            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(36, 68);
            this.Controls.Add(this.thirdTextBox);
            this.Controls.Add(this.secondTextBox);
            this.Controls.Add(this.firstTextBox);
            this.Name = StringTable.dPE();
            this.Size = new System.Drawing.Size(36, 68);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
