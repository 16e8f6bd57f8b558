/*
 * A message dialog like MessageBox, with a LinkLabel whose single link range opens its data
 * through Process.Start. The public constructor caps the label width for the screen DPI and loads
 * a stock icon. It maps MessageBoxButtons onto three fixed button slots, hiding the unused left
 * ones, and sets the caption, text and link. The default button chosen there is focused when the
 * form is first shown, and a visible button's click closes the form with that button's result.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using AmaCore;
using App.Resources;

namespace Accounts {
    public class MessageForm2 : Form {
        /// <summary>
        /// Assigned in every branch of the constructor's switch; OnShown relies on it being
        /// non-null.
        /// </summary>
        readonly Button defaultButton;

        System.ComponentModel.IContainer components;
        TableLayoutPanel mainLayout;
        TableLayoutPanel contentLayout;
        PictureBox iconPictureBox;
        Button rightButton;
        TableLayoutPanel buttonLayout;
        LinkLabel messageLinkLabel;

        Button middleButton; Button leftButton;

        /// <summary>
        /// The public constructor chains here through this(), so all controls exist before its body
        /// uses them.
        /// </summary>
        MessageForm2() {
            InitializeComponent();
        }

        public MessageForm2( string text, int linkStart, int linkLength, string linkData,
        string caption = null,
        MessageBoxIcon icon = MessageBoxIcon.None,
        MessageBoxButtons buttons = MessageBoxButtons.OK,
        int maxWidth = 450 ) : this() {


            using( Graphics graphics = CreateGraphics() ) {
                // For example, at 144 DPI the scale is 1.5, so a maxWidth of 450 gives 675 pixels;
                // a height of 0 leaves the auto-sized label unbounded vertically, so it wraps at
                // that width.
                float scale = graphics.DpiX / 96.0f;
                int scaledWidth = ( int )( maxWidth * scale );
                messageLinkLabel.MaximumSize = new Size( scaledWidth, 0 );
            }

            // Enum.IsDefined rejects integers cast to MessageBoxIcon that name no member; None
            // leaves the picture box empty.
            if ( ( Enum.IsDefined( typeof( MessageBoxIcon ), icon ) == true ) && ( icon != MessageBoxIcon.None ) ) {
                iconPictureBox.Image = ( Image )ShellHelper.GetStockIcon( icon ).ToBitmap();
            }

            // Slots fill from the right: the right button is always shown, the middle one for two
            // or three buttons, and the left one only for three.
            switch( buttons ) {
            case MessageBoxButtons.OKCancel:
                HideButton( this.leftButton ); SetupButton( this.middleButton, true, StringTable.Byw(), DialogResult.OK );
                SetupButton( this.rightButton, true, StringTable.CachedString792(), DialogResult.Cancel );
                // CancelButton makes Esc press the right button; the single-button case below
                // leaves CancelButton unset.
                this.defaultButton = this.middleButton; CancelButton = rightButton;

                break;

            case MessageBoxButtons.AbortRetryIgnore:
                SetupButton( this.leftButton, true, StringTable.ByX(), DialogResult.Abort );
                SetupButton( this.middleButton, true, StringTable.Byx(), DialogResult.Retry );
                SetupButton( this.rightButton, true, StringTable.ne(), DialogResult.Ignore );
                this.defaultButton = this.leftButton; CancelButton = rightButton;

                break;

            case MessageBoxButtons.YesNoCancel:
                SetupButton( this.leftButton, true, StringTable.lf(), DialogResult.Yes );
                SetupButton( this.middleButton, true, StringTable.le(), DialogResult.No );
                SetupButton( this.rightButton, true, StringTable.CachedString792(), DialogResult.Cancel );
                this.defaultButton = this.leftButton; CancelButton = rightButton;

                break;

            case MessageBoxButtons.YesNo:
                HideButton( this.leftButton );
                SetupButton( this.middleButton, true, StringTable.lf(), DialogResult.Yes );
                SetupButton( this.rightButton, true, StringTable.le(), DialogResult.No );
                this.defaultButton = this.middleButton; CancelButton = this.rightButton;

                break;

            case MessageBoxButtons.RetryCancel:
                HideButton( this.leftButton );
                SetupButton( this.middleButton, true, StringTable.Byx(), DialogResult.Retry );
                SetupButton( this.rightButton, true, StringTable.CachedString792(), DialogResult.Cancel );
                this.defaultButton = this.middleButton; CancelButton = rightButton;

                break;

            // The default label also catches any value outside the named cases, so the dialog
            // always has at least an OK button.
            case MessageBoxButtons.OK:
            default:
                HideButton( this.leftButton ); HideButton( this.middleButton );
                SetupButton( this.rightButton, true, StringTable.Byw(), DialogResult.OK );
                this.defaultButton = this.rightButton;

                break;
            }

            // A null or empty caption falls back to Application.ProductName.
            Text = String.IsNullOrEmpty( caption ) ? Application.ProductName : caption;
            messageLinkLabel.Text = text;
            // linkStart and linkLength count characters of text; a single link is added.
            messageLinkLabel.Links.Add( new LinkLabel.Link( linkStart, linkLength, linkData ) );


        }

        /// <summary>
        /// Passing false means no Click handler is attached and the result is None.
        /// </summary>
        void HideButton( Button button ) { SetupButton( button, false, StringTable.ao(), DialogResult.None ); }

        void SetupButton( Button button, bool visible, string text, DialogResult result ) {
            button.Visible = visible;
            button.Text = text;
            button.DialogResult = result;

            // Only visible buttons get the handler, and each button passes through SetupButton
            // once per constructor, so it is subscribed at most once.
            if (visible == true) {
                button.Click += OnButtonClick;
            }
        }

        /// <summary>
        /// Button.OnClick sets the form's DialogResult from the button before Click fires, so Close
        /// ends ShowDialog with that value.
        /// </summary>
        void OnButtonClick( object sender, EventArgs e ) {

            if (sender is Button) {
                Close();
            }
        }

        /// <summary>
        /// Focus is set on Shown because a control cannot take focus before the form is visible.
        /// </summary>
        void OnShown( object sender, EventArgs e ) {
            defaultButton.Focus();
        }

        void OnLinkClicked( object sender, LinkLabelLinkClickedEventArgs e ) {
            // A link without data is ignored; any exception from Process.Start is swallowed, so
            // the dialog stays open.
            if (e.Link.LinkData != null) {
                try {
                    Process.Start( e.Link.LinkData.ToString() );
                } catch { }
            }
        }

        protected override void Dispose(bool disposing) {
            if (disposing && ( components != null ))
                components.Dispose();

            base.Dispose( disposing );
        }

        /// <summary>
        /// The texts and results given to the three buttons here are replaced by SetupButton. Their
        /// columns auto-size after a 100% spacer column, so hidden buttons take no width and the
        /// visible ones stay right-aligned.
        /// </summary>
        void InitializeComponent() {
            this.mainLayout = new TableLayoutPanel();
            this.contentLayout = new TableLayoutPanel();
            this.iconPictureBox = new PictureBox();
            this.buttonLayout = new TableLayoutPanel();
            this.rightButton = new Button();
            this.middleButton = new Button();
            this.leftButton = new Button();
            this.messageLinkLabel = new LinkLabel();
            this.mainLayout.SuspendLayout();
            this.contentLayout.SuspendLayout();
            ( ( System.ComponentModel.ISupportInitialize )( this.iconPictureBox ) ).BeginInit();
            this.buttonLayout.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainLayout
            // 
            this.mainLayout.AutoSize = true;
            this.mainLayout.ColumnCount = 1;
            this.mainLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Percent, 100F ) );
            this.mainLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Absolute, 20F ) );
            this.mainLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Absolute, 20F ) );
            this.mainLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Absolute, 20F ) );
            this.mainLayout.Controls.Add( this.contentLayout, 0, 0 );
            this.mainLayout.Controls.Add( this.buttonLayout, 0, 1 );
            this.mainLayout.Dock = DockStyle.Fill;
            this.mainLayout.Location = new Point( 0, 0 );
            this.mainLayout.Margin = new Padding( 0 );
            this.mainLayout.Name = StringTable.BHa();
            this.mainLayout.RowCount = 2;
            this.mainLayout.RowStyles.Add( new RowStyle( SizeType.Percent, 100F ) );
            this.mainLayout.RowStyles.Add( new RowStyle() );
            this.mainLayout.Size = new Size( 282, 132 );
            this.mainLayout.TabIndex = 0;
            // 
            // contentLayout
            // 
            this.contentLayout.AutoSize = true;
            this.contentLayout.BackColor = Color.White;
            this.contentLayout.ColumnCount = 2;
            this.contentLayout.ColumnStyles.Add( new ColumnStyle() );
            this.contentLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Percent, 100F ) );
            this.contentLayout.Controls.Add( this.iconPictureBox, 0, 0 );
            this.contentLayout.Controls.Add( this.messageLinkLabel, 1, 0 );
            this.contentLayout.Dock = DockStyle.Fill;
            this.contentLayout.Location = new Point( 0, 0 );
            this.contentLayout.Margin = new Padding( 0 );
            this.contentLayout.Name = StringTable.ByY();
            this.contentLayout.RowCount = 1;
            this.contentLayout.RowStyles.Add( new RowStyle( SizeType.Percent, 100F ) );
            this.contentLayout.RowStyles.Add( new RowStyle( SizeType.Absolute, 20F ) );
            this.contentLayout.Size = new Size( 282, 99 );
            this.contentLayout.TabIndex = 1;
            // 
            // iconPictureBox
            // 
            this.iconPictureBox.Location = new Point( 20, 15 );
            this.iconPictureBox.Margin = new Padding( 20, 15, 5, 10 );
            this.iconPictureBox.Name = StringTable.Byy();
            this.iconPictureBox.Size = new Size( 32, 32 );
            this.iconPictureBox.TabIndex = 0;
            this.iconPictureBox.TabStop = false;
            // 
            // buttonLayout
            // 
            this.buttonLayout.ColumnCount = 4;
            this.buttonLayout.ColumnStyles.Add( new ColumnStyle( SizeType.Percent, 100F ) );
            this.buttonLayout.ColumnStyles.Add( new ColumnStyle() );
            this.buttonLayout.ColumnStyles.Add( new ColumnStyle() );
            this.buttonLayout.ColumnStyles.Add( new ColumnStyle() );
            this.buttonLayout.Controls.Add( this.rightButton, 3, 0 );
            this.buttonLayout.Controls.Add( this.middleButton, 2, 0 );
            this.buttonLayout.Controls.Add( this.leftButton, 1, 0 );
            this.buttonLayout.Dock = DockStyle.Bottom;
            this.buttonLayout.Location = new Point( 3, 102 );
            this.buttonLayout.Name = StringTable.BHF();
            this.buttonLayout.RowCount = 1;
            this.buttonLayout.RowStyles.Add( new RowStyle( SizeType.Percent, 100F ) );
            this.buttonLayout.Size = new Size( 276, 27 );
            this.buttonLayout.TabIndex = 4;
            // 
            // rightButton
            // 
            this.rightButton.Anchor = ( AnchorStyles )( AnchorStyles.Bottom | AnchorStyles.Right );
            this.rightButton.DialogResult = DialogResult.Cancel;
            this.rightButton.Location = new Point( 198, 3 );
            this.rightButton.Name = StringTable.BZA();
            this.rightButton.Size = new Size( 75, 21 );
            this.rightButton.TabIndex = 3;
            this.rightButton.Text = StringTable.ra();
            this.rightButton.UseVisualStyleBackColor = true;
            // 
            // middleButton
            // 
            this.middleButton.Location = new Point( 117, 3 );
            this.middleButton.Name = StringTable.BUu();
            this.middleButton.Size = new Size( 75, 21 );
            this.middleButton.TabIndex = 2;
            this.middleButton.Text = StringTable.Bpa();
            this.middleButton.UseVisualStyleBackColor = true;
            // 
            // leftButton
            // 
            this.leftButton.Location = new Point( 36, 3 );
            this.leftButton.Name = StringTable.BZa();
            this.leftButton.Size = new Size( 75, 21 );
            this.leftButton.TabIndex = 1;
            this.leftButton.Text = StringTable.aGo();
            this.leftButton.UseVisualStyleBackColor = true;
            // 
            // messageLinkLabel
            // 
            this.messageLinkLabel.AutoSize = true;
            this.messageLinkLabel.Location = new Point( 67, 15 );
            this.messageLinkLabel.Margin = new Padding( 10, 15, 10, 10 );
            this.messageLinkLabel.Name = StringTable.cEa();
            this.messageLinkLabel.Size = new Size( 0, 13 );
            this.messageLinkLabel.TabIndex = 2;
            this.messageLinkLabel.TextAlign = ContentAlignment.MiddleLeft;
            this.messageLinkLabel.LinkClicked += new LinkLabelLinkClickedEventHandler( this.OnLinkClicked );
            // 
            // MessageForm2
            // 
            this.AutoScaleDimensions = new SizeF( 96F, 96F );
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.ClientSize = new Size( 282, 132 );
            this.Controls.Add( this.mainLayout );
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringTable.cEB();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            Text = StringTable.cEB();
            this.Shown += new EventHandler( this.OnShown );
            this.mainLayout.ResumeLayout( false );
            this.mainLayout.PerformLayout();
            this.contentLayout.ResumeLayout( false );
            this.contentLayout.PerformLayout();
            ( ( System.ComponentModel.ISupportInitialize )( this.iconPictureBox ) ).EndInit();
            this.buttonLayout.ResumeLayout( false );
            this.ResumeLayout( false );
            this.PerformLayout();

        }
    }
}
