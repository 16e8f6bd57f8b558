using System.Windows.Forms;
using System.Windows.Forms.Integration;
using GARTARO.Data.CS.CourtContact.CourtSync;
using GARTARO.Data.CS.CourtContact.CourtSync.ViewModel;
using System.Data;

namespace Accounts
{
    /// <summary>
    /// Основная форма
    /// </summary>
    public partial class SyncCourtDialog
    {
        /// <summary>
        /// Создает окно с настроенным контекстом данных.
        /// </summary>
        /// <param name="conn">Соединение с локальной базой данных</param>
        /// <param name="url">Соединение с входящей базой данных</param>
        /// <returns>Настроенное окно</returns>
        public static SyncCourtDialog Create(IDbConnection conn, string url)
        {
            var mw = new SyncCourtDialog();
            mw.syncCourt.DataContext = new SyncCourtVM(mw, conn, url);
            return mw;
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.elementHost1 = new ElementHost();
            this.syncCourt = new SyncCourt();
            this.SuspendLayout();
            // 
            // elementHost1
            // 
            this.elementHost1.AutoSize = true;
            this.elementHost1.Dock = DockStyle.Fill;
            this.elementHost1.Location = new System.Drawing.Point(0, 0);
            this.elementHost1.Name = "elementHost1";
            this.elementHost1.Size = new System.Drawing.Size(624, 418);
            this.elementHost1.TabIndex = 0;
            this.elementHost1.Text = "elementHost1";
            this.elementHost1.Child = this.syncCourt;
            // 
            // SyncCourtDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.ClientSize = new System.Drawing.Size(624, 418);
            this.Controls.Add(this.elementHost1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MainWindow";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Синхронизация исковой работы";
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private ElementHost elementHost1;
        private SyncCourt syncCourt;
    }
}
