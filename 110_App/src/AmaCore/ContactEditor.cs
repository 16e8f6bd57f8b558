/*
 * A user control for editing five contact fields (phone code, phones, fax, contact phone, email),
 * each a text box with a label beside it. Each text box setter moves the shared
 * OnContactTextChanged handler from the old box to the new one, so an edit in any box raises
 * ContactChanged with this control as sender. Callers read values through Get methods, which trim
 * whitespace, and write through Set methods, which cut input to each box's MaxLength.
 * InitializeComponent must run first, as the constructor does, since every accessor returns a
 * field that only it fills. SetReadOnly switches all five boxes together.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace AmaCore
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ContactEditor : UserControl
    {
        /// <summary>
        /// Builds and wires all child controls; before this runs every accessor below would return
        /// null.
        /// </summary>
        public ContactEditor()
        {
            InitializeComponent();
        }

        // UserControl overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // disposing is true only on an explicit Dispose call, not from a finalizer, so only
            // then are managed components released.
            if (disposing && components is object)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        private IContainer components;
        private TextBox _phoneCode;
        private Label _phoneCodeLabel;
        private TextBox _fax;
        private Label _faxLabel;
        private TextBox _cell;
        private Label _cellLabel;
        private TextBox _phone;
        private Label _phoneLabel;
        private TextBox _email;
        private Label _emailLabel;

        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            PhoneCode(new TextBox());
            PhoneCodeLabel(new Label());
            Fax(new TextBox());
            FaxLabel(new Label());
            Cell(new TextBox());
            CellLabel(new Label());
            Phone(new TextBox());
            PhoneLabel(new Label());
            Email(new TextBox());
            EmailLabel(new Label());
            SuspendLayout();
            // 
            // txtPhoneCode
            // 
            PhoneCode().Location = new Point(112, 3);
            PhoneCode().MaxLength = 10;
            PhoneCode().Name = ".";
            PhoneCode().Size = new Size(136, 20);
            PhoneCode().TabIndex = 10;
            PhoneCode().Text = "";
            PhoneCode().WordWrap = false;
            // 
            // Label2
            // 
            PhoneCodeLabel().FlatStyle = FlatStyle.System;
            PhoneCodeLabel().Location = new Point(4, 7);
            PhoneCodeLabel().Name = "Label2";
            PhoneCodeLabel().Size = new Size(104, 16);
            PhoneCodeLabel().TabIndex = 27;
            PhoneCodeLabel().Text = "Ðàçíîå";
            PhoneCodeLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtFax
            // 
            Fax().Location = new Point(360, 3);
            Fax().MaxLength = 25;
            Fax().Name = ".";
            Fax().Size = new Size(136, 20);
            Fax().TabIndex = 30;
            Fax().Text = "";
            Fax().WordWrap = false;
            // 
            // Label13
            // 
            FaxLabel().FlatStyle = FlatStyle.System;
            FaxLabel().Location = new Point(272, 7);
            FaxLabel().Name = "Label13";
            FaxLabel().Size = new Size(84, 16);
            FaxLabel().TabIndex = 30;
            FaxLabel().Text = "Ôàêñ";
            FaxLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtCell
            // 
            Cell().Location = new Point(360, 27);
            Cell().MaxLength = 25;
            Cell().Name = ".";
            Cell().Size = new Size(136, 20);
            Cell().TabIndex = 40;
            Cell().Text = "";
            Cell().WordWrap = false;
            // 
            // Label14
            // 
            CellLabel().FlatStyle = FlatStyle.System;
            CellLabel().Location = new Point(272, 31);
            CellLabel().Name = "Label14";
            CellLabel().Size = new Size(84, 16);
            CellLabel().TabIndex = 32;
            CellLabel().Text = "Êîíòàêò.òåë.";
            CellLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtPhone
            // 
            Phone().Location = new Point(112, 27);
            Phone().MaxLength = 100;
            Phone().Name = ".";
            Phone().Size = new Size(136, 20);
            Phone().TabIndex = 20;
            Phone().Text = "";
            Phone().WordWrap = false;
            // 
            // Label15
            // 
            PhoneLabel().FlatStyle = FlatStyle.System;
            PhoneLabel().Location = new Point(4, 31);
            PhoneLabel().Name = "Label15";
            PhoneLabel().Size = new Size(104, 16);
            PhoneLabel().TabIndex = 28;
            PhoneLabel().Text = "Òåëåôîíû";
            PhoneLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // txtEmail
            // 
            Email().Location = new Point(112, 51);
            Email().MaxLength = 100;
            Email().Name = ".";
            Email().Size = new Size(136, 20);
            Email().TabIndex = 20;
            Email().Text = "";
            Email().WordWrap = false;
            // 
            // Label16
            // 
            EmailLabel().FlatStyle = FlatStyle.System;
            EmailLabel().Location = new Point(4, 55);
            EmailLabel().Name = "Label16";
            EmailLabel().Size = new Size(104, 16);
            EmailLabel().TabIndex = 29;
            EmailLabel().Text = "Email";
            EmailLabel().TextAlign = ContentAlignment.MiddleRight;
            // 
            // Ñóáúåêò_êîíòàêòíîé_èíôîðìàöèè
            // 
            Controls.Add(PhoneCode());
            Controls.Add(PhoneCodeLabel());
            Controls.Add(Fax());
            Controls.Add(FaxLabel());
            Controls.Add(Cell());
            Controls.Add(CellLabel());
            Controls.Add(Phone());
            Controls.Add(PhoneLabel());
            Controls.Add(Email());
            Controls.Add(EmailLabel());
            Name = "Ñóáúåêò_êîíòàêòíîé_èíôîðìàöèè";
            Size = new Size(500, 50);
            ResumeLayout(false);
        }

        internal virtual TextBox PhoneCode()
        {
            return _phoneCode;
        }

        /// <summary>
        /// Synchronized locks on this instance for the whole swap, so detaching from the old box
        /// and attaching to the new one happen as one step.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void PhoneCode(TextBox value)
        {
            // The -= below finds the handler added earlier because delegates built from the same
            // method on the same instance compare equal.
            EventHandler eventHandler = OnContactTextChanged;
            // On the first call from InitializeComponent the field is still null, so there is
            // nothing to detach; passing null just detaches and clears the field.
            if (_phoneCode is object)
            {
                _phoneCode.TextChanged -= eventHandler;
            }
            _phoneCode = value;
            if (_phoneCode is object)
            {
                _phoneCode.TextChanged += eventHandler;
            }
        }

        internal virtual Label PhoneCodeLabel()
        {
            return _phoneCodeLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void PhoneCodeLabel(Label value)
        {
            _phoneCodeLabel = value;
        }

        internal virtual TextBox Fax()
        {
            return _fax;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void Fax(TextBox value)
        {
            EventHandler eventHandler = OnContactTextChanged;
            if (_fax is object)
            {
                _fax.TextChanged -= eventHandler;
            }
            _fax = value;
            if (_fax is object)
            {
                _fax.TextChanged += eventHandler;
            }
        }

        internal virtual Label FaxLabel()
        {
            return _faxLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void FaxLabel(Label value)
        {
            _faxLabel = value;
        }

        internal virtual TextBox Cell()
        {
            return _cell;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void Cell(TextBox value)
        {
            EventHandler eventHandler = OnContactTextChanged;
            if (_cell is object)
            {
                _cell.TextChanged -= eventHandler;
            }
            _cell = value;
            if (_cell is object)
            {
                _cell.TextChanged += eventHandler;
            }
        }

        internal virtual Label CellLabel()
        {
            return _cellLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void CellLabel(Label value)
        {
            _cellLabel = value;
        }

        internal virtual TextBox Phone()
        {
            return _phone;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void Phone(TextBox value)
        {
            EventHandler eventHandler = OnContactTextChanged;
            if (_phone is object)
            {
                _phone.TextChanged -= eventHandler;
            }
            _phone = value;
            if (_phone is object)
            {
                _phone.TextChanged += eventHandler;
            }
        }

        internal virtual Label PhoneLabel()
        {
            return _phoneLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void PhoneLabel(Label value)
        {
            _phoneLabel = value;
        }

        public virtual TextBox Email()
        {
            return _email;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void Email(TextBox value)
        {
            EventHandler eventHandler = OnContactTextChanged;
            if (_email is object)
            {
                _email.TextChanged -= eventHandler;
            }
            _email = value;
            if (_email is object)
            {
                _email.TextChanged += eventHandler;
            }
        }

        public virtual Label EmailLabel()
        {
            return _emailLabel;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        public virtual void EmailLabel(Label value)
        {
            _emailLabel = value;
        }

        /// <summary>
        /// Raised after any text change in the five boxes, whether typed by the user or set through
        /// the Set methods.
        /// </summary>
        public event EventHandler ContactChanged;
        public string GetPhoneCode()
        {
            // Trim drops leading and trailing whitespace, so "  555-1234 " reads back as
            // "555-1234" and a box of spaces reads as empty.
            return PhoneCode().Text.Trim();
        }

        public void SetPhoneCode(string value)
        {
            // MaxLength limits only typed input, so the cut is done here to match it: "+7 495 123
            // 4567" (15 chars) is stored as "+7 495 123". value must not be null.
            if (value.Length > 10)
            {
                PhoneCode().Text = value.Substring(0, 10);
            }
            else
            {
                PhoneCode().Text = value;
            }
        }

        public string GetFax()
        {
            return Fax().Text.Trim();
        }

        public void SetFax(string value)
        {
            // Same rule as SetPhoneCode with the fax box's limit of 25 characters.
            if (value.Length > 25)
            {
                Fax().Text = value.Substring(0, 25);
            }
            else
            {
                Fax().Text = value;
            }
        }

        public string GetCell()
        {
            return Cell().Text.Trim();
        }

        public void SetCell(string value)
        {
            if (value.Length > 25)
            {
                Cell().Text = value.Substring(0, 25);
            }
            else
            {
                Cell().Text = value;
            }
        }

        public string GetPhone()
        {
            return Phone().Text.Trim();
        }

        public void SetPhone(string value)
        {
            // Same cut at 100 characters, the phone box's MaxLength.
            if (value.Length > 100)
            {
                Phone().Text = value.Substring(0, 100);
            }
            else
            {
                Phone().Text = value;
            }
        }

        public string GetEmail()
        {
            return Email().Text.Trim();
        }

        public void SetEmail(string value)
        {
            if (value.Length > 100)
            {
                Email().Text = value.Substring(0, 100);
            }
            else
            {
                Email().Text = value;
            }
        }

        private void OnContactTextChanged(object sender, EventArgs e)
        {
            // Copying the event to a local first means a handler removed between the null check
            // and the call cannot turn into a call on null.
            EventHandler eventHandler = ContactChanged;
            if (eventHandler is object)
            {
                // Sender is this control and the args are empty, so subscribers cannot tell which
                // field changed and re-read values through the Get methods.
                eventHandler(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Labels are left alone; read-only boxes still accept text from the Set methods, since
        /// ReadOnly only blocks user editing.
        /// </summary>
        public void SetReadOnly(bool value)
        {
            Cell().ReadOnly = value;
            Email().ReadOnly = value;
            Fax().ReadOnly = value;
            Phone().ReadOnly = value;
            PhoneCode().ReadOnly = value;
        }
    }
}
