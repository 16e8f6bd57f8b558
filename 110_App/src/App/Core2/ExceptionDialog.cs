/*
 * A Windows Forms dialog that reports an exception. Each constructor stores the exception and
 * shrinks the form so only the top panel shows. On load, the dialog logs the exception and puts
 * its message and its inner message into labels. It also writes the exception text, product
 * version, OS and runtime version into the read-only details box. The details toggle button grows
 * or shrinks the form to reveal or hide that box.
 */
using System;
using System.Windows.Forms;
using System.Reflection;
using log4net;
using App.Forms;

namespace App.Core2
{
  public class ExceptionDialog : Form
  {
    ILog _logger = LogManager.GetLogger( typeof( ExceptionDialog ) );
    Exception _ex;
    bool _fromAdmin = false;
    #region [Methods]

    public ExceptionDialog()
    {
      InitializeComponent();
    }

    public ExceptionDialog( Exception ex )
      : this()
    {
      _ex = ex;
      Text = "Ошибка в приложении : " + Application.ProductName;
      // Removes the client height below the panel and its 8-pixel top padding, which hides the
      // filled details panel. With the designer sizes (client 427, panel 128), Height drops by 427
      // - 8 - 128 = 291.
      Height = Height - ( this.ClientSize.Height - 8 - _panel.Height );
    }

    /// <summary>
    /// Same setup as the single-argument constructor, but it also replaces the label and button
    /// captions and uses a different window title.
    /// </summary>
    public ExceptionDialog( Exception ex, bool fromAdmin )
      : this()
    {
      _fromAdmin = fromAdmin;      
      _l1.Text = "Ошибка в приложении AMA Tree Admin:";
      _chckDetails.Text = "Детали ошибки";
      _btnToWeb.Text = "Отправить на AMA-ERROR";
      _btnClose.Text = "Закрыть";
      _ex = ex;
      Text = "Ошибка в службе : " + Application.ProductName;
      Height = Height - ( this.ClientSize.Height - 8 - _panel.Height );
    }
    #endregion

