/*
 * Hosts the WPF MassRepaymentControl inside a fixed-size WinForms dialog through an ElementHost.
 * The constructor is private, so instances come only from the two static factories. Each factory
 * builds the form first, then assigns a view model as the control's DataContext, passing the form
 * itself and the database connection so the view model can work with its own dialog.
 */
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.ViewModel;
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment;
using GARTARO.Data.CS.BuildingDeveloper.MassRepayment.Common;
using System;
using System.Collections.Generic;

namespace Accounts
{
    public class MassRepaymentForm : System.Windows.Forms.Form
    {

        IContainer components;
        global::System.Windows.Forms.Integration.ElementHost elementHost1;
        global::GARTARO.Data.CS.BuildingDeveloper.MassRepayment.MassRepaymentControl wpfUC;

        /// <summary>
        /// Reads back null if the DataContext is not an IMassRepaymentVM.
        /// </summary>
        private IMassRepaymentVM ViewModel
        {
            get { return wpfUC.DataContext as IMassRepaymentVM; }
            set { wpfUC.DataContext = value; }
        }

        /// <summary>
        /// InitializeComponent must run here before a factory sets ViewModel, because the setter
        /// writes to wpfUC.
        /// </summary>
        private MassRepaymentForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chooses the claims-based view model; tradeIds, tradeQueueType and claimId go straight to
        /// its constructor.
        /// </summary>
        public static MassRepaymentForm CreateByClaims(IEnumerable<Guid> tradeIds, int tradeQueueType, Guid claimId, IDbConnection dbConnection)
        {
            MassRepaymentForm dial = new MassRepaymentForm();
            dial.ViewModel = new MassRepaymentByClaimsVM(dial, tradeIds, tradeQueueType, claimId, dbConnection);
            return dial;
        }

        public static MassRepaymentForm CreateByBuilding(Guid buildingId, IDbConnection dbConnection)
        {
            MassRepaymentForm dial = new MassRepaymentForm();
            dial.ViewModel = new MassRepaymentByBuildingVM(dial, buildingId, dbConnection);
            return dial;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.elementHost1 = new global::System.Windows.Forms.Integration.ElementHost();
            this.wpfUC = new global::GARTARO.Data.CS.BuildingDeveloper.MassRepayment.MassRepaymentControl();
            this.SuspendLayout();
            // 
            // elementHost1
            // 
            this.elementHost1.AutoSize = true;
            this.elementHost1.Dock = global::System.Windows.Forms.DockStyle.Fill;
            this.elementHost1.Location = new global::System.Drawing.Point(0, 0);
            this.elementHost1.MaximumSize = new global::System.Drawing.Size(584, 0);
            this.elementHost1.Name = "elementHost1";
            this.elementHost1.Size = new global::System.Drawing.Size(584, 361);
            this.elementHost1.TabIndex = 0;
            this.elementHost1.Text = "elementHost1";
            this.elementHost1.Child = this.wpfUC;
            // 
            // UC
            // 
            this.AutoScaleDimensions = new global::System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = global::System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = global::System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.ClientSize = new global::System.Drawing.Size(584, 361);
            this.Controls.Add(this.elementHost1);
            this.FormBorderStyle = global::System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MaximumSize = new global::System.Drawing.Size(600, 450);
            this.MinimizeBox = false;
            this.Name = "UC";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = global::System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Пересчет массового погашения";
            this.ResumeLayout(false);
            this.PerformLayout();

        }

    }
}
