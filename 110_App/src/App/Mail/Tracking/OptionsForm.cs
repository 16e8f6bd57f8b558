/*
 * Shows a modal options dialog that mirrors boolean settings of the AppConfig singleton in
 * checkboxes spread over seven tab pages. When the form loads, each checkbox is set from its
 * matching AppConfig property, and then every help picture box gets the same info icon. Pressing
 * OK copies each checkbox state back into AppConfig and then calls ControlPersonCache with
 * DocumentCode.SettingsChanged; the button's DialogResult closes the dialog. AppConfig is written
 * only in btnOk_Click, so closing the form another way leaves the settings as they were.
 * Left-clicking a help icon shows its tooltip text, and moving the mouse off the icon hides it.
 */
using System;
using System.Windows.Forms;
using log4net;
using AmaCore;
using App.Calendar2;
using App.Resources;
using Dialogs2;

namespace App.Mail.Tracking
{
    /// <summary>
    /// Each setting needs three matching pieces: a checkbox built in InitializeComponent, a read
    /// line in OptionsForm_Load and a write line in btnOk_Click. If any one is missing, that
    /// setting is either not shown or not saved.
    /// </summary>
    public class OptionsForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// Designer container that owns toolTip1. Dispose releases it together with the form.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tp1;
        private System.Windows.Forms.TabPage tp2;
        private System.Windows.Forms.TabPage tp3;
        private System.Windows.Forms.TabPage tp4;
        private System.Windows.Forms.TabPage tp5;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btnOk;
        private System.Windows.Forms.CheckBox cb_ShowAttachments;
        private System.Windows.Forms.CheckBox cb_ShowAnnotations;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox cb_ShowFavorites;
        private System.Windows.Forms.CheckBox cb_ShowStatusIcons;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.CheckBox cb_ShowFormFields;
        private System.Windows.Forms.CheckBox cb_ShowAuditPanel;
        private System.Windows.Forms.CheckBox cb_ShowNavigator;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox cb_AllowExport;
        private System.Windows.Forms.CheckBox cb_AllowCopy;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.CheckBox cb_ShowNotes;
        private System.Windows.Forms.CheckBox cb_UseCompactLayout;
        private System.Windows.Forms.CheckBox cb_ShowHeaderRow;
        private System.Windows.Forms.TabPage tp6;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.CheckBox cb_ShowBookmarks;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel2;
        /// <summary>
        /// Holds the help text for each help picture box, set through SetToolTip in
        /// InitializeComponent. pb_click_mouse reads that text back to show it on demand.
        /// </summary>
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.CheckBox cb_ShowHistory;
        private System.Windows.Forms.CheckBox cb_ShowLayers;
        /// <summary>
        /// Help picture boxes, two on each of the six pages that have help icons (twelve in all).
        /// Their image is set at load time by Images_LoadSnapShot, not by the designer code.
        /// </summary>
        internal System.Windows.Forms.PictureBox generalHelpIcon1;
        protected System.Windows.Forms.PictureBox generalHelpIcon2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel3;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel4;
        protected System.Windows.Forms.PictureBox displayHelpIcon1;
        internal System.Windows.Forms.PictureBox displayHelpIcon2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel5;
        internal System.Windows.Forms.PictureBox inputHelpIcon1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel6;
        protected System.Windows.Forms.PictureBox inputHelpIcon2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel7;
        internal System.Windows.Forms.PictureBox editingHelpIcon2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel8;
        protected System.Windows.Forms.PictureBox editingHelpIcon1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel9;
        internal System.Windows.Forms.PictureBox behaviorHelpIcon1;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel10;
        protected System.Windows.Forms.PictureBox behaviorHelpIcon2;
        private System.Windows.Forms.CheckBox cb_ShowFilters;
        private System.Windows.Forms.CheckBox cb_ShowRecentList;
        private System.Windows.Forms.CheckBox cb_ShowLogPanel;
        private System.Windows.Forms.CheckBox cb_ShowHelpPanel;
        private System.Windows.Forms.CheckBox cb_AllowDelete;
        private System.Windows.Forms.CheckBox cb_AllowPrint;
        private System.Windows.Forms.CheckBox cb_ShowFooterRow;
        private System.Windows.Forms.CheckBox cb_UseDarkTheme;
        private System.Windows.Forms.CheckBox cb_ShowTooltips;
        private System.Windows.Forms.CheckBox cb_ShowGroupings;
        private System.Windows.Forms.CheckBox cb_ShowPropertyGrid;
        private System.Windows.Forms.CheckBox cb_AllowPaste;
        private System.Windows.Forms.CheckBox cb_ShowGridLines;
        private System.Windows.Forms.CheckBox cb_ShowSummary;
        private System.Windows.Forms.CheckBox cb_ShowColumnHeaders;
        private System.Windows.Forms.TabPage tp7;
        protected System.Windows.Forms.PictureBox workflowHelpIcon1;
        private System.Windows.Forms.CheckBox cb_AllowTelemetry;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel11;
        private System.Windows.Forms.CheckBox cb_ShowLegacyPanel;
        internal System.Windows.Forms.PictureBox workflowHelpIcon2;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel12;
        private System.Windows.Forms.CheckBox cb_AllowAutoBackup;
        private System.Windows.Forms.CheckBox cb_AllowRemoteSync;
        private System.Windows.Forms.CheckBox cb_AllowAutoUpdate;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.CheckBox cb_ShowDebugPanel;
        private System.Windows.Forms.CheckBox cb_AllowImport;
        private System.Windows.Forms.CheckBox cb_AllowOfflineMode;
        private System.Windows.Forms.CheckBox cb_AllowUndo;
        private System.Windows.Forms.CheckBox cb_AllowInlineEdit;
        private System.Windows.Forms.CheckBox cb_AllowDragDrop;
        private System.Windows.Forms.CheckBox cb_AllowMultiSelect;
        private System.Windows.Forms.CheckBox cb_AllowRedo;
        private System.Windows.Forms.CheckBox cb_RequireArchive;
        private System.Windows.Forms.CheckBox cb_RequireReview;
        private System.Windows.Forms.CheckBox cb_RequireApproval;
        private System.Windows.Forms.CheckBox cb_RequireStamp;
        private System.Windows.Forms.CheckBox cb_RequireSignature;

        /// <summary>
        /// Only builds the controls. The checkbox values stay at their designer defaults until the
        /// Load event runs OptionsForm_Load.
        /// </summary>
        public OptionsForm()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        /// <summary>
        /// Runs once, when the form is first shown. It fills every checkbox from the current
        /// AppConfig values and only then loads the icons, so an icon failure cannot leave a
        /// checkbox unset.
        /// </summary>
        private void OptionsForm_Load(object sender, EventArgs e)
        {
            // Each line calls AppConfig.Instance() again, so every value comes from the singleton
            // as it is at load time. The property order here matches btnOk_Click, which makes it
            // easy to check that each setting is both read and written.
            cb_ShowLayers.Checked = AppConfig.Instance().ShowLayers;
            cb_ShowAttachments.Checked = AppConfig.Instance().ShowAttachments;
            cb_ShowAnnotations.Checked = AppConfig.Instance().ShowAnnotations;
            cb_ShowFormFields.Checked = AppConfig.Instance().ShowFormFields;
            cb_ShowHistory.Checked = AppConfig.Instance().ShowHistory;
            cb_ShowNotes.Checked = AppConfig.Instance().ShowNotes;
            cb_ShowTooltips.Checked = AppConfig.Instance().ShowTooltips;
            cb_ShowRecentList.Checked = AppConfig.Instance().ShowRecentList;
            cb_ShowFavorites.Checked = AppConfig.Instance().ShowFavorites;
            cb_ShowStatusIcons.Checked = AppConfig.Instance().ShowStatusIcons;
            cb_ShowFilters.Checked = AppConfig.Instance().ShowFilters;
            cb_ShowGroupings.Checked = AppConfig.Instance().ShowGroupings;
            cb_ShowSummary.Checked = AppConfig.Instance().ShowSummary;
            cb_ShowDebugPanel.Checked = AppConfig.Instance().ShowDebugPanel;
            cb_ShowAuditPanel.Checked = AppConfig.Instance().ShowAuditPanel;
            cb_ShowHelpPanel.Checked = AppConfig.Instance().ShowHelpPanel;
            cb_ShowNavigator.Checked = AppConfig.Instance().ShowNavigator;
            cb_ShowPropertyGrid.Checked = AppConfig.Instance().ShowPropertyGrid;
            cb_ShowLogPanel.Checked = AppConfig.Instance().ShowLogPanel;
            cb_AllowMultiSelect.Checked = AppConfig.Instance().AllowMultiSelect;
            cb_AllowDragDrop.Checked = AppConfig.Instance().AllowDragDrop;
            cb_AllowInlineEdit.Checked = AppConfig.Instance().AllowInlineEdit;
            cb_AllowUndo.Checked = AppConfig.Instance().AllowUndo;
            cb_AllowRedo.Checked = AppConfig.Instance().AllowRedo;
            cb_AllowExport.Checked = AppConfig.Instance().AllowExport;
            cb_AllowImport.Checked = AppConfig.Instance().AllowImport;
            cb_AllowPrint.Checked = AppConfig.Instance().AllowPrint;
            cb_AllowCopy.Checked = AppConfig.Instance().AllowCopy;
            cb_AllowPaste.Checked = AppConfig.Instance().AllowPaste;
            cb_AllowDelete.Checked = AppConfig.Instance().AllowDelete;
            cb_RequireSignature.Checked = AppConfig.Instance().RequireSignature;
            cb_RequireStamp.Checked = AppConfig.Instance().RequireStamp;
            cb_RequireApproval.Checked = AppConfig.Instance().RequireApproval;
            cb_RequireReview.Checked = AppConfig.Instance().RequireReview;
            cb_RequireArchive.Checked = AppConfig.Instance().RequireArchive;
            cb_AllowRemoteSync.Checked = AppConfig.Instance().AllowRemoteSync;
            cb_AllowOfflineMode.Checked = AppConfig.Instance().AllowOfflineMode;
            cb_AllowAutoBackup.Checked = AppConfig.Instance().AllowAutoBackup;
            cb_AllowAutoUpdate.Checked = AppConfig.Instance().AllowAutoUpdate;
            cb_AllowTelemetry.Checked = AppConfig.Instance().AllowTelemetry;
            cb_ShowLegacyPanel.Checked = AppConfig.Instance().ShowLegacyPanel;
            cb_UseDarkTheme.Checked = AppConfig.Instance().UseDarkTheme;
            cb_UseCompactLayout.Checked = AppConfig.Instance().UseCompactLayout;
            cb_ShowHeaderRow.Checked = AppConfig.Instance().ShowHeaderRow;
            cb_ShowFooterRow.Checked = AppConfig.Instance().ShowFooterRow;
            cb_ShowGridLines.Checked = AppConfig.Instance().ShowGridLines;
            cb_ShowColumnHeaders.Checked = AppConfig.Instance().ShowColumnHeaders;
            cb_ShowBookmarks.Checked = AppConfig.Instance().ShowBookmarks;
            // Comes last because its exceptions are swallowed, and a missing image should not stop
            // the settings from showing.
            Images_LoadSnapShot();
        }

