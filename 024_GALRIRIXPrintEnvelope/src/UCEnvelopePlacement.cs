/*
 * Edits how envelopes are placed on the sheet. The alignment and the millimetre offset live in the
 * nested UCAlign and UCSize controls, and the duplex, transpose, tiled and reverse-order options
 * live in check boxes. All of these are exposed as plain properties that read and write those
 * controls directly. DataLoad copies values from the shared Settings instance into the controls
 * and DataSave writes them back, so the hosting form decides when edits become settings. Edits in
 * the child controls and check boxes are forwarded through the single ChangeEvent, and
 * BuildDescriptionText turns the same values into a Russian sentence describing the placement.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;


namespace GALRIRIX.PrintEnvelope
{
    public class UCEnvelopePlacement : System.Windows.Forms.UserControl
    {
        private System.Windows.Forms.CheckBox checkEvenOdd;
        private System.Windows.Forms.CheckBox checkTranspose;
        private GALRIRIX.PrintEnvelope.UCAlign ucAlign;
        private GALRIRIX.PrintEnvelope.UCSize ucSize;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// X and Y are the offset in millimetres. BuildDescriptionText treats positive X as right
        /// and positive Y as down, matching the UCSize captions set in the constructor.
        /// </summary>
        public float X
        {
            get { return ucSize.X; }
            set { ucSize.X = value; }
        }

        public float Y
        {
            get { return ucSize.Y; }
            set { ucSize.Y = value; }
        }

        public AlignMode AlignX
        {
            get { return ucAlign.AlignX; }
            set { ucAlign.AlignX = value; }
        }

        public AlignMode AlignY
        {
            get { return ucAlign.AlignY; }
            set { ucAlign.AlignY = value; }
        }

        /// <summary>
        /// Writing Checked does not raise the Click event that checkEvenOdd_Click listens to, so
        /// setting EvenOdd by code raises no ChangeEvent.
        /// </summary>
        public bool EvenOdd
        {
            get { return checkEvenOdd.Checked; }
            set { checkEvenOdd.Checked = value; }
        }

        public bool Transpose
        {
            get { return checkTranspose.Checked; }
            set { checkTranspose.Checked = value; }
        }

        public bool PrintSomeEnv
        {
            get { return checkPrintSomeEnv.Checked; }
            set { checkPrintSomeEnv.Checked = value; }
        }

        public bool PrintReversed
        {
            get { return checkPrintReversed.Checked; }
            set { checkPrintReversed.Checked = value; }
        }

        #region Компоненты

        private CheckBox checkPrintSomeEnv;
        private CheckBox checkPrintReversed;

        #endregion

        /// <summary>
        /// Works only from its parameters, not from control state, so callers can describe stored
        /// values. When both modes are Middle, only the X text is used; otherwise both texts are
        /// joined by "и". Zero offsets are left out; for example, X = -5 and Y = 3 give ", сместить
        /// на 5 мм влево и на 3 мм вниз".
        /// </summary>
        public static string BuildDescriptionText(AlignMode aX, AlignMode aY, float X, float Y, bool EvenOdd)
        {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
        
            if (aX == aY && aX == AlignMode.Middle)
            {
                text.AppendFormat("{0}", UCAlign.TextX(aX).ToLower());
            }
            else
            {
                text.AppendFormat("{0} и {1}", UCAlign.TextX(aX).ToLower(), UCAlign.TextY(aY).ToLower());
            }
        
            if (X != 0 || Y != 0)
            {
                text.Append(", сместить ");
                if (X != 0)
                {
                    text.AppendFormat("на {0} мм {1}", Math.Abs(X), (X > 0 ? "вправо" : "влево"));
                    if (Y != 0)
                    {
                        text.Append(" и ");
                    }
                }
                if (Y != 0)
                {
                    text.AppendFormat("на {0} мм {1}", Math.Abs(Y), (Y > 0 ? "вниз" : "вверх"));
                }
            }
        
            // The duplex remark always comes last, after any offset text.
            if (EvenOdd)
            {
                text.AppendFormat(", учитывая при выравнивании обратную сторону");
            }
        
            return text.ToString();
        }

        public UCEnvelopePlacement()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            ucSize.Title = "Сместить (мм):";
            ucSize.TitleX = "Вправо:";
            ucSize.TitleY = "Вниз:";

            // Both child controls report through OnChange, so their edits surface as this
            // control's ChangeEvent. Subscribing after InitializeComponent keeps the designer's
            // initial values from firing it.
            ucSize.ChangeEvent += new GALRIRIX.PrintEnvelope.UCSize.ChangeHandler(OnChange);
            ucAlign.ChangeEvent += new GALRIRIX.PrintEnvelope.UCAlign.ChangeHandler(OnChange);
        }

        public void DataLoad()
        {
            GALRIRIX.PrintEnvelope.Settings settings = GALRIRIX.PrintEnvelope.Settings.GetInstance();
            X = settings.AXEnvOffset;
            Y = settings.AYEnvOffset;
            // AlignX is read from the vertical alignment setting through Settings.Revert, while
            // AlignY is read from the horizontal one without it. DataSave applies Revert to AlignX
            // again, so the two methods must be changed together.
            AlignX = Settings.Revert( settings.AEnvAligmnentV );
            AlignY = settings.AEnvAligmnentH;
            // Reverse order is loaded before duplex, since its change handler sets the duplex box.
            PrintReversed = settings.APrintReversed;
            EvenOdd = settings.AEvenOdd;
            // Assigning a value a check box already holds raises no CheckedChanged; otherwise
            // Transpose and PrintReversed raise ChangeEvent during loading.
            Transpose = settings.ATranspose;
        }

        public void DataSave()
        {
            GALRIRIX.PrintEnvelope.Settings settings = GALRIRIX.PrintEnvelope.Settings.GetInstance();
            settings.SaveAEnvOffset(X, Y);
            settings.AEnvAligmnentH = AlignY;
            settings.AEnvAligmnentV = Settings.Revert(AlignX);
            settings.AEvenOdd = EvenOdd;
            settings.ATranspose = Transpose;
            settings.APrintReversed = PrintReversed;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.checkEvenOdd = new System.Windows.Forms.CheckBox();
            this.checkTranspose = new System.Windows.Forms.CheckBox();
            this.checkPrintSomeEnv = new System.Windows.Forms.CheckBox();
            this.checkPrintReversed = new System.Windows.Forms.CheckBox();
            this.ucSize = new GALRIRIX.PrintEnvelope.UCSize();
            this.ucAlign = new GALRIRIX.PrintEnvelope.UCAlign();
            this.SuspendLayout();
            // 
            // checkEvenOdd
            // 
            this.checkEvenOdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkEvenOdd.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkEvenOdd.Location = new System.Drawing.Point(4, 114);
            this.checkEvenOdd.Name = "checkEvenOdd";
            this.checkEvenOdd.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkEvenOdd.Size = new System.Drawing.Size(240, 20);
            this.checkEvenOdd.TabIndex = 2;
            this.checkEvenOdd.Text = "Учитывать двухстороннюю печать";
            this.checkEvenOdd.Click += new System.EventHandler(this.checkEvenOdd_Click);
            // 
            // checkTranspose
            // 
            this.checkTranspose.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkTranspose.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkTranspose.Location = new System.Drawing.Point(248, 90);
            this.checkTranspose.Name = "checkTranspose";
            this.checkTranspose.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkTranspose.Size = new System.Drawing.Size(128, 20);
            this.checkTranspose.TabIndex = 3;
            this.checkTranspose.Text = "Транспонировать";
            this.checkTranspose.CheckedChanged += new System.EventHandler(this.checkTranspose_CheckedChanged);
            // 
            // checkPrintSomeEnv
            // 
            this.checkPrintSomeEnv.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPrintSomeEnv.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkPrintSomeEnv.Location = new System.Drawing.Point(386, 88);
            this.checkPrintSomeEnv.Name = "checkPrintSomeEnv";
            this.checkPrintSomeEnv.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkPrintSomeEnv.Size = new System.Drawing.Size(85, 24);
            this.checkPrintSomeEnv.TabIndex = 18;
            this.checkPrintSomeEnv.Text = "Черепицей";
            this.checkPrintSomeEnv.UseVisualStyleBackColor = true;
            this.checkPrintSomeEnv.CheckedChanged += new System.EventHandler(this.checkPrintSomeEnv_CheckedChanged);
            // 
            // checkPrintReversed
            // 
            this.checkPrintReversed.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPrintReversed.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.checkPrintReversed.Location = new System.Drawing.Point(4, 88);
            this.checkPrintReversed.Name = "checkPrintReversed";
            this.checkPrintReversed.RightToLeft = System.Windows.Forms.RightToLeft.Yes;
            this.checkPrintReversed.Size = new System.Drawing.Size(240, 24);
            this.checkPrintReversed.TabIndex = 19;
            this.checkPrintReversed.Text = "Печатать листы в обратном порядке";
            this.checkPrintReversed.UseVisualStyleBackColor = true;
            this.checkPrintReversed.CheckedChanged += new System.EventHandler(this.checkPrintReversed_CheckedChanged);
            // 
            // ucSize
            // 
            this.ucSize.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.ucSize.EnableX = true;
            this.ucSize.EnableY = true;
            this.ucSize.Location = new System.Drawing.Point(299, 0);
            this.ucSize.Name = "ucSize";
            this.ucSize.Size = new System.Drawing.Size(124, 88);
            this.ucSize.TabIndex = 1;
            this.ucSize.X = 999F;
            this.ucSize.Y = 999F;
            // 
            // ucAlign
            // 
            this.ucAlign.AlignX = GALRIRIX.PrintEnvelope.AlignMode.Right;
            this.ucAlign.AlignY = GALRIRIX.PrintEnvelope.AlignMode.Right;
            this.ucAlign.Location = new System.Drawing.Point(4, 0);
            this.ucAlign.Name = "ucAlign";
            this.ucAlign.Size = new System.Drawing.Size(192, 88);
            this.ucAlign.TabIndex = 0;
            // 
            // UCEnvelopePlacement
            // 
            this.Controls.Add(this.checkPrintReversed);
            this.Controls.Add(this.checkPrintSomeEnv);
            this.Controls.Add(this.checkTranspose);
            this.Controls.Add(this.checkEvenOdd);
            this.Controls.Add(this.ucSize);
            this.Controls.Add(this.ucAlign);
            this.Name = "UCEnvelopePlacement";
            this.Size = new System.Drawing.Size(478, 137);
            this.ResumeLayout(false);

        }
        #endregion

        public delegate void ChangeHandler();
        public event ChangeHandler ChangeEvent;

        /// <summary>
        /// Raises ChangeEvent only when a handler is subscribed. The event carries no arguments, so
        /// listeners must read the properties to learn what changed.
        /// </summary>
        private void OnChange()
        {
            if (ChangeEvent != null)
            {
                ChangeEvent();
            }
        }

        /// <summary>
        /// Handles Click rather than CheckedChanged, so only user clicks are reported; the copy
        /// made in checkPrintReversed_CheckedChanged adds no second ChangeEvent.
        /// </summary>
        private void checkEvenOdd_Click(object sender, System.EventArgs e)
        {
            OnChange();
        }

        private void checkTranspose_CheckedChanged(object sender, System.EventArgs e)
        {
            OnChange();
        }

        /// <summary>
        /// Has no getter and hides the inherited Control.Enabled, so a reference typed as Control
        /// still uses the base property. It toggles only the alignment, offset and transpose
        /// controls; the other three check boxes stay usable.
        /// </summary>
        public bool Enabled
        {
            set
            { ucAlign.Enabled = ucSize.Enabled = checkTranspose.Enabled = value; }
        }

        /// <summary>
        /// Tiled printing disables the placement controls through Enabled. ChangeEvent fires before
        /// that, while they still show their old enabled state.
        /// </summary>
        private void checkPrintSomeEnv_CheckedChanged(object sender, System.EventArgs e)
        {
            OnChange();
            Enabled = !checkPrintSomeEnv.Checked;
        }

        /// <summary>
        /// Reverse page order forces duplex to the same state, both on and off, and ChangeEvent is
        /// then raised once for both changes.
        /// </summary>
        private void checkPrintReversed_CheckedChanged(object sender, System.EventArgs e)
        {
            checkEvenOdd.Checked = checkPrintReversed.Checked;
            OnChange();
        }
    }
}