    protected override void Dispose( bool disposing )
    {
      if( disposing && ( components != null ) )
      {
        components.Dispose();
      }
      base.Dispose( disposing );
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.Container components = null;

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof( ExceptionDialog ) );
      _panel = new System.Windows.Forms.Panel();
      _lblMsgDetails = new System.Windows.Forms.Label();
      _imgInfo = new System.Windows.Forms.PictureBox();
      _lblMsg = new System.Windows.Forms.Label();
      _chckDetails = new System.Windows.Forms.CheckBox();
      _l1 = new System.Windows.Forms.Label();
      _btnClose = new System.Windows.Forms.Button();
      _pnlDetails = new System.Windows.Forms.Panel();
      _txtDetails = new System.Windows.Forms.TextBox();
      _btnToWeb = new System.Windows.Forms.Button();
      _panel.SuspendLayout();
      _pnlDetails.SuspendLayout();
      SuspendLayout();
      // 
      // _panel
      // 
      _panel.Controls.Add( _btnToWeb );
      _panel.Controls.Add( _lblMsgDetails );
      _panel.Controls.Add( _imgInfo );
      _panel.Controls.Add( _lblMsg );
      _panel.Controls.Add( _chckDetails );
      _panel.Controls.Add( _l1 );
      _panel.Controls.Add( _btnClose );
      _panel.Dock = System.Windows.Forms.DockStyle.Top;
      _panel.Location = new System.Drawing.Point( 8, 8 );
      _panel.Name = "_panel";
      _panel.Size = new System.Drawing.Size( 550, 128 );
      _panel.TabIndex = 0;
      // 
      // _lblMsgDetails
      // 
      _lblMsgDetails.BackColor = System.Drawing.SystemColors.Control;
      _lblMsgDetails.Location = new System.Drawing.Point( 72, 56 );
      _lblMsgDetails.Name = "_lblMsgDetails";
      _lblMsgDetails.Size = new System.Drawing.Size( 470, 36 );
      _lblMsgDetails.TabIndex = 5;
      _lblMsgDetails.UseMnemonic = false;
      // 
      // _imgInfo
      // 
      _imgInfo.Image = ( (System.Drawing.Image)( resources.GetObject( "_imgInfo.Image" ) ) );
      _imgInfo.Location = new System.Drawing.Point( 10, 8 );
      _imgInfo.Name = "_imgInfo";
      _imgInfo.Size = new System.Drawing.Size( 38, 32 );
      _imgInfo.TabIndex = 4;
      _imgInfo.TabStop = false;
      // 
      // _lblMsg
      // 
      _lblMsg.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold );
      _lblMsg.Location = new System.Drawing.Point( 72, 24 );
      _lblMsg.Name = "_lblMsg";
      _lblMsg.Size = new System.Drawing.Size( 470, 32 );
      _lblMsg.TabIndex = 3;
      _lblMsg.Text = "Msg";
      _lblMsg.UseMnemonic = false;
      // 
      // _chckDetails
      // 
      _chckDetails.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      _chckDetails.Appearance = System.Windows.Forms.Appearance.Button;
      _chckDetails.FlatStyle = System.Windows.Forms.FlatStyle.System;
      _chckDetails.Location = new System.Drawing.Point( 0, 96 );
      _chckDetails.Name = "_chckDetails";
      _chckDetails.Size = new System.Drawing.Size( 120, 24 );
      _chckDetails.TabIndex = 2;
      _chckDetails.Text = "Разверить детали";
      _chckDetails.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
      _chckDetails.CheckedChanged += new System.EventHandler( this.OnDetailsCheckChanged );
      // 
      // _l1
      // 
      _l1.AutoSize = true;
      _l1.Location = new System.Drawing.Point( 72, 4 );
      _l1.Name = "_l1";
      _l1.Size = new System.Drawing.Size( 177, 17 );
      _l1.TabIndex = 1;
      _l1.Text = "В приложении ошибка:";
      // 
      // _btnClose
      // 
      _btnClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      _btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      _btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System;
      _btnClose.Location = new System.Drawing.Point( 427, 96 );
      _btnClose.Name = "_btnClose";
      _btnClose.Size = new System.Drawing.Size( 120, 24 );
      _btnClose.TabIndex = 0;
      _btnClose.Text = "Закрыть";
      // 
      // _pnlDetails
      // 
      _pnlDetails.Controls.Add( _txtDetails );
      _pnlDetails.Dock = System.Windows.Forms.DockStyle.Fill;
      _pnlDetails.DockPadding.Bottom = 8;
      _pnlDetails.DockPadding.Top = 8;
      _pnlDetails.Location = new System.Drawing.Point( 8, 136 );
      _pnlDetails.Name = "_pnlDetails";
      _pnlDetails.Size = new System.Drawing.Size( 550, 283 );
      _pnlDetails.TabIndex = 1;
      // 
      // _txtDetails
      // 
      _txtDetails.Dock = System.Windows.Forms.DockStyle.Fill;
      _txtDetails.Location = new System.Drawing.Point( 0, 8 );
      _txtDetails.Multiline = true;
      _txtDetails.Name = "_txtDetails";
      _txtDetails.ReadOnly = true;
      _txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Both;
      _txtDetails.Size = new System.Drawing.Size( 550, 267 );
      _txtDetails.TabIndex = 1;
      _txtDetails.Text = "";
      _txtDetails.WordWrap = false;
      // 
      // _btnToWeb
      // 
      _btnToWeb.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
      _btnToWeb.FlatStyle = System.Windows.Forms.FlatStyle.System;
      _btnToWeb.Location = new System.Drawing.Point( 136, 96 );
      _btnToWeb.Name = "_btnToWeb";
      _btnToWeb.Size = new System.Drawing.Size( 120, 24 );
      _btnToWeb.TabIndex = 6;
      _btnToWeb.Text = "Скопировать в буфер";
      _btnToWeb.Click += new System.EventHandler( this.OnCopyToWeb );
      // 
      // AError
      // 
      this.AcceptButton = this._btnClose;
      this.AutoScaleBaseSize = new System.Drawing.Size( 5, 14 );
      this.CancelButton = this._btnClose;
      this.ClientSize = new System.Drawing.Size( 566, 427 );
      this.Controls.Add( this._pnlDetails );
      this.Controls.Add( this._panel );
      this.DockPadding.All = 8;
      this.Font = new System.Drawing.Font( "Microsoft Sans Serif", 8.25F );
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.KeyPreview = true;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "AError";
      this.ShowInTaskbar = false;
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
      this.Text = "Ошибка в приложении :";
      this.Load += new System.EventHandler( this.AError_Load );
      this.KeyUp += new System.Windows.Forms.KeyEventHandler( this.OnKeyPressed );
      _panel.ResumeLayout( false );
      _pnlDetails.ResumeLayout( false );
      this.ResumeLayout( false );

    }
    #endregion

    #region [Private methods]

    private void AError_Load( object sender, System.EventArgs e )
    {
      _btnToWeb.Visible = false;
      // _ex must be set by one of the exception constructors before the form loads. With the
      // parameterless constructor it is null, and this line throws.
      _logger.Error( _ex.Message, _ex );
      _lblMsg.Text = _ex.Message;

      if( _ex.InnerException != null )
      {
        _lblMsgDetails.Text = _ex.InnerException.Message;
      }
      _txtDetails.Text +=
        string.Format( "Исключительная ситуация от {0} произошла в следующем участке кода{1}", DateTime.Now, _ex.ToString() );

      // Only a TargetInvocationException that has its own inner exception adds text, and that text
      // goes to the detail label, not the text box.
      if( _ex.InnerException is TargetInvocationException )
      {
        TargetInvocationException ex = (TargetInvocationException)_ex.InnerException;

        if( ex.InnerException != null )
        {
          _lblMsgDetails.Text += string.Format(
            "Стек инсключения целевого объекта:{0}", ex.ToString() );
        }
      }
      _txtDetails.Text += string.Format(
        "==============================================================================={0}" +
        "Версия приложения:  {1}{0}" +
        "ОС: {2}{0}" +
        ".Net версия: {3}",
        Application.ProductName, Application.ProductVersion,
        Environment.OSVersion.ToString(), Environment.Version.ToString() );

      NativeMethods.MessageBeep( -1 );
    }

    private void OnDetailsCheckChanged( object sender, System.EventArgs e )
    {
      // Each toggle adds or removes twice the panel height (2 × 128 = 256 pixels), so checking and
      // then unchecking restores the original height.
      Height += _chckDetails.Checked ? _panel.Height * 2 : -_panel.Height * 2;
    }

    private void OnCopyToWeb(object sender, EventArgs e)
    {
    }

    /// <summary>
    /// The form sees this KeyUp before its child controls do because KeyPreview is set in
    /// InitializeComponent.
    /// </summary>
    private void OnKeyPressed( object sender, System.Windows.Forms.KeyEventArgs e )
    {
      if( e.Control && e.KeyCode == Keys.Z )
      {
        OnCopyToWeb( _btnToWeb, EventArgs.Empty );
      }
    }
    #endregion
    private System.Windows.Forms.Button _btnClose;
    private System.Windows.Forms.Label _l1;
    private System.Windows.Forms.Panel _panel;
    private System.Windows.Forms.CheckBox _chckDetails;
    private System.Windows.Forms.Panel _pnlDetails;
    private System.Windows.Forms.TextBox _txtDetails;
    private System.Windows.Forms.PictureBox _imgInfo;
    private System.Windows.Forms.Label _lblMsgDetails;
    private System.Windows.Forms.Label _lblMsg;
    private System.Windows.Forms.Button _btnToWeb;
  }
}
