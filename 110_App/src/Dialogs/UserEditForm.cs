/*
 * Dialog for creating a user account or editing an existing one. One constructor starts from a
 * blank User and requires a password. The other wraps a caller's User, optionally read-only. On
 * Load the user's fields are copied into the text boxes and the form is rescaled for screen DPI.
 * Save validates the input, writes the fields back into that same User object, stores a hash when
 * the password is being changed, and gives a new user every role if none was picked. It then
 * closes with OK, and callers read the result through GetEditedUser.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using GARTARO.Domain;
using App.Resources;

namespace Dialogs
{
    public class UserEditForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Passed on to UserAdministration and to the roles dialog.
        /// </summary>
        private readonly System.Data.IDbConnection connection;

        private readonly GARTARO.Domain.User currentUser;

        private readonly GARTARO.Domain.User editedUser;

        private readonly bool isNewUser;

        /// <summary>
        /// Left false by the new-user constructor; when true, roles returned by the roles dialog
        /// are not copied back.
        /// </summary>
        private readonly bool readOnly;

        private readonly global::App.DocumentScanning.UserAdministration userAdministration;

        /// <summary>
        /// True from the start for new users (set in LoadUserData), or after Change Password is
        /// clicked; it controls password validation and hashing in Save.
        /// </summary>
        private bool passwordChanging;

        /// <summary>
        /// Multicast delegate that OnDialogRolesChanged invokes whenever the roles dialog reports a
        /// change; it is not tied to the form's own closing.
        /// </summary>
        private System.Action closeHandlers;

        private System.ComponentModel.IContainer components;

        public void AddCloseHandler(System.Action handler)
        {
            closeHandlers += handler;
        }

        public void RemoveCloseHandler(System.Action handler)
        {
            closeHandlers -= handler;
        }

        /// <summary>
        /// Returns the instance handed to the edit constructor, so Save changes the caller's object
        /// in place.
        /// </summary>
        public GARTARO.Domain.User GetEditedUser()
        {
            return editedUser;
        }

        public UserEditForm(System.Data.IDbConnection connection, GARTARO.Domain.User currentUser)
        {
            InitializeComponent();
            this.connection = connection;
            this.currentUser = currentUser;
            editedUser = new GARTARO.Domain.User();
            isNewUser = true;
            userAdministration = new global::App.DocumentScanning.UserAdministration(this.connection);
            Text = StringTable.CKR();
            // The roles button is shown only while the feature flag is on.
            EditRolesButton.Visible = global::AmaCore.FeatureFlags.IsFeatureEnabled;
        }

        public UserEditForm(System.Data.IDbConnection connection, GARTARO.Domain.User currentUser, GARTARO.Domain.User user, bool readOnly)
        {
            InitializeComponent();
            this.connection = connection;
            this.currentUser = currentUser;
            editedUser = user;
            isNewUser = false;
            this.readOnly = readOnly;
            userAdministration = new global::App.DocumentScanning.UserAdministration(this.connection);
            // The caption is formatted with the login and full name as arguments.
            Text = string.Format(StringTable.CKr(), user.Login, user.FullName);
            EditRolesButton.Visible = global::AmaCore.FeatureFlags.IsFeatureEnabled;
        }

        private void EditRolesButton_Click(object sender, System.EventArgs e)
        {
            using (ProjectRoleDialog dialog = new ProjectRoleDialog(connection, currentUser, editedUser, isNewUser, readOnly))
            {
                try
                {
                    dialog.AddRolesChanged(new System.Action(this.OnDialogRolesChanged));
                    // Roles are copied only on OK and only when editable; Cancel leaves UserRoles
                    // unchanged.
                    if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK && !readOnly)
                    {
                        editedUser.UserRoles = dialog.UserRoles();
                    }
                }
                finally
                {
                    // Delegate equality compares target and method, so this new delegate removes
                    // the one added above.
                    dialog.RemoveRolesChanged(new System.Action(this.OnDialogRolesChanged));
                }
            }
        }

        private void OnDialogRolesChanged()
        {
            if (closeHandlers != null)
            {
                closeHandlers();
            }
        }

        private void ChangePasswordButton_Click(object sender, System.EventArgs e)
        {
            PasswordTextBox.Enabled = true;
            ConfirmPasswordTextBox.Enabled = true;
            passwordChanging = true;
        }

        private void UserEditForm_Load(object sender, System.EventArgs e)
        {
            LoadUserData();
            // Runs in Load, after the form has a handle that CreateGraphics can use.
            ApplyDpiScaling();
        }

        private void ApplyDpiScaling()
        {
            // Ratio of the screen DPI to 96. For example, 120 DPI gives 1.25 and the form grows by
            // 25%. At exactly 96 nothing changes.
            float scale = 1;
            float baseDpi = 96;
            using (System.Drawing.Graphics graphics = CreateGraphics())
            {
                scale = graphics.DpiX / baseDpi;
            }
            if (scale == 1)
            {
                return;
            }
            // Font-based autoscaling is switched off before the form is scaled manually by the
            // ratio.
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            Scale(new System.Drawing.SizeF(scale, scale));
        }

        private void LoadUserData()
        {
            LoginTextBox.Text = editedUser.Login;
            PositionTextBox.Text = editedUser.Position;
            FullNameTextBox.Text = editedUser.FullName;
            EmailTextBox.Text = editedUser.Email;
            if (isNewUser)
            {
                // A new account cannot be saved without a password, so the password boxes are
                // enabled at once.
                passwordChanging = true;
            }
            if (passwordChanging)
            {
                PasswordTextBox.Enabled = true;
                ConfirmPasswordTextBox.Enabled = true;
            }
        }

        private void SaveButton_Click(object sender, System.EventArgs e)
        {
            global::AmaCore.FormValidation.ControlValidator validator = new global::AmaCore.FormValidation.ControlValidator(ValidationToolTip);
            validator.ValidateRequired(LoginTextBox, -1, false);
            // True when no password change is pending; otherwise it takes the result of the
            // required-field check on the password box.
            bool passwordValid = !passwordChanging || passwordChanging && validator.ValidateRequired(PasswordTextBox, -1, false);
            validator.ValidateMatchesFinalPattern(EmailTextBox);
            if (!validator.IsEmpty() & passwordValid)
            {
                return;
            }
            // Trimming means a login made only of spaces counts as empty.
            if (string.IsNullOrEmpty(LoginTextBox.Text.Trim()))
            {
                System.Windows.Forms.MessageBox.Show(this, StringTable.CKS());
                return;
            }
            if (passwordChanging && string.IsNullOrEmpty(PasswordTextBox.Text.Trim()))
            {
                System.Windows.Forms.MessageBox.Show(this, StringTable.CKs());
                return;
            }
            editedUser.Login = LoginTextBox.Text;
            if (passwordChanging)
            {
                if (PasswordTextBox.Text != ConfirmPasswordTextBox.Text)
                {
                    System.Windows.Forms.MessageBox.Show(this, StringTable.CKT());
                    return;
                }
                // The stored value is a hash of the text. When no change is pending, the existing
                // Password value is kept.
                editedUser.Password = global::AmaCore.CommonHelpers.ComputeMd5Hash(PasswordTextBox.Text);
            }
            editedUser.Position = PositionTextBox.Text;
            editedUser.FullName = FullNameTextBox.Text;
            editedUser.Email = EmailTextBox.Text;
            if (isNewUser)
            {
                // A new user with no roles chosen in the roles dialog gets the full list from
                // GetAllUserRoles.
                if (editedUser.UserRoles == null || editedUser.UserRoles.Count == 0)
                {
                    editedUser.UserRoles = userAdministration.GetAllUserRoles();
                }
            }
            // Only this path yields OK. The Cancel button's designer DialogResult closes the form
            // with Cancel.
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        private static readonly log4net.ILog Log = log4net.LogManager.GetLogger(typeof(UserEditForm));

        /// <summary>
        /// The components container owns ValidationToolTip, so it is disposed here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout. The password boxes start disabled. Save is the AcceptButton, so Enter
        /// triggers it. The length limits are 25 for the login, 50 for the password and 40 for the
        /// confirmation.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UserEditForm));
            PositionHintLabel = new System.Windows.Forms.Label();
            FullNameHintLabel = new System.Windows.Forms.Label();
            ChangePasswordButton = new System.Windows.Forms.Button();
            LoginTextBox = new System.Windows.Forms.TextBox();
            LoginLabel = new System.Windows.Forms.Label();
            PositionTextBox = new System.Windows.Forms.TextBox();
            FullNameTextBox = new System.Windows.Forms.TextBox();
            FullNameLabel = new System.Windows.Forms.Label();
            PositionLabel = new System.Windows.Forms.Label();
            SaveButton = new System.Windows.Forms.Button();
            CancelButton = new System.Windows.Forms.Button();
            ConfirmPasswordTextBox = new System.Windows.Forms.TextBox();
            ConfirmPasswordLabel = new System.Windows.Forms.Label();
            PasswordTextBox = new System.Windows.Forms.TextBox();
            PasswordLabel = new System.Windows.Forms.Label();
            EditRolesButton = new System.Windows.Forms.Button();
            LogoPictureBox = new System.Windows.Forms.PictureBox();
            ValidationToolTip = new System.Windows.Forms.ToolTip(components);
            EmailHintLabel = new System.Windows.Forms.Label();
            EmailTextBox = new System.Windows.Forms.TextBox();
            EmailLabel = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(LogoPictureBox)).BeginInit();
            SuspendLayout();
            PositionHintLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            PositionHintLabel.AutoSize = true;
            PositionHintLabel.Font = new System.Drawing.Font((StringTable.lX()), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            PositionHintLabel.ForeColor = System.Drawing.Color.Blue;
            PositionHintLabel.Location = new System.Drawing.Point(347, 222);
            PositionHintLabel.Name = (StringTable.Bgn());
            PositionHintLabel.Size = new System.Drawing.Size(233, 13);
            PositionHintLabel.TabIndex = 30;
            PositionHintLabel.Text = (StringTable.CKt());
            FullNameHintLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            FullNameHintLabel.AutoSize = true;
            FullNameHintLabel.Font = new System.Drawing.Font((StringTable.lX()), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FullNameHintLabel.ForeColor = System.Drawing.Color.Blue;
            FullNameHintLabel.Location = new System.Drawing.Point(347, 162);
            FullNameHintLabel.Name = (StringTable.CKU());
            FullNameHintLabel.Size = new System.Drawing.Size(145, 13);
            FullNameHintLabel.TabIndex = 29;
            FullNameHintLabel.Text = (StringTable.CKu());
            ChangePasswordButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            ChangePasswordButton.Location = new System.Drawing.Point(347, 50);
            ChangePasswordButton.Name = (StringTable.CKV());
            ChangePasswordButton.Size = new System.Drawing.Size(136, 23);
            ChangePasswordButton.TabIndex = 10;
            ChangePasswordButton.Text = (StringTable.CKv());
            ChangePasswordButton.Click += new System.EventHandler(ChangePasswordButton_Click);
            LoginTextBox.Location = new System.Drawing.Point(205, 9);
            LoginTextBox.MaxLength = 25;
            LoginTextBox.Name = (StringTable.CKW());
            LoginTextBox.Size = new System.Drawing.Size(136, 21);
            LoginTextBox.TabIndex = 1;
            LoginLabel.AutoSize = true;
            LoginLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            LoginLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            LoginLabel.Location = new System.Drawing.Point(155, 12);
            LoginLabel.Name = (StringTable.CachedString861());
            LoginLabel.Size = new System.Drawing.Size(44, 13);
            LoginLabel.TabIndex = 26;
            LoginLabel.Text = (StringTable.CachedString838());
            LoginLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            PositionTextBox.Location = new System.Drawing.Point(12, 219);
            PositionTextBox.Name = (StringTable.CKw());
            PositionTextBox.Size = new System.Drawing.Size(329, 21);
            PositionTextBox.TabIndex = 5;
            PositionTextBox.Text = (StringTable.CKX());
            FullNameTextBox.Location = new System.Drawing.Point(12, 159);
            FullNameTextBox.MaxLength = 100;
            FullNameTextBox.Name = (StringTable.CKx());
            FullNameTextBox.Size = new System.Drawing.Size(329, 21);
            FullNameTextBox.TabIndex = 4;
            FullNameTextBox.Text = (StringTable.CKY());
            FullNameLabel.AutoSize = true;
            FullNameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            FullNameLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FullNameLabel.Location = new System.Drawing.Point(9, 140);
            FullNameLabel.Name = (StringTable.CachedString842());
            FullNameLabel.Size = new System.Drawing.Size(119, 13);
            FullNameLabel.TabIndex = 22;
            FullNameLabel.Text = (StringTable.CKy());
            FullNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            PositionLabel.AutoSize = true;
            PositionLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            PositionLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            PositionLabel.Location = new System.Drawing.Point(9, 200);
            PositionLabel.Name = (StringTable.CachedString854());
            PositionLabel.Size = new System.Drawing.Size(79, 13);
            PositionLabel.TabIndex = 21;
            PositionLabel.Text = (StringTable.CKZ());
            PositionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            SaveButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            SaveButton.Location = new System.Drawing.Point(398, 345);
            SaveButton.Name = (StringTable.LK());
            SaveButton.Size = new System.Drawing.Size(88, 24);
            SaveButton.TabIndex = 7;
            SaveButton.Text = (StringTable.Byw());
            SaveButton.Click += new System.EventHandler(SaveButton_Click);
            CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            CancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            CancelButton.Location = new System.Drawing.Point(494, 345);
            CancelButton.Name = (StringTable.bV());
            CancelButton.Size = new System.Drawing.Size(88, 24);
            CancelButton.TabIndex = 9;
            CancelButton.Text = (StringTable.BaH());
            ConfirmPasswordTextBox.Enabled = false;
            ConfirmPasswordTextBox.Location = new System.Drawing.Point(205, 75);
            ConfirmPasswordTextBox.MaxLength = 40;
            ConfirmPasswordTextBox.Name = (StringTable.CKz());
            ConfirmPasswordTextBox.PasswordChar = '*';
            ConfirmPasswordTextBox.Size = new System.Drawing.Size(136, 21);
            ConfirmPasswordTextBox.TabIndex = 3;
            ConfirmPasswordLabel.AutoSize = true;
            ConfirmPasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            ConfirmPasswordLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            ConfirmPasswordLabel.Location = new System.Drawing.Point(108, 78);
            ConfirmPasswordLabel.Name = (StringTable.BgS());
            ConfirmPasswordLabel.Size = new System.Drawing.Size(91, 13);
            ConfirmPasswordLabel.TabIndex = 36;
            ConfirmPasswordLabel.Text = (StringTable.CkA());
            PasswordTextBox.Enabled = false;
            PasswordTextBox.Location = new System.Drawing.Point(205, 51);
            PasswordTextBox.MaxLength = 50;
            PasswordTextBox.Name = (StringTable.Cka());
            PasswordTextBox.PasswordChar = '*';
            PasswordTextBox.Size = new System.Drawing.Size(136, 21);
            PasswordTextBox.TabIndex = 2;
            PasswordLabel.AutoSize = true;
            PasswordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            PasswordLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            PasswordLabel.Location = new System.Drawing.Point(106, 54);
            PasswordLabel.Name = (StringTable.Bgu());
            PasswordLabel.Size = new System.Drawing.Size(93, 13);
            PasswordLabel.TabIndex = 33;
            PasswordLabel.Text = (StringTable.CkB());
            EditRolesButton.FlatStyle = System.Windows.Forms.FlatStyle.System;
            EditRolesButton.Location = new System.Drawing.Point(12, 345);
            EditRolesButton.Name = (StringTable.Ckb());
            EditRolesButton.Size = new System.Drawing.Size(367, 24);
            EditRolesButton.TabIndex = 8;
            EditRolesButton.Text = (StringTable.CkC());
            EditRolesButton.Click += new System.EventHandler(EditRolesButton_Click);
            LogoPictureBox.Image = ((System.Drawing.Image)(resources.GetObject((StringTable.Ckc()))));
            LogoPictureBox.Location = new System.Drawing.Point(12, 12);
            LogoPictureBox.Name = (StringTable.CkD());
            LogoPictureBox.Size = new System.Drawing.Size(60, 60);
            LogoPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            LogoPictureBox.TabIndex = 38;
            LogoPictureBox.TabStop = false;
            EmailHintLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            EmailHintLabel.AutoSize = true;
            EmailHintLabel.Font = new System.Drawing.Font((StringTable.lX()), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            EmailHintLabel.ForeColor = System.Drawing.Color.Blue;
            EmailHintLabel.Location = new System.Drawing.Point(347, 283);
            EmailHintLabel.Name = (StringTable.kY());
            EmailHintLabel.Size = new System.Drawing.Size(162, 13);
            EmailHintLabel.TabIndex = 41;
            EmailHintLabel.Text = (StringTable.Ckd());
            EmailTextBox.Location = new System.Drawing.Point(12, 280);
            EmailTextBox.Name = (StringTable.sz());
            EmailTextBox.Size = new System.Drawing.Size(329, 21);
            EmailTextBox.TabIndex = 6;
            EmailTextBox.Text = (StringTable.CkE());
            EmailLabel.AutoSize = true;
            EmailLabel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            EmailLabel.Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            EmailLabel.Location = new System.Drawing.Point(9, 261);
            EmailLabel.Name = (StringTable.ko());
            EmailLabel.Size = new System.Drawing.Size(45, 13);
            EmailLabel.TabIndex = 40;
            EmailLabel.Text = (StringTable.Cke());
            EmailLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            AcceptButton = SaveButton;
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(594, 379);
            Controls.Add(EmailHintLabel);
            Controls.Add(EmailTextBox);
            Controls.Add(EmailLabel);
            Controls.Add(LogoPictureBox);
            Controls.Add(EditRolesButton);
            Controls.Add(ConfirmPasswordTextBox);
            Controls.Add(ConfirmPasswordLabel);
            Controls.Add(PasswordTextBox);
            Controls.Add(PasswordLabel);
            Controls.Add(SaveButton);
            Controls.Add(CancelButton);
            Controls.Add(PositionHintLabel);
            Controls.Add(FullNameHintLabel);
            Controls.Add(ChangePasswordButton);
            Controls.Add(LoginTextBox);
            Controls.Add(LoginLabel);
            Controls.Add(PositionTextBox);
            Controls.Add(FullNameTextBox);
            Controls.Add(FullNameLabel);
            Controls.Add(PositionLabel);
            Font = new System.Drawing.Font((StringTable.bs()), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Icon = ((System.Drawing.Icon)(resources.GetObject((StringTable.Nz()))));
            MaximizeBox = false;
            MinimizeBox = false;
            Name = (StringTable.CkF());
            StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            Text = (StringTable.Ckf());
            Load += new System.EventHandler(UserEditForm_Load);
            ((System.ComponentModel.ISupportInitialize)(LogoPictureBox)).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }

        internal System.Windows.Forms.Label PositionHintLabel;

        internal System.Windows.Forms.Label FullNameHintLabel;

        internal System.Windows.Forms.Button ChangePasswordButton;

        internal System.Windows.Forms.TextBox LoginTextBox;

        internal System.Windows.Forms.Label LoginLabel;

        internal System.Windows.Forms.TextBox PositionTextBox;

        internal System.Windows.Forms.TextBox FullNameTextBox;

        internal System.Windows.Forms.Label FullNameLabel;

        internal System.Windows.Forms.Label PositionLabel;

        internal System.Windows.Forms.Button SaveButton;

        /// <summary>
        /// The new modifier hides Form.CancelButton. Code here sets this field, not the form's
        /// cancel-button property.
        /// </summary>
        internal new System.Windows.Forms.Button CancelButton;

        internal System.Windows.Forms.TextBox ConfirmPasswordTextBox;

        internal System.Windows.Forms.Label ConfirmPasswordLabel;

        internal System.Windows.Forms.TextBox PasswordTextBox;

        internal System.Windows.Forms.Label PasswordLabel;

        internal System.Windows.Forms.Button EditRolesButton;

        internal System.Windows.Forms.PictureBox LogoPictureBox;

        /// <summary>
        /// Passed to ControlValidator in Save to display validation messages.
        /// </summary>
        private System.Windows.Forms.ToolTip ValidationToolTip;

        internal System.Windows.Forms.Label EmailHintLabel;

        internal System.Windows.Forms.TextBox EmailTextBox;

        internal System.Windows.Forms.Label EmailLabel;
    }
}
