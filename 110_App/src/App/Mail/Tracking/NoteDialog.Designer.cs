namespace App.Mail.Tracking
{
    partial class NoteDialog
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.TableLayoutPanel mainLayout;
        internal System.Windows.Forms.TableLayoutPanel contentLayout;
        internal System.Windows.Forms.Label lbl_Title;
        internal System.Windows.Forms.Label lbl_rpss;
        internal System.Windows.Forms.Label numberLabel;
        internal System.Windows.Forms.RichTextBox txt_alert;
        internal System.Windows.Forms.Panel buttonLayoutPanel;
        internal System.Windows.Forms.Button btn_cancel;
        internal System.Windows.Forms.Button okButton;
    }
}