        /// <summary>
        /// Gives all twelve help icons the same image, loaded through the key from
        /// StringTable.InfoIconKey(). LoadIcon is called once per icon rather than once and reused.
        /// </summary>
        private void Images_LoadSnapShot()
        {
            // A single try covers all twelve assignments. If any LoadIcon call throws, the icons
            // after it keep no image, the empty catch hides the error, and the form still opens.
            try {
                generalHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                displayHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                inputHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                editingHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                workflowHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                behaviorHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                generalHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                displayHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                inputHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                editingHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                workflowHelpIcon2.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
                behaviorHelpIcon1.Image = ImageResources.LoadIcon(StringTable.InfoIconKey());
            }catch{}
        }

        /// <summary>
        /// Copies each checkbox state into the AppConfig singleton, then reports the change. It has
        /// no validation or checks between related settings, such as undo and redo, so every
        /// combination is accepted as set. The dialog then closes through btnOk's DialogResult.OK,
        /// which is also the AcceptButton, so pressing Enter on the form follows the same path.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Each assignment takes effect on the singleton at once. Other code reading AppConfig
            // between these lines could see a mix of old and new values.
            AppConfig.Instance().ShowLayers = cb_ShowLayers.Checked;
            AppConfig.Instance().ShowAttachments = cb_ShowAttachments.Checked;
            AppConfig.Instance().ShowAnnotations = cb_ShowAnnotations.Checked;
            AppConfig.Instance().ShowFormFields = cb_ShowFormFields.Checked;
            AppConfig.Instance().ShowHistory = cb_ShowHistory.Checked;
            AppConfig.Instance().ShowNotes = cb_ShowNotes.Checked;
            AppConfig.Instance().ShowTooltips = cb_ShowTooltips.Checked;
            AppConfig.Instance().ShowRecentList = cb_ShowRecentList.Checked;
            AppConfig.Instance().ShowFavorites = cb_ShowFavorites.Checked;
            AppConfig.Instance().ShowStatusIcons = cb_ShowStatusIcons.Checked;
            AppConfig.Instance().ShowFilters = cb_ShowFilters.Checked;
            AppConfig.Instance().ShowGroupings = cb_ShowGroupings.Checked;
            AppConfig.Instance().ShowSummary = cb_ShowSummary.Checked;
            AppConfig.Instance().ShowDebugPanel = cb_ShowDebugPanel.Checked;
            AppConfig.Instance().ShowAuditPanel = cb_ShowAuditPanel.Checked;
            AppConfig.Instance().ShowHelpPanel = cb_ShowHelpPanel.Checked;
            AppConfig.Instance().ShowNavigator = cb_ShowNavigator.Checked;
            AppConfig.Instance().ShowPropertyGrid = cb_ShowPropertyGrid.Checked;
            AppConfig.Instance().ShowLogPanel = cb_ShowLogPanel.Checked;
            AppConfig.Instance().AllowMultiSelect = cb_AllowMultiSelect.Checked;
            AppConfig.Instance().AllowDragDrop = cb_AllowDragDrop.Checked;
            AppConfig.Instance().AllowInlineEdit = cb_AllowInlineEdit.Checked;
            AppConfig.Instance().AllowUndo = cb_AllowUndo.Checked;
            AppConfig.Instance().AllowRedo = cb_AllowRedo.Checked;
            AppConfig.Instance().AllowExport = cb_AllowExport.Checked;
            AppConfig.Instance().AllowImport = cb_AllowImport.Checked;
            AppConfig.Instance().AllowPrint = cb_AllowPrint.Checked;
            AppConfig.Instance().AllowCopy = cb_AllowCopy.Checked;
            AppConfig.Instance().AllowPaste = cb_AllowPaste.Checked;
            AppConfig.Instance().AllowDelete = cb_AllowDelete.Checked;
            AppConfig.Instance().RequireSignature = cb_RequireSignature.Checked;
            AppConfig.Instance().RequireStamp = cb_RequireStamp.Checked;
            AppConfig.Instance().RequireApproval = cb_RequireApproval.Checked;
            AppConfig.Instance().RequireReview = cb_RequireReview.Checked;
            AppConfig.Instance().RequireArchive = cb_RequireArchive.Checked;
            AppConfig.Instance().AllowRemoteSync = cb_AllowRemoteSync.Checked;
            AppConfig.Instance().AllowOfflineMode = cb_AllowOfflineMode.Checked;
            AppConfig.Instance().AllowAutoBackup = cb_AllowAutoBackup.Checked;
            AppConfig.Instance().AllowAutoUpdate = cb_AllowAutoUpdate.Checked;
            AppConfig.Instance().AllowTelemetry = cb_AllowTelemetry.Checked;
            AppConfig.Instance().ShowLegacyPanel = cb_ShowLegacyPanel.Checked;
            AppConfig.Instance().UseDarkTheme = cb_UseDarkTheme.Checked;
            AppConfig.Instance().UseCompactLayout = cb_UseCompactLayout.Checked;
            AppConfig.Instance().ShowHeaderRow = cb_ShowHeaderRow.Checked;
            AppConfig.Instance().ShowFooterRow = cb_ShowFooterRow.Checked;
            AppConfig.Instance().ShowGridLines = cb_ShowGridLines.Checked;
            AppConfig.Instance().ShowColumnHeaders = cb_ShowColumnHeaders.Checked;
            AppConfig.Instance().ShowBookmarks = cb_ShowBookmarks.Checked;
            // Called only after all the properties are assigned, so whatever ControlPersonCache
            // does with SettingsChanged sees the complete new set of values. It passes three empty
            // strings along with the code.
            ControlPersonCache.Instance().QueueSave(string.Empty, string.Empty, string.Empty, DocumentCode.SettingsChanged);
        }

        /// <summary>
        /// Hooked to MouseLeave on the ten help icons that have click handlers. It hides any
        /// tooltip that pb_click_mouse opened, so the text does not stay up for the full ten
        /// seconds after the pointer leaves.
        /// </summary>
        private void pb_tt_mouse_leave(object sender, EventArgs e)
        {
            toolTip1.Hide(this);
        }

        /// <summary>
        /// Shows the clicked icon's tooltip on demand, rather than waiting for the normal hover
        /// delay.
        /// </summary>
        private void pb_click_mouse(object sender, MouseEventArgs e)
        {
            // Right and middle clicks are ignored, so only the left button shows help.
            if (e.Button != MouseButtons.Left) {
                return;
            }

            try
            {
                // A null sender gives null here and returns. A sender that is not a Control throws
                // InvalidCastException, which the empty catch below swallows.
                var pb = (Control)sender;
                if (pb == null) return;

                // Icons with no tooltip text set return without showing anything.
                var tt = toolTip1.GetToolTip(pb);
                if (string.IsNullOrEmpty(tt)) return;

                // Hiding first lets repeated clicks restart the display at the new mouse position
                // instead of leaving the old balloon in place.
                toolTip1.Hide(this);
                // The popup appears 10 pixels right of and below the click point, relative to the
                // icon, and stays for 10000 ms (ten seconds). For example, a click at (4, 6)
                // inside a 16×16 icon shows the text at (14, 16).
                toolTip1.Show(tt, pb, e.X + 10, e.Y + 10, 10000);
            }
            catch { }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only on an explicit Dispose(true), not when called
            // from a finalizer.
            if (disposing)
            {
                // components can be null if InitializeComponent never ran, for example when the
                // constructor failed first.
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Always called, whatever the value of disposing, so the Form base class can release
            // its own window and controls.
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tp1 = new System.Windows.Forms.TabPage();
            this.cb_ShowTooltips = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowHistory = new System.Windows.Forms.CheckBox();
            this.generalHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel2 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowLayers = new System.Windows.Forms.CheckBox();
            this.generalHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.cb_ShowNotes = new System.Windows.Forms.CheckBox();
            this.cb_ShowFormFields = new System.Windows.Forms.CheckBox();
            this.cb_ShowAttachments = new System.Windows.Forms.CheckBox();
            this.cb_ShowAnnotations = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.tp2 = new System.Windows.Forms.TabPage();
            this.cb_ShowRecentList = new System.Windows.Forms.CheckBox();
            this.displayHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.cb_ShowSummary = new System.Windows.Forms.CheckBox();
            this.cb_ShowGroupings = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowFilters = new System.Windows.Forms.CheckBox();
            this.displayHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel4 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowFavorites = new System.Windows.Forms.CheckBox();
            this.cb_ShowStatusIcons = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.tp3 = new System.Windows.Forms.TabPage();
            this.cb_ShowDebugPanel = new System.Windows.Forms.CheckBox();
            this.cb_ShowPropertyGrid = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel5 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowLogPanel = new System.Windows.Forms.CheckBox();
            this.inputHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel6 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowHelpPanel = new System.Windows.Forms.CheckBox();
            this.inputHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.cb_ShowAuditPanel = new System.Windows.Forms.CheckBox();
            this.cb_ShowNavigator = new System.Windows.Forms.CheckBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tp4 = new System.Windows.Forms.TabPage();
            this.cb_AllowRedo = new System.Windows.Forms.CheckBox();
            this.cb_AllowUndo = new System.Windows.Forms.CheckBox();
            this.cb_AllowInlineEdit = new System.Windows.Forms.CheckBox();
            this.cb_AllowDragDrop = new System.Windows.Forms.CheckBox();
            this.cb_AllowMultiSelect = new System.Windows.Forms.CheckBox();
            this.cb_AllowImport = new System.Windows.Forms.CheckBox();
            this.editingHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.cb_AllowPaste = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel7 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_AllowDelete = new System.Windows.Forms.CheckBox();
            this.editingHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel8 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_AllowPrint = new System.Windows.Forms.CheckBox();
            this.cb_AllowExport = new System.Windows.Forms.CheckBox();
            this.cb_AllowCopy = new System.Windows.Forms.CheckBox();
            this.label4 = new System.Windows.Forms.Label();
            this.tp5 = new System.Windows.Forms.TabPage();
            this.cb_ShowColumnHeaders = new System.Windows.Forms.CheckBox();
            this.cb_ShowGridLines = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel9 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowFooterRow = new System.Windows.Forms.CheckBox();
            this.behaviorHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel10 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_UseDarkTheme = new System.Windows.Forms.CheckBox();
            this.behaviorHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.cb_UseCompactLayout = new System.Windows.Forms.CheckBox();
            this.cb_ShowHeaderRow = new System.Windows.Forms.CheckBox();
            this.label5 = new System.Windows.Forms.Label();
            this.tp6 = new System.Windows.Forms.TabPage();
            this.label6 = new System.Windows.Forms.Label();
            this.cb_ShowBookmarks = new System.Windows.Forms.CheckBox();
            this.tp7 = new System.Windows.Forms.TabPage();
            this.cb_RequireArchive = new System.Windows.Forms.CheckBox();
            this.cb_RequireReview = new System.Windows.Forms.CheckBox();
            this.cb_RequireApproval = new System.Windows.Forms.CheckBox();
            this.cb_RequireStamp = new System.Windows.Forms.CheckBox();
            this.cb_RequireSignature = new System.Windows.Forms.CheckBox();
            this.cb_AllowOfflineMode = new System.Windows.Forms.CheckBox();
            this.workflowHelpIcon1 = new System.Windows.Forms.PictureBox();
            this.cb_AllowTelemetry = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel11 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_ShowLegacyPanel = new System.Windows.Forms.CheckBox();
            this.workflowHelpIcon2 = new System.Windows.Forms.PictureBox();
            this.flowLayoutPanel12 = new System.Windows.Forms.FlowLayoutPanel();
            this.cb_AllowAutoBackup = new System.Windows.Forms.CheckBox();
            this.cb_AllowRemoteSync = new System.Windows.Forms.CheckBox();
            this.cb_AllowAutoUpdate = new System.Windows.Forms.CheckBox();
            this.label7 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnOk = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.panel1.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tp1.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.generalHelpIcon1)).BeginInit();
            this.flowLayoutPanel2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.generalHelpIcon2)).BeginInit();
            this.tp2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.displayHelpIcon1)).BeginInit();
            this.flowLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.displayHelpIcon2)).BeginInit();
            this.tp3.SuspendLayout();
            this.flowLayoutPanel5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputHelpIcon1)).BeginInit();
            this.flowLayoutPanel6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputHelpIcon2)).BeginInit();
            this.tp4.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.editingHelpIcon1)).BeginInit();
            this.flowLayoutPanel7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.editingHelpIcon2)).BeginInit();
            this.flowLayoutPanel8.SuspendLayout();
            this.tp5.SuspendLayout();
            this.flowLayoutPanel9.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.behaviorHelpIcon1)).BeginInit();
            this.flowLayoutPanel10.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.behaviorHelpIcon2)).BeginInit();
            this.tp6.SuspendLayout();
            this.tp7.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.workflowHelpIcon1)).BeginInit();
            this.flowLayoutPanel11.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.workflowHelpIcon2)).BeginInit();
            this.flowLayoutPanel12.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            //
            // panel1
            //
            this.panel1.Controls.Add(this.tabControl1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = StringTable.OptionsPanelName();
            this.panel1.Size = new System.Drawing.Size(528, 325);
            this.panel1.TabIndex = 0;
            //
            // tabControl1
            //
            this.tabControl1.Controls.Add(this.tp1);
            this.tabControl1.Controls.Add(this.tp2);
            this.tabControl1.Controls.Add(this.tp3);
            this.tabControl1.Controls.Add(this.tp4);
            this.tabControl1.Controls.Add(this.tp5);
            this.tabControl1.Controls.Add(this.tp6);
            this.tabControl1.Controls.Add(this.tp7);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = StringTable.OptionsTabControlName();
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(528, 325);
            this.tabControl1.TabIndex = 0;
            //
            // tp1
            //
            this.tp1.BackColor = System.Drawing.SystemColors.Control;
            this.tp1.Controls.Add(this.cb_ShowTooltips);
            this.tp1.Controls.Add(this.flowLayoutPanel1);
            this.tp1.Controls.Add(this.flowLayoutPanel2);
            this.tp1.Controls.Add(this.cb_ShowNotes);
            this.tp1.Controls.Add(this.cb_ShowFormFields);
            this.tp1.Controls.Add(this.cb_ShowAttachments);
            this.tp1.Controls.Add(this.cb_ShowAnnotations);
            this.tp1.Controls.Add(this.label1);
            this.tp1.Location = new System.Drawing.Point(4, 22);
            this.tp1.Name = StringTable.OptionsGeneralTabName();
            this.tp1.Padding = new System.Windows.Forms.Padding(3);
            this.tp1.Size = new System.Drawing.Size(520, 299);
            this.tp1.TabIndex = 0;
            this.tp1.Text = StringTable.LocalText494();
            //
            // cb_ShowTooltips
            //
            this.cb_ShowTooltips.AutoSize = true;
            this.cb_ShowTooltips.Location = new System.Drawing.Point(28, 153);
            this.cb_ShowTooltips.Name = StringTable.OptionsShowTooltipsName();
            this.cb_ShowTooltips.Size = new System.Drawing.Size(239, 17);
            this.cb_ShowTooltips.TabIndex = 13;
            this.cb_ShowTooltips.Text = StringTable.OptionsCaption1();
            this.cb_ShowTooltips.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel1
            //
            this.flowLayoutPanel1.Controls.Add(this.cb_ShowHistory);
            this.flowLayoutPanel1.Controls.Add(this.generalHelpIcon1);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(25, 175);
            this.flowLayoutPanel1.Name = StringTable.OptionsFlowPanel1Name();
            this.flowLayoutPanel1.Size = new System.Drawing.Size(285, 20);
            this.flowLayoutPanel1.TabIndex = 12;
            //
            // cb_ShowHistory
            //
            this.cb_ShowHistory.AutoSize = true;
            this.cb_ShowHistory.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowHistory.Name = StringTable.OptionsShowHistoryName();
            this.cb_ShowHistory.Size = new System.Drawing.Size(95, 17);
            this.cb_ShowHistory.TabIndex = 6;
            this.cb_ShowHistory.Text = StringTable.OptionsCaption2();
            this.cb_ShowHistory.UseVisualStyleBackColor = true;
            //
            // generalHelpIcon1
            //
            this.generalHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.generalHelpIcon1.Location = new System.Drawing.Point(101, 0);
            this.generalHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.generalHelpIcon1.Name = StringTable.OptionsGeneralHelpIcon1Name();
            this.generalHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.generalHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.generalHelpIcon1.TabIndex = 50;
            this.generalHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.generalHelpIcon1, StringTable.OptionsTooltip1());
            this.generalHelpIcon1.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.generalHelpIcon1.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // flowLayoutPanel2
            //
            this.flowLayoutPanel2.Controls.Add(this.cb_ShowLayers);
            this.flowLayoutPanel2.Controls.Add(this.generalHelpIcon2);
            this.flowLayoutPanel2.Location = new System.Drawing.Point(25, 106);
            this.flowLayoutPanel2.Name = StringTable.OptionsFlowPanel2Name();
            this.flowLayoutPanel2.Size = new System.Drawing.Size(285, 20);
            this.flowLayoutPanel2.TabIndex = 11;
            //
            // cb_ShowLayers
            //
            this.cb_ShowLayers.AutoSize = true;
            this.cb_ShowLayers.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowLayers.Name = StringTable.OptionsShowLayersName();
            this.cb_ShowLayers.Size = new System.Drawing.Size(148, 17);
            this.cb_ShowLayers.TabIndex = 4;
            this.cb_ShowLayers.Text = StringTable.OptionsCaption3();
            this.cb_ShowLayers.UseVisualStyleBackColor = true;
            //
            // generalHelpIcon2
            //
            this.generalHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.generalHelpIcon2.Location = new System.Drawing.Point(154, 0);
            this.generalHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.generalHelpIcon2.Name = StringTable.OptionsGeneralHelpIcon2Name();
            this.generalHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.generalHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.generalHelpIcon2.TabIndex = 48;
            this.generalHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.generalHelpIcon2, StringTable.OptionsTooltip2());
            this.generalHelpIcon2.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.generalHelpIcon2.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // cb_ShowNotes
            //
            this.cb_ShowNotes.AutoSize = true;
            this.cb_ShowNotes.Location = new System.Drawing.Point(28, 61);
            this.cb_ShowNotes.Name = StringTable.OptionsShowNotesName();
            this.cb_ShowNotes.Size = new System.Drawing.Size(93, 17);
            this.cb_ShowNotes.TabIndex = 10;
            this.cb_ShowNotes.Text = StringTable.OptionsCaption4();
            this.cb_ShowNotes.UseVisualStyleBackColor = true;
            //
            // cb_ShowFormFields
            //
            this.cb_ShowFormFields.AutoSize = true;
            this.cb_ShowFormFields.Location = new System.Drawing.Point(28, 38);
            this.cb_ShowFormFields.Name = StringTable.OptionsShowFormFieldsName();
            this.cb_ShowFormFields.Size = new System.Drawing.Size(143, 17);
            this.cb_ShowFormFields.TabIndex = 9;
            this.cb_ShowFormFields.Text = StringTable.OptionsCaption5();
            this.cb_ShowFormFields.UseVisualStyleBackColor = true;
            //
            // cb_ShowAttachments
            //
            this.cb_ShowAttachments.AutoSize = true;
            this.cb_ShowAttachments.Location = new System.Drawing.Point(28, 130);
            this.cb_ShowAttachments.Name = StringTable.OptionsShowAttachmentsName();
            this.cb_ShowAttachments.Size = new System.Drawing.Size(146, 17);
            this.cb_ShowAttachments.TabIndex = 4;
            this.cb_ShowAttachments.Text = StringTable.OptionsCaption6();
            this.cb_ShowAttachments.UseVisualStyleBackColor = true;
            //
            // cb_ShowAnnotations
            //
            this.cb_ShowAnnotations.AutoSize = true;
            this.cb_ShowAnnotations.Location = new System.Drawing.Point(28, 84);
            this.cb_ShowAnnotations.Name = StringTable.OptionsShowAnnotationsName();
            this.cb_ShowAnnotations.Size = new System.Drawing.Size(134, 17);
            this.cb_ShowAnnotations.TabIndex = 1;
            this.cb_ShowAnnotations.Text = StringTable.OptionsCaption7();
            this.cb_ShowAnnotations.UseVisualStyleBackColor = true;
            //
            // label1
            //
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 13);
            this.label1.Name = StringTable.Label1Name();
            this.label1.Size = new System.Drawing.Size(274, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = StringTable.OptionsHeaderText();
            //
            // tp2
            //
            this.tp2.BackColor = System.Drawing.SystemColors.Control;
            this.tp2.Controls.Add(this.cb_ShowRecentList);
            this.tp2.Controls.Add(this.displayHelpIcon1);
            this.tp2.Controls.Add(this.cb_ShowSummary);
            this.tp2.Controls.Add(this.cb_ShowGroupings);
            this.tp2.Controls.Add(this.flowLayoutPanel3);
            this.tp2.Controls.Add(this.flowLayoutPanel4);
            this.tp2.Controls.Add(this.cb_ShowFavorites);
            this.tp2.Controls.Add(this.cb_ShowStatusIcons);
            this.tp2.Controls.Add(this.label2);
            this.tp2.Location = new System.Drawing.Point(4, 22);
            this.tp2.Name = StringTable.OptionsDisplayTabName();
            this.tp2.Padding = new System.Windows.Forms.Padding(3);
            this.tp2.Size = new System.Drawing.Size(520, 299);
            this.tp2.TabIndex = 1;
            this.tp2.Text = StringTable.LocalText495();
            //
            // cb_ShowRecentList
            //
            this.cb_ShowRecentList.AutoSize = true;
            this.cb_ShowRecentList.Location = new System.Drawing.Point(31, 85);
            this.cb_ShowRecentList.Name = StringTable.OptionsShowRecentListName();
            this.cb_ShowRecentList.Size = new System.Drawing.Size(148, 17);
            this.cb_ShowRecentList.TabIndex = 50;
            this.cb_ShowRecentList.Text = StringTable.OptionsCaption3();
            this.cb_ShowRecentList.UseVisualStyleBackColor = true;
            //
            // displayHelpIcon1
            //
            this.displayHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.displayHelpIcon1.Location = new System.Drawing.Point(182, 82);
            this.displayHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.displayHelpIcon1.Name = StringTable.OptionsDisplayHelpIcon1Name();
            this.displayHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.displayHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.displayHelpIcon1.TabIndex = 49;
            this.displayHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.displayHelpIcon1, StringTable.OptionsTooltip2());
            this.displayHelpIcon1.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.displayHelpIcon1.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // cb_ShowSummary
            //
            this.cb_ShowSummary.AutoSize = true;
            this.cb_ShowSummary.Location = new System.Drawing.Point(31, 59);
            this.cb_ShowSummary.Name = StringTable.OptionsShowSummaryName();
            this.cb_ShowSummary.Size = new System.Drawing.Size(255, 17);
            this.cb_ShowSummary.TabIndex = 15;
            this.cb_ShowSummary.Text = StringTable.OptionsCaption8();
            this.cb_ShowSummary.UseVisualStyleBackColor = true;
            //
            // cb_ShowGroupings
            //
            this.cb_ShowGroupings.AutoSize = true;
            this.cb_ShowGroupings.Location = new System.Drawing.Point(31, 129);
            this.cb_ShowGroupings.Name = StringTable.OptionsShowGroupingsName();
            this.cb_ShowGroupings.Size = new System.Drawing.Size(239, 17);
            this.cb_ShowGroupings.TabIndex = 14;
            this.cb_ShowGroupings.Text = StringTable.OptionsCaption1();
            this.cb_ShowGroupings.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel3
            //
            this.flowLayoutPanel3.Controls.Add(this.cb_ShowFilters);
            this.flowLayoutPanel3.Controls.Add(this.displayHelpIcon2);
            this.flowLayoutPanel3.Location = new System.Drawing.Point(28, 151);
            this.flowLayoutPanel3.Name = StringTable.OptionsFlowPanel3Name();
            this.flowLayoutPanel3.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel3.TabIndex = 13;
            //
            // cb_ShowFilters
            //
            this.cb_ShowFilters.AutoSize = true;
            this.cb_ShowFilters.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowFilters.Name = StringTable.OptionsShowFiltersName();
            this.cb_ShowFilters.Size = new System.Drawing.Size(95, 17);
            this.cb_ShowFilters.TabIndex = 52;
            this.cb_ShowFilters.Text = StringTable.OptionsCaption2();
            this.cb_ShowFilters.UseVisualStyleBackColor = true;
            //
            // displayHelpIcon2
            //
            this.displayHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.displayHelpIcon2.Location = new System.Drawing.Point(101, 0);
            this.displayHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.displayHelpIcon2.Name = StringTable.OptionsDisplayHelpIcon2Name();
            this.displayHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.displayHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.displayHelpIcon2.TabIndex = 51;
            this.displayHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.displayHelpIcon2, StringTable.OptionsTooltip1());
            this.displayHelpIcon2.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.displayHelpIcon2.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // flowLayoutPanel4
            //
            this.flowLayoutPanel4.Location = new System.Drawing.Point(28, 82);
            this.flowLayoutPanel4.Name = StringTable.OptionsFlowPanel4Name();
            this.flowLayoutPanel4.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel4.TabIndex = 12;
            //
            // cb_ShowFavorites
            //
            this.cb_ShowFavorites.AutoSize = true;
            this.cb_ShowFavorites.Location = new System.Drawing.Point(31, 106);
            this.cb_ShowFavorites.Name = StringTable.OptionsShowFavoritesName();
            this.cb_ShowFavorites.Size = new System.Drawing.Size(146, 17);
            this.cb_ShowFavorites.TabIndex = 10;
            this.cb_ShowFavorites.Text = StringTable.OptionsCaption6();
            this.cb_ShowFavorites.UseVisualStyleBackColor = true;
            //
            // cb_ShowStatusIcons
            //
            this.cb_ShowStatusIcons.AutoSize = true;
            this.cb_ShowStatusIcons.Location = new System.Drawing.Point(31, 36);
            this.cb_ShowStatusIcons.Name = StringTable.OptionsShowStatusIconsName();
            this.cb_ShowStatusIcons.Size = new System.Drawing.Size(134, 17);
            this.cb_ShowStatusIcons.TabIndex = 7;
            this.cb_ShowStatusIcons.Text = StringTable.OptionsCaption7();
            this.cb_ShowStatusIcons.UseVisualStyleBackColor = true;
            //
            // label2
            //
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 13);
            this.label2.Name = StringTable.CachedString938();
            this.label2.Size = new System.Drawing.Size(274, 13);
            this.label2.TabIndex = 6;
            this.label2.Text = StringTable.OptionsHeaderText();
            //
            // tp3
            //
            this.tp3.BackColor = System.Drawing.SystemColors.Control;
            this.tp3.Controls.Add(this.cb_ShowDebugPanel);
            this.tp3.Controls.Add(this.cb_ShowPropertyGrid);
            this.tp3.Controls.Add(this.flowLayoutPanel5);
            this.tp3.Controls.Add(this.flowLayoutPanel6);
            this.tp3.Controls.Add(this.cb_ShowAuditPanel);
            this.tp3.Controls.Add(this.cb_ShowNavigator);
            this.tp3.Controls.Add(this.label3);
            this.tp3.Location = new System.Drawing.Point(4, 22);
            this.tp3.Name = StringTable.OptionsInputTabName();
            this.tp3.Size = new System.Drawing.Size(520, 299);
            this.tp3.TabIndex = 2;
            this.tp3.Text = StringTable.LocalText594();
            //
            // cb_ShowDebugPanel
            //
            this.cb_ShowDebugPanel.AutoSize = true;
            this.cb_ShowDebugPanel.Location = new System.Drawing.Point(30, 37);
            this.cb_ShowDebugPanel.Name = StringTable.OptionsShowDebugPanelName();
            this.cb_ShowDebugPanel.Size = new System.Drawing.Size(168, 17);
            this.cb_ShowDebugPanel.TabIndex = 19;
            this.cb_ShowDebugPanel.Text = StringTable.OptionsCaption9();
            this.cb_ShowDebugPanel.UseVisualStyleBackColor = true;
            //
            // cb_ShowPropertyGrid
            //
            this.cb_ShowPropertyGrid.AutoSize = true;
            this.cb_ShowPropertyGrid.Location = new System.Drawing.Point(30, 129);
            this.cb_ShowPropertyGrid.Name = StringTable.OptionsShowPropertyGridName();
            this.cb_ShowPropertyGrid.Size = new System.Drawing.Size(239, 17);
            this.cb_ShowPropertyGrid.TabIndex = 18;
            this.cb_ShowPropertyGrid.Text = StringTable.OptionsCaption1();
            this.cb_ShowPropertyGrid.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel5
            //
            this.flowLayoutPanel5.Controls.Add(this.cb_ShowLogPanel);
            this.flowLayoutPanel5.Controls.Add(this.inputHelpIcon1);
            this.flowLayoutPanel5.Location = new System.Drawing.Point(27, 151);
            this.flowLayoutPanel5.Name = StringTable.OptionsFlowPanel5Name();
            this.flowLayoutPanel5.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel5.TabIndex = 17;
            //
            // cb_ShowLogPanel
            //
            this.cb_ShowLogPanel.AutoSize = true;
            this.cb_ShowLogPanel.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowLogPanel.Name = StringTable.OptionsShowLogPanelName();
            this.cb_ShowLogPanel.Size = new System.Drawing.Size(95, 17);
            this.cb_ShowLogPanel.TabIndex = 52;
            this.cb_ShowLogPanel.Text = StringTable.OptionsCaption2();
            this.cb_ShowLogPanel.UseVisualStyleBackColor = true;
            //
            // inputHelpIcon1
            //
            this.inputHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.inputHelpIcon1.Location = new System.Drawing.Point(101, 0);
            this.inputHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.inputHelpIcon1.Name = StringTable.OptionsInputHelpIcon1Name();
            this.inputHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.inputHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.inputHelpIcon1.TabIndex = 51;
            this.inputHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.inputHelpIcon1, StringTable.OptionsTooltip1());
            this.inputHelpIcon1.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.inputHelpIcon1.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // flowLayoutPanel6
            //
            this.flowLayoutPanel6.Controls.Add(this.cb_ShowHelpPanel);
            this.flowLayoutPanel6.Controls.Add(this.inputHelpIcon2);
            this.flowLayoutPanel6.Location = new System.Drawing.Point(27, 82);
            this.flowLayoutPanel6.Name = StringTable.OptionsFlowPanel6Name();
            this.flowLayoutPanel6.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel6.TabIndex = 16;
            //
            // cb_ShowHelpPanel
            //
            this.cb_ShowHelpPanel.AutoSize = true;
            this.cb_ShowHelpPanel.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowHelpPanel.Name = StringTable.OptionsShowHelpPanelName();
            this.cb_ShowHelpPanel.Size = new System.Drawing.Size(148, 17);
            this.cb_ShowHelpPanel.TabIndex = 50;
            this.cb_ShowHelpPanel.Text = StringTable.OptionsCaption3();
            this.cb_ShowHelpPanel.UseVisualStyleBackColor = true;
            //
            // inputHelpIcon2
            //
            this.inputHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.inputHelpIcon2.Location = new System.Drawing.Point(154, 0);
            this.inputHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.inputHelpIcon2.Name = StringTable.OptionsInputHelpIcon2Name();
            this.inputHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.inputHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.inputHelpIcon2.TabIndex = 49;
            this.inputHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.inputHelpIcon2, StringTable.OptionsTooltip2());
            this.inputHelpIcon2.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.inputHelpIcon2.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // cb_ShowAuditPanel
            //
            this.cb_ShowAuditPanel.AutoSize = true;
            this.cb_ShowAuditPanel.Location = new System.Drawing.Point(30, 60);
            this.cb_ShowAuditPanel.Name = StringTable.OptionsShowAuditPanelName();
            this.cb_ShowAuditPanel.Size = new System.Drawing.Size(143, 17);
            this.cb_ShowAuditPanel.TabIndex = 15;
            this.cb_ShowAuditPanel.Text = StringTable.OptionsCaption5();
            this.cb_ShowAuditPanel.UseVisualStyleBackColor = true;
            //
            // cb_ShowNavigator
            //
            this.cb_ShowNavigator.AutoSize = true;
            this.cb_ShowNavigator.Location = new System.Drawing.Point(30, 106);
            this.cb_ShowNavigator.Name = StringTable.OptionsShowNavigatorName();
            this.cb_ShowNavigator.Size = new System.Drawing.Size(146, 17);
            this.cb_ShowNavigator.TabIndex = 13;
            this.cb_ShowNavigator.Text = StringTable.OptionsCaption6();
            this.cb_ShowNavigator.UseVisualStyleBackColor = true;
            //
            // label3
            //
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 13);
            this.label3.Name = StringTable.CachedString935();
            this.label3.Size = new System.Drawing.Size(274, 13);
            this.label3.TabIndex = 10;
            this.label3.Text = StringTable.OptionsHeaderText();
            //
            // tp4
            //
            this.tp4.BackColor = System.Drawing.SystemColors.Control;
            this.tp4.Controls.Add(this.cb_AllowRedo);
            this.tp4.Controls.Add(this.cb_AllowUndo);
            this.tp4.Controls.Add(this.cb_AllowInlineEdit);
            this.tp4.Controls.Add(this.cb_AllowDragDrop);
            this.tp4.Controls.Add(this.cb_AllowMultiSelect);
            this.tp4.Controls.Add(this.cb_AllowImport);
            this.tp4.Controls.Add(this.editingHelpIcon1);
            this.tp4.Controls.Add(this.cb_AllowPaste);
            this.tp4.Controls.Add(this.flowLayoutPanel7);
            this.tp4.Controls.Add(this.flowLayoutPanel8);
            this.tp4.Controls.Add(this.cb_AllowExport);
            this.tp4.Controls.Add(this.cb_AllowCopy);
            this.tp4.Controls.Add(this.label4);
            this.tp4.Location = new System.Drawing.Point(4, 22);
            this.tp4.Name = StringTable.OptionsEditingTabName();
            this.tp4.Size = new System.Drawing.Size(520, 299);
            this.tp4.TabIndex = 3;
            this.tp4.Text = StringTable.LocalText596();
            //
            // cb_AllowRedo
            //
            this.cb_AllowRedo.AutoSize = true;
            this.cb_AllowRedo.Location = new System.Drawing.Point(30, 129);
            this.cb_AllowRedo.Name = StringTable.OptionsAllowRedoName();
            this.cb_AllowRedo.Size = new System.Drawing.Size(189, 17);
            this.cb_AllowRedo.TabIndex = 55;
            this.cb_AllowRedo.Text = StringTable.OptionsCaption10();
            this.cb_AllowRedo.UseVisualStyleBackColor = true;
            //
            // cb_AllowUndo
            //
            this.cb_AllowUndo.AutoSize = true;
            this.cb_AllowUndo.Location = new System.Drawing.Point(30, 106);
            this.cb_AllowUndo.Name = StringTable.OptionsAllowUndoName();
            this.cb_AllowUndo.Size = new System.Drawing.Size(183, 17);
            this.cb_AllowUndo.TabIndex = 54;
            this.cb_AllowUndo.Text = StringTable.OptionsCaption11();
            this.cb_AllowUndo.UseVisualStyleBackColor = true;
            //
            // cb_AllowInlineEdit
            //
            this.cb_AllowInlineEdit.AutoSize = true;
            this.cb_AllowInlineEdit.Location = new System.Drawing.Point(30, 83);
            this.cb_AllowInlineEdit.Name = StringTable.OptionsAllowInlineEditName();
            this.cb_AllowInlineEdit.Size = new System.Drawing.Size(174, 17);
            this.cb_AllowInlineEdit.TabIndex = 53;
            this.cb_AllowInlineEdit.Text = StringTable.OptionsCaption12();
            this.cb_AllowInlineEdit.UseVisualStyleBackColor = true;
            //
            // cb_AllowDragDrop
            //
            this.cb_AllowDragDrop.AutoSize = true;
            this.cb_AllowDragDrop.Location = new System.Drawing.Point(30, 60);
            this.cb_AllowDragDrop.Name = StringTable.OptionsAllowDragDropName();
            this.cb_AllowDragDrop.Size = new System.Drawing.Size(168, 17);
            this.cb_AllowDragDrop.TabIndex = 52;
            this.cb_AllowDragDrop.Text = StringTable.OptionsCaption9();
            this.cb_AllowDragDrop.UseVisualStyleBackColor = true;
            //
            // cb_AllowMultiSelect
            //
            this.cb_AllowMultiSelect.AutoSize = true;
            this.cb_AllowMultiSelect.Location = new System.Drawing.Point(30, 37);
            this.cb_AllowMultiSelect.Name = StringTable.OptionsAllowMultiSelectName();
            this.cb_AllowMultiSelect.Size = new System.Drawing.Size(111, 17);
            this.cb_AllowMultiSelect.TabIndex = 51;
            this.cb_AllowMultiSelect.Text = StringTable.OptionsCaption13();
            this.cb_AllowMultiSelect.UseVisualStyleBackColor = true;
            //
            // cb_AllowImport
            //
            this.cb_AllowImport.AutoSize = true;
            this.cb_AllowImport.Location = new System.Drawing.Point(30, 175);
            this.cb_AllowImport.Name = StringTable.OptionsAllowImportName();
            this.cb_AllowImport.Size = new System.Drawing.Size(143, 17);
            this.cb_AllowImport.TabIndex = 50;
            this.cb_AllowImport.Text = StringTable.OptionsCaption5();
            this.cb_AllowImport.UseVisualStyleBackColor = true;
            //
            // editingHelpIcon1
            //
            this.editingHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.editingHelpIcon1.Location = new System.Drawing.Point(179, 195);
            this.editingHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.editingHelpIcon1.Name = StringTable.OptionsEditingHelpIcon1Name();
            this.editingHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.editingHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.editingHelpIcon1.TabIndex = 49;
            this.editingHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.editingHelpIcon1, StringTable.OptionsTooltip2());
            this.editingHelpIcon1.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.editingHelpIcon1.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // cb_AllowPaste
            //
            this.cb_AllowPaste.AutoSize = true;
            this.cb_AllowPaste.Location = new System.Drawing.Point(30, 244);
            this.cb_AllowPaste.Name = StringTable.OptionsAllowPasteName();
            this.cb_AllowPaste.Size = new System.Drawing.Size(239, 17);
            this.cb_AllowPaste.TabIndex = 24;
            this.cb_AllowPaste.Text = StringTable.OptionsCaption1();
            this.cb_AllowPaste.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel7
            //
            this.flowLayoutPanel7.Controls.Add(this.cb_AllowDelete);
            this.flowLayoutPanel7.Controls.Add(this.editingHelpIcon2);
            this.flowLayoutPanel7.Location = new System.Drawing.Point(27, 266);
            this.flowLayoutPanel7.Name = StringTable.OptionsFlowPanel7Name();
            this.flowLayoutPanel7.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel7.TabIndex = 23;
            //
            // cb_AllowDelete
            //
            this.cb_AllowDelete.AutoSize = true;
            this.cb_AllowDelete.Location = new System.Drawing.Point(3, 3);
            this.cb_AllowDelete.Name = StringTable.OptionsAllowDeleteName();
            this.cb_AllowDelete.Size = new System.Drawing.Size(95, 17);
            this.cb_AllowDelete.TabIndex = 52;
            this.cb_AllowDelete.Text = StringTable.OptionsCaption2();
            this.cb_AllowDelete.UseVisualStyleBackColor = true;
            //
            // editingHelpIcon2
            //
            this.editingHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.editingHelpIcon2.Location = new System.Drawing.Point(101, 0);
            this.editingHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.editingHelpIcon2.Name = StringTable.OptionsEditingHelpIcon2Name();
            this.editingHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.editingHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.editingHelpIcon2.TabIndex = 51;
            this.editingHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.editingHelpIcon2, StringTable.OptionsTooltip1());
            this.editingHelpIcon2.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.editingHelpIcon2.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // flowLayoutPanel8
            //
            this.flowLayoutPanel8.Controls.Add(this.cb_AllowPrint);
            this.flowLayoutPanel8.Location = new System.Drawing.Point(27, 197);
            this.flowLayoutPanel8.Name = StringTable.OptionsFlowPanel8Name();
            this.flowLayoutPanel8.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel8.TabIndex = 22;
            //
            // cb_AllowPrint
            //
            this.cb_AllowPrint.AutoSize = true;
            this.cb_AllowPrint.Location = new System.Drawing.Point(3, 3);
            this.cb_AllowPrint.Name = StringTable.OptionsAllowPrintName();
            this.cb_AllowPrint.Size = new System.Drawing.Size(148, 17);
            this.cb_AllowPrint.TabIndex = 50;
            this.cb_AllowPrint.Text = StringTable.OptionsCaption3();
            this.cb_AllowPrint.UseVisualStyleBackColor = true;
            //
            // cb_AllowExport
            //
            this.cb_AllowExport.AutoSize = true;
            this.cb_AllowExport.Location = new System.Drawing.Point(30, 152);
            this.cb_AllowExport.Name = StringTable.OptionsAllowExportName();
            this.cb_AllowExport.Size = new System.Drawing.Size(199, 17);
            this.cb_AllowExport.TabIndex = 21;
            this.cb_AllowExport.Text = StringTable.OptionsCaption14();
            this.cb_AllowExport.UseVisualStyleBackColor = true;
            //
            // cb_AllowCopy
            //
            this.cb_AllowCopy.AutoSize = true;
            this.cb_AllowCopy.Location = new System.Drawing.Point(30, 221);
            this.cb_AllowCopy.Name = StringTable.OptionsAllowCopyName();
            this.cb_AllowCopy.Size = new System.Drawing.Size(146, 17);
            this.cb_AllowCopy.TabIndex = 19;
            this.cb_AllowCopy.Text = StringTable.OptionsCaption6();
            this.cb_AllowCopy.UseVisualStyleBackColor = true;
            //
            // label4
            //
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(12, 13);
            this.label4.Name = StringTable.Label4Name();
            this.label4.Size = new System.Drawing.Size(274, 13);
            this.label4.TabIndex = 16;
            this.label4.Text = StringTable.OptionsHeaderText();
            //
            // tp5
            //
            this.tp5.BackColor = System.Drawing.SystemColors.Control;
            this.tp5.Controls.Add(this.cb_ShowColumnHeaders);
            this.tp5.Controls.Add(this.cb_ShowGridLines);
            this.tp5.Controls.Add(this.flowLayoutPanel9);
            this.tp5.Controls.Add(this.flowLayoutPanel10);
            this.tp5.Controls.Add(this.cb_UseCompactLayout);
            this.tp5.Controls.Add(this.cb_ShowHeaderRow);
            this.tp5.Controls.Add(this.label5);
            this.tp5.Location = new System.Drawing.Point(4, 22);
            this.tp5.Name = StringTable.OptionsBehaviorTabName();
            this.tp5.Size = new System.Drawing.Size(520, 299);
            this.tp5.TabIndex = 4;
            this.tp5.Text = StringTable.LocalText497();
            //
            // cb_ShowColumnHeaders
            //
            this.cb_ShowColumnHeaders.AutoSize = true;
            this.cb_ShowColumnHeaders.Location = new System.Drawing.Point(31, 61);
            this.cb_ShowColumnHeaders.Name = StringTable.OptionsShowColumnHeadersName();
            this.cb_ShowColumnHeaders.Size = new System.Drawing.Size(255, 17);
            this.cb_ShowColumnHeaders.TabIndex = 27;
            this.cb_ShowColumnHeaders.Text = StringTable.OptionsCaption8();
            this.cb_ShowColumnHeaders.UseVisualStyleBackColor = true;
            //
            // cb_ShowGridLines
            //
            this.cb_ShowGridLines.AutoSize = true;
            this.cb_ShowGridLines.Location = new System.Drawing.Point(31, 131);
            this.cb_ShowGridLines.Name = StringTable.OptionsShowGridLinesName();
            this.cb_ShowGridLines.Size = new System.Drawing.Size(239, 17);
            this.cb_ShowGridLines.TabIndex = 26;
            this.cb_ShowGridLines.Text = StringTable.OptionsCaption1();
            this.cb_ShowGridLines.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel9
            //
            this.flowLayoutPanel9.Controls.Add(this.cb_ShowFooterRow);
            this.flowLayoutPanel9.Controls.Add(this.behaviorHelpIcon1);
            this.flowLayoutPanel9.Location = new System.Drawing.Point(28, 154);
            this.flowLayoutPanel9.Name = StringTable.OptionsFlowPanel9Name();
            this.flowLayoutPanel9.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel9.TabIndex = 25;
            //
            // cb_ShowFooterRow
            //
            this.cb_ShowFooterRow.AutoSize = true;
            this.cb_ShowFooterRow.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowFooterRow.Name = StringTable.OptionsShowFooterRowName();
            this.cb_ShowFooterRow.Size = new System.Drawing.Size(95, 17);
            this.cb_ShowFooterRow.TabIndex = 52;
            this.cb_ShowFooterRow.Text = StringTable.OptionsCaption2();
            this.cb_ShowFooterRow.UseVisualStyleBackColor = true;
            //
            // behaviorHelpIcon1
            //
            this.behaviorHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.behaviorHelpIcon1.Location = new System.Drawing.Point(101, 0);
            this.behaviorHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.behaviorHelpIcon1.Name = StringTable.OptionsBehaviorHelpIcon1Name();
            this.behaviorHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.behaviorHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.behaviorHelpIcon1.TabIndex = 51;
            this.behaviorHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.behaviorHelpIcon1, StringTable.OptionsTooltip3());
            this.behaviorHelpIcon1.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.behaviorHelpIcon1.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // flowLayoutPanel10
            //
            this.flowLayoutPanel10.Controls.Add(this.cb_UseDarkTheme);
            this.flowLayoutPanel10.Controls.Add(this.behaviorHelpIcon2);
            this.flowLayoutPanel10.Location = new System.Drawing.Point(28, 84);
            this.flowLayoutPanel10.Name = StringTable.OptionsFlowPanel10Name();
            this.flowLayoutPanel10.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel10.TabIndex = 24;
            //
            // cb_UseDarkTheme
            //
            this.cb_UseDarkTheme.AutoSize = true;
            this.cb_UseDarkTheme.Location = new System.Drawing.Point(3, 3);
            this.cb_UseDarkTheme.Name = StringTable.OptionsUseDarkThemeName();
            this.cb_UseDarkTheme.Size = new System.Drawing.Size(148, 17);
            this.cb_UseDarkTheme.TabIndex = 50;
            this.cb_UseDarkTheme.Text = StringTable.OptionsCaption3();
            this.cb_UseDarkTheme.UseVisualStyleBackColor = true;
            //
            // behaviorHelpIcon2
            //
            this.behaviorHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.behaviorHelpIcon2.Location = new System.Drawing.Point(154, 0);
            this.behaviorHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.behaviorHelpIcon2.Name = StringTable.OptionsBehaviorHelpIcon2Name();
            this.behaviorHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.behaviorHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.behaviorHelpIcon2.TabIndex = 49;
            this.behaviorHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.behaviorHelpIcon2, StringTable.OptionsTooltip2());
            this.behaviorHelpIcon2.MouseClick += new MouseEventHandler(this.pb_click_mouse);
            this.behaviorHelpIcon2.MouseLeave += new System.EventHandler(this.pb_tt_mouse_leave);
            //
            // cb_UseCompactLayout
            //
            this.cb_UseCompactLayout.AutoSize = true;
            this.cb_UseCompactLayout.Location = new System.Drawing.Point(31, 108);
            this.cb_UseCompactLayout.Name = StringTable.OptionsUseCompactLayoutName();
            this.cb_UseCompactLayout.Size = new System.Drawing.Size(146, 17);
            this.cb_UseCompactLayout.TabIndex = 22;
            this.cb_UseCompactLayout.Text = StringTable.OptionsCaption6();
            this.cb_UseCompactLayout.UseVisualStyleBackColor = true;
            //
            // cb_ShowHeaderRow
            //
            this.cb_ShowHeaderRow.AutoSize = true;
            this.cb_ShowHeaderRow.Location = new System.Drawing.Point(31, 38);
            this.cb_ShowHeaderRow.Name = StringTable.OptionsShowHeaderRowName();
            this.cb_ShowHeaderRow.Size = new System.Drawing.Size(134, 17);
            this.cb_ShowHeaderRow.TabIndex = 20;
            this.cb_ShowHeaderRow.Text = StringTable.OptionsCaption7();
            this.cb_ShowHeaderRow.UseVisualStyleBackColor = true;
            //
            // label5
            //
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(12, 13);
            this.label5.Name = StringTable.Label5Name();
            this.label5.Size = new System.Drawing.Size(274, 13);
            this.label5.TabIndex = 19;
            this.label5.Text = StringTable.OptionsHeaderText();
            //
            // tp6
            //
            this.tp6.BackColor = System.Drawing.SystemColors.Control;
            this.tp6.Controls.Add(this.label6);
            this.tp6.Controls.Add(this.cb_ShowBookmarks);
            this.tp6.Location = new System.Drawing.Point(4, 22);
            this.tp6.Name = StringTable.OptionsBookmarksTabName();
            this.tp6.Padding = new System.Windows.Forms.Padding(3);
            this.tp6.Size = new System.Drawing.Size(520, 299);
            this.tp6.TabIndex = 5;
            this.tp6.Text = StringTable.LocalText496();
            //
            // label6
            //
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(12, 13);
            this.label6.Name = StringTable.Label6Name();
            this.label6.Size = new System.Drawing.Size(274, 13);
            this.label6.TabIndex = 21;
            this.label6.Text = StringTable.OptionsHeaderText();
            //
            // cb_ShowBookmarks
            //
            this.cb_ShowBookmarks.AutoSize = true;
            this.cb_ShowBookmarks.Location = new System.Drawing.Point(28, 38);
            this.cb_ShowBookmarks.Name = StringTable.OptionsShowBookmarksName();
            this.cb_ShowBookmarks.Size = new System.Drawing.Size(146, 17);
            this.cb_ShowBookmarks.TabIndex = 20;
            this.cb_ShowBookmarks.Text = StringTable.OptionsCaption15();
            this.cb_ShowBookmarks.UseVisualStyleBackColor = true;
            //
            // tp7
            //
            this.tp7.BackColor = System.Drawing.SystemColors.Control;
            this.tp7.Controls.Add(this.cb_RequireArchive);
            this.tp7.Controls.Add(this.cb_RequireReview);
            this.tp7.Controls.Add(this.cb_RequireApproval);
            this.tp7.Controls.Add(this.cb_RequireStamp);
            this.tp7.Controls.Add(this.cb_RequireSignature);
            this.tp7.Controls.Add(this.cb_AllowOfflineMode);
            this.tp7.Controls.Add(this.workflowHelpIcon1);
            this.tp7.Controls.Add(this.cb_AllowTelemetry);
            this.tp7.Controls.Add(this.flowLayoutPanel11);
            this.tp7.Controls.Add(this.flowLayoutPanel12);
            this.tp7.Controls.Add(this.cb_AllowRemoteSync);
            this.tp7.Controls.Add(this.cb_AllowAutoUpdate);
            this.tp7.Controls.Add(this.label7);
            this.tp7.Location = new System.Drawing.Point(4, 22);
            this.tp7.Name = StringTable.OptionsWorkflowTabName();
            this.tp7.Size = new System.Drawing.Size(520, 299);
            this.tp7.TabIndex = 6;
            this.tp7.Text = StringTable.CachedString832();
            //
            // cb_RequireArchive
            //
            this.cb_RequireArchive.AutoSize = true;
            this.cb_RequireArchive.Location = new System.Drawing.Point(30, 129);
            this.cb_RequireArchive.Name = StringTable.OptionsRequireArchiveName();
            this.cb_RequireArchive.Size = new System.Drawing.Size(189, 17);
            this.cb_RequireArchive.TabIndex = 64;
            this.cb_RequireArchive.Text = StringTable.OptionsCaption10();
            this.cb_RequireArchive.UseVisualStyleBackColor = true;
            //
            // cb_RequireReview
            //
            this.cb_RequireReview.AutoSize = true;
            this.cb_RequireReview.Location = new System.Drawing.Point(30, 106);
            this.cb_RequireReview.Name = StringTable.OptionsRequireReviewName();
            this.cb_RequireReview.Size = new System.Drawing.Size(183, 17);
            this.cb_RequireReview.TabIndex = 63;
            this.cb_RequireReview.Text = StringTable.OptionsCaption11();
            this.cb_RequireReview.UseVisualStyleBackColor = true;
            //
            // cb_RequireApproval
            //
            this.cb_RequireApproval.AutoSize = true;
            this.cb_RequireApproval.Location = new System.Drawing.Point(30, 83);
            this.cb_RequireApproval.Name = StringTable.OptionsRequireApprovalName();
            this.cb_RequireApproval.Size = new System.Drawing.Size(174, 17);
            this.cb_RequireApproval.TabIndex = 62;
            this.cb_RequireApproval.Text = StringTable.OptionsCaption12();
            this.cb_RequireApproval.UseVisualStyleBackColor = true;
            //
            // cb_RequireStamp
            //
            this.cb_RequireStamp.AutoSize = true;
            this.cb_RequireStamp.Location = new System.Drawing.Point(30, 60);
            this.cb_RequireStamp.Name = StringTable.OptionsRequireStampName();
            this.cb_RequireStamp.Size = new System.Drawing.Size(168, 17);
            this.cb_RequireStamp.TabIndex = 61;
            this.cb_RequireStamp.Text = StringTable.OptionsCaption9();
            this.cb_RequireStamp.UseVisualStyleBackColor = true;
            //
            // cb_RequireSignature
            //
            this.cb_RequireSignature.AutoSize = true;
            this.cb_RequireSignature.Location = new System.Drawing.Point(30, 37);
            this.cb_RequireSignature.Name = StringTable.OptionsRequireSignatureName();
            this.cb_RequireSignature.Size = new System.Drawing.Size(111, 17);
            this.cb_RequireSignature.TabIndex = 60;
            this.cb_RequireSignature.Text = StringTable.OptionsCaption13();
            this.cb_RequireSignature.UseVisualStyleBackColor = true;
            //
            // cb_AllowOfflineMode
            //
            this.cb_AllowOfflineMode.AutoSize = true;
            this.cb_AllowOfflineMode.Location = new System.Drawing.Point(30, 175);
            this.cb_AllowOfflineMode.Name = StringTable.OptionsAllowOfflineModeName();
            this.cb_AllowOfflineMode.Size = new System.Drawing.Size(143, 17);
            this.cb_AllowOfflineMode.TabIndex = 59;
            this.cb_AllowOfflineMode.Text = StringTable.OptionsCaption5();
            this.cb_AllowOfflineMode.UseVisualStyleBackColor = true;
            //
            // workflowHelpIcon1
            //
            this.workflowHelpIcon1.Cursor = System.Windows.Forms.Cursors.Hand;
            this.workflowHelpIcon1.Location = new System.Drawing.Point(179, 195);
            this.workflowHelpIcon1.Margin = new System.Windows.Forms.Padding(0);
            this.workflowHelpIcon1.Name = StringTable.OptionsWorkflowHelpIcon1Name();
            this.workflowHelpIcon1.Size = new System.Drawing.Size(16, 16);
            this.workflowHelpIcon1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.workflowHelpIcon1.TabIndex = 58;
            this.workflowHelpIcon1.TabStop = false;
            this.toolTip1.SetToolTip(this.workflowHelpIcon1, StringTable.OptionsTooltip2());
            //
            // cb_AllowTelemetry
            //
            this.cb_AllowTelemetry.AutoSize = true;
            this.cb_AllowTelemetry.Location = new System.Drawing.Point(30, 244);
            this.cb_AllowTelemetry.Name = StringTable.OptionsAllowTelemetryName();
            this.cb_AllowTelemetry.Size = new System.Drawing.Size(239, 17);
            this.cb_AllowTelemetry.TabIndex = 56;
            this.cb_AllowTelemetry.Text = StringTable.OptionsCaption1();
            this.cb_AllowTelemetry.UseVisualStyleBackColor = true;
            //
            // flowLayoutPanel11
            //
            this.flowLayoutPanel11.Controls.Add(this.cb_ShowLegacyPanel);
            this.flowLayoutPanel11.Controls.Add(this.workflowHelpIcon2);
            this.flowLayoutPanel11.Location = new System.Drawing.Point(27, 266);
            this.flowLayoutPanel11.Name = StringTable.OptionsFlowPanel11Name();
            this.flowLayoutPanel11.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel11.TabIndex = 55;
            //
            // cb_ShowLegacyPanel
            //
            this.cb_ShowLegacyPanel.AutoSize = true;
            this.cb_ShowLegacyPanel.Location = new System.Drawing.Point(3, 3);
            this.cb_ShowLegacyPanel.Name = StringTable.OptionsShowLegacyPanelName();
            this.cb_ShowLegacyPanel.Size = new System.Drawing.Size(95, 17);
            this.cb_ShowLegacyPanel.TabIndex = 52;
            this.cb_ShowLegacyPanel.Text = StringTable.OptionsCaption2();
            this.cb_ShowLegacyPanel.UseVisualStyleBackColor = true;
            //
            // workflowHelpIcon2
            //
            this.workflowHelpIcon2.Cursor = System.Windows.Forms.Cursors.Hand;
            this.workflowHelpIcon2.Location = new System.Drawing.Point(101, 0);
            this.workflowHelpIcon2.Margin = new System.Windows.Forms.Padding(0);
            this.workflowHelpIcon2.Name = StringTable.OptionsWorkflowHelpIcon2Name();
            this.workflowHelpIcon2.Size = new System.Drawing.Size(16, 16);
            this.workflowHelpIcon2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.workflowHelpIcon2.TabIndex = 51;
            this.workflowHelpIcon2.TabStop = false;
            this.toolTip1.SetToolTip(this.workflowHelpIcon2, StringTable.OptionsTooltip1());
            //
            // flowLayoutPanel12
            //
            this.flowLayoutPanel12.Controls.Add(this.cb_AllowAutoBackup);
            this.flowLayoutPanel12.Location = new System.Drawing.Point(27, 197);
            this.flowLayoutPanel12.Name = StringTable.OptionsFlowPanel12Name();
            this.flowLayoutPanel12.Size = new System.Drawing.Size(280, 20);
            this.flowLayoutPanel12.TabIndex = 54;
            //
            // cb_AllowAutoBackup
            //
            this.cb_AllowAutoBackup.AutoSize = true;
            this.cb_AllowAutoBackup.Location = new System.Drawing.Point(3, 3);
            this.cb_AllowAutoBackup.Name = StringTable.OptionsAllowAutoBackupName();
            this.cb_AllowAutoBackup.Size = new System.Drawing.Size(148, 17);
            this.cb_AllowAutoBackup.TabIndex = 50;
            this.cb_AllowAutoBackup.Text = StringTable.OptionsCaption3();
            this.cb_AllowAutoBackup.UseVisualStyleBackColor = true;
            //
            // cb_AllowRemoteSync
            //
            this.cb_AllowRemoteSync.AutoSize = true;
            this.cb_AllowRemoteSync.Location = new System.Drawing.Point(30, 152);
            this.cb_AllowRemoteSync.Name = StringTable.OptionsAllowRemoteSyncName();
            this.cb_AllowRemoteSync.Size = new System.Drawing.Size(199, 17);
            this.cb_AllowRemoteSync.TabIndex = 53;
            this.cb_AllowRemoteSync.Text = StringTable.OptionsCaption14();
            this.cb_AllowRemoteSync.UseVisualStyleBackColor = true;
            //
            // cb_AllowAutoUpdate
            //
            this.cb_AllowAutoUpdate.AutoSize = true;
            this.cb_AllowAutoUpdate.Location = new System.Drawing.Point(30, 221);
            this.cb_AllowAutoUpdate.Name = StringTable.OptionsAllowAutoUpdateName();
            this.cb_AllowAutoUpdate.Size = new System.Drawing.Size(146, 17);
            this.cb_AllowAutoUpdate.TabIndex = 52;
            this.cb_AllowAutoUpdate.Text = StringTable.OptionsCaption6();
            this.cb_AllowAutoUpdate.UseVisualStyleBackColor = true;
            //
            // label7
            //
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(12, 13);
            this.label7.Name = StringTable.Label7Name();
            this.label7.Size = new System.Drawing.Size(274, 13);
            this.label7.TabIndex = 50;
            this.label7.Text = StringTable.OptionsHeaderText();
            //
            // panel2
            //
            this.panel2.Controls.Add(this.btnOk);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 325);
            this.panel2.Name = StringTable.OptionsButtonPanelName();
            this.panel2.Size = new System.Drawing.Size(528, 41);
            this.panel2.TabIndex = 1;
            //
            // btnOk
            //
            this.btnOk.Anchor = ((System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right));
            this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOk.Location = new System.Drawing.Point(441, 9);
            this.btnOk.Name = StringTable.ButtonOkName();
            this.btnOk.Size = new System.Drawing.Size(75, 23);
            this.btnOk.TabIndex = 0;
            this.btnOk.Text = StringTable.CachedString865();
            this.btnOk.UseVisualStyleBackColor = true;
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            //
            // OptionsForm
            //
            this.AcceptButton = this.btnOk;
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.ClientSize = new System.Drawing.Size(528, 366);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.panel2);
            this.Font = new System.Drawing.Font(StringTable.DefaultFontName(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(540, 330);
            this.Name = StringTable.OptionsFormName();
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = StringTable.OptionsFormTitle();
            this.Load += new System.EventHandler(this.OptionsForm_Load);
            this.panel1.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tp1.ResumeLayout(false);
            this.tp1.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.generalHelpIcon1)).EndInit();
            this.flowLayoutPanel2.ResumeLayout(false);
            this.flowLayoutPanel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.generalHelpIcon2)).EndInit();
            this.tp2.ResumeLayout(false);
            this.tp2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.displayHelpIcon1)).EndInit();
            this.flowLayoutPanel3.ResumeLayout(false);
            this.flowLayoutPanel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.displayHelpIcon2)).EndInit();
            this.tp3.ResumeLayout(false);
            this.tp3.PerformLayout();
            this.flowLayoutPanel5.ResumeLayout(false);
            this.flowLayoutPanel5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputHelpIcon1)).EndInit();
            this.flowLayoutPanel6.ResumeLayout(false);
            this.flowLayoutPanel6.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.inputHelpIcon2)).EndInit();
            this.tp4.ResumeLayout(false);
            this.tp4.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.editingHelpIcon1)).EndInit();
            this.flowLayoutPanel7.ResumeLayout(false);
            this.flowLayoutPanel7.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.editingHelpIcon2)).EndInit();
            this.flowLayoutPanel8.ResumeLayout(false);
            this.flowLayoutPanel8.PerformLayout();
            this.tp5.ResumeLayout(false);
            this.tp5.PerformLayout();
            this.flowLayoutPanel9.ResumeLayout(false);
            this.flowLayoutPanel9.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.behaviorHelpIcon1)).EndInit();
            this.flowLayoutPanel10.ResumeLayout(false);
            this.flowLayoutPanel10.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.behaviorHelpIcon2)).EndInit();
            this.tp6.ResumeLayout(false);
            this.tp6.PerformLayout();
            this.tp7.ResumeLayout(false);
            this.tp7.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.workflowHelpIcon1)).EndInit();
            this.flowLayoutPanel11.ResumeLayout(false);
            this.flowLayoutPanel11.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.workflowHelpIcon2)).EndInit();
            this.flowLayoutPanel12.ResumeLayout(false);
            this.flowLayoutPanel12.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// A static log4net logger named after OptionsForm, shared by all instances and created
        /// once when the type is first used.
        /// </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(typeof(OptionsForm));
    }
}
