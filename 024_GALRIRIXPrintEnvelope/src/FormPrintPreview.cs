/*
 * Shows a print preview of envelopes one envelope at a time, where each envelope takes one or two
 * preview pages, and lets the user page through them, zoom, pick printer, envelope type, odd/even
 * pages and address data, and print. Changes from the toolbar, envelope combo, checkboxes and
 * child dialogs are written to the shared Settings instance, saved, and then passed through
 * OnChangeSettings. That method picks a printer paper size, sets orientation and preview rows, and
 * invalidates the preview so the document renders again. UpdateControls then copies the current
 * page, zoom, printer and envelope into the toolbar and status bar. Callers must set Document,
 * DataArr and print_manager before the form loads, because Load reads all three. Printing
 * remembers the chosen envelope entry and a snapshot of settings so it can ask before repeating an
 * identical print.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;
using log4net;
using GALRIRIX.PrintEnvelope.CustomBlank;
using System.Diagnostics;
using OBVEVO.Common.CS;

namespace GALRIRIX.PrintEnvelope
{
    /// <summary>
    /// Window bounds are kept in Settings, but they are saved only after Load has applied the
    /// stored bounds, so the restore itself cannot overwrite them.
    /// </summary>
    public class FormPrintPreview : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static, so every instance and the static FixPaperSize write to the same logger.
        /// </summary>
        protected static ILog log = LogManager.GetLogger(typeof(FormPrintPreview));

        /// <summary>
        /// Values are used as indexes into ctlToolbar.Buttons, and ButtonClick casts a button's
        /// index back to this enum, so the order here must match the AddRange order of the toolbar
        /// buttons exactly, separators included.
        /// </summary>
        private enum ToolbarButtons
        {
            PrintNow,
            Separator1,
            PrevPage,
            PageNo,
            NextPage,
            Separator2,
            EditPrinterSettings,
            EditEnvelopeSettings,
            EditEnvelopeData,
            Separator3,
            ZoomOut,
            ZoomIndicator,
            ZoomIn
        }
        internal System.Windows.Forms.ImageList ilsCommands;
        internal System.Windows.Forms.PrintPreviewControl ctlPreview;
        internal System.Windows.Forms.ToolBar ctlToolbar;
		internal System.Windows.Forms.ToolBar ctlToolbar2;
		internal System.Windows.Forms.Label lblPageNo;
        internal System.Windows.Forms.ComboBox cmbZoom;
        internal System.Windows.Forms.ToolBarButton tbbPrintNow;
        internal System.Windows.Forms.ToolBarButton tbbSeparator1;
        internal System.Windows.Forms.ToolBarButton tbbPrevPage;
        internal System.Windows.Forms.ToolBarButton tbbPageNo;
        internal System.Windows.Forms.ToolBarButton tbbNextPage;
        internal System.Windows.Forms.ToolBarButton tbbSeparator2;
        internal System.Windows.Forms.ToolBarButton tbbPrinterSettings;
        internal System.Windows.Forms.ToolBarButton tbbEnvelopeSettings;
        internal System.Windows.Forms.ToolBarButton tbbEnvelopeData;
        internal System.Windows.Forms.ToolBarButton tbbSeparator3;
        internal System.Windows.Forms.ToolBarButton tbbZoomOut;
        internal System.Windows.Forms.ToolBarButton tbbZoomIndicator;
        internal System.Windows.Forms.ToolBarButton tbbZoomIn;
        internal System.Windows.Forms.StatusBarPanel ctlStatusbarZoom;
        internal System.Windows.Forms.StatusBarPanel ctlStatusbarPrinter;
        internal System.Windows.Forms.StatusBarPanel ctlStatusbarPageNo;
        internal System.Windows.Forms.StatusBarPanel ctlStatusbarStatus;
        internal System.Windows.Forms.StatusBar ctlStatusBar;
        internal System.Windows.Forms.CheckBox checkPageOdd;
        internal System.Windows.Forms.CheckBox checkPageEven;
        internal System.Windows.Forms.Label lOddEven;
        internal System.Windows.Forms.ComboBox cboxEnvelope;
        private IContainer components;

        public FormPrintPreview()
        {

            InitializeComponent();

            // Window saving stays off until Load has restored the saved bounds.
            m_okCanSaveWindowSize = false;
        }
        #region Свойства
        /// <summary>
        /// Cached copy of the current printer's paper sizes, name and validity, refreshed by
        /// PreLoadPrinterSettingsInfo whenever a new document or printer is applied; paper matching
        /// and status text read this cache rather than querying the printer again.
        /// </summary>
        ArrayList m_Document_PrinterSettings_PaperSizes = new ArrayList();
        string m_Document_PrinterSettings_PrinterName = "";
        bool m_Document_PrinterSettings_IsValid = true;

        protected PrintDocument	m_Document;
        /// <summary>
        /// The printer info is cached first, and the preview receives the document only when its
        /// printer settings are valid, so an invalid printer never reaches the preview control.
        /// </summary>
        public PrintDocument Document { set
                                        { 
                                            m_Document = value;
                                            PreLoadPrinterSettingsInfo(m_Document.PrinterSettings);
                                            if (ctlPreview != null && m_Document.PrinterSettings.IsValid)
                                                ctlPreview.Document = m_Document;
                                        } }
	
        /// <summary>
        /// Address records shown on the envelopes. Load reads its length, and the envelope combo
        /// handler rewrites FromName inside these same objects, so the caller's array is changed in
        /// place.
        /// </summary>
        protected Data[]		m_DataArr;
        public Data[] DataArr { set {m_DataArr = value;} }
	
        /// <summary>
        /// Starts as the number of data records at Load and is later replaced by the count passed
        /// to SetPageCount; it is the upper limit for next-page navigation.
        /// </summary>
        protected int			m_EnvelopeCount;
        /// <summary>
        /// Zero-based index of the envelope shown; the preview start page is this index times the
        /// pages per envelope.
        /// </summary>
        protected int			m_CurrentEnvelope;
	
        protected bool			m_okNoPrinter;

        /// <summary>
        /// Must be assigned by the caller before Load, which registers SetPageCount on it;
        /// OnChangeSettings also pushes the chosen paper size into it.
        /// </summary>
        internal RealPrinter_PrintEnvelopeManager print_manager;
        #endregion
        #region Методы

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
        #endregion
        #region Код, автоматически генерируемый конструктором форм Windows

        /// <summary> 
        /// Требуемый метод для поддержки конструктора - не изменяйте 
        /// содержимое этого метода с помощью редактора кода.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPrintPreview));
            this.tbbPrevPage = new System.Windows.Forms.ToolBarButton();
            this.ilsCommands = new System.Windows.Forms.ImageList(this.components);
            this.ctlPreview = new System.Windows.Forms.PrintPreviewControl();
            this.ctlToolbar = new System.Windows.Forms.ToolBar();
            this.tbbPrintNow = new System.Windows.Forms.ToolBarButton();
            this.tbbSeparator1 = new System.Windows.Forms.ToolBarButton();
            this.tbbPageNo = new System.Windows.Forms.ToolBarButton();
            this.tbbNextPage = new System.Windows.Forms.ToolBarButton();
            this.tbbSeparator2 = new System.Windows.Forms.ToolBarButton();
            this.tbbPrinterSettings = new System.Windows.Forms.ToolBarButton();
            this.tbbEnvelopeSettings = new System.Windows.Forms.ToolBarButton();
            this.tbbEnvelopeData = new System.Windows.Forms.ToolBarButton();
            this.tbbSeparator3 = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomOut = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomIndicator = new System.Windows.Forms.ToolBarButton();
            this.tbbZoomIn = new System.Windows.Forms.ToolBarButton();
            this.lblPageNo = new System.Windows.Forms.Label();
            this.cmbZoom = new System.Windows.Forms.ComboBox();
            this.ctlToolbar2 = new System.Windows.Forms.ToolBar();
            this.cboxEnvelope = new System.Windows.Forms.ComboBox();
            this.lOddEven = new System.Windows.Forms.Label();
            this.checkPageOdd = new System.Windows.Forms.CheckBox();
            this.checkPageEven = new System.Windows.Forms.CheckBox();
            this.ctlStatusbarZoom = new System.Windows.Forms.StatusBarPanel();
            this.ctlStatusbarPrinter = new System.Windows.Forms.StatusBarPanel();
            this.ctlStatusbarPageNo = new System.Windows.Forms.StatusBarPanel();
            this.ctlStatusbarStatus = new System.Windows.Forms.StatusBarPanel();
            this.ctlStatusBar = new System.Windows.Forms.StatusBar();
            this.ctlToolbar.SuspendLayout();
            this.ctlToolbar2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarZoom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPrinter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPageNo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarStatus)).BeginInit();
            this.SuspendLayout();
            // 
            // tbbPrevPage
            // 
            this.tbbPrevPage.ImageIndex = 2;
            this.tbbPrevPage.Name = "tbbPrevPage";
            this.tbbPrevPage.ToolTipText = "Предыдущая страница";
            // 
            // ilsCommands
            // 
            this.ilsCommands.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilsCommands.ImageStream")));
            this.ilsCommands.TransparentColor = System.Drawing.Color.Transparent;
            this.ilsCommands.Images.SetKeyName(0, "");
            this.ilsCommands.Images.SetKeyName(1, "");
            this.ilsCommands.Images.SetKeyName(2, "");
            this.ilsCommands.Images.SetKeyName(3, "");
            this.ilsCommands.Images.SetKeyName(4, "");
            this.ilsCommands.Images.SetKeyName(5, "");
            this.ilsCommands.Images.SetKeyName(6, "");
            this.ilsCommands.Images.SetKeyName(7, "");
            this.ilsCommands.Images.SetKeyName(8, "");
            this.ilsCommands.Images.SetKeyName(9, "");
            this.ilsCommands.Images.SetKeyName(10, "");
            this.ilsCommands.Images.SetKeyName(11, "");
            this.ilsCommands.Images.SetKeyName(12, "");
            this.ilsCommands.Images.SetKeyName(13, "");
            this.ilsCommands.Images.SetKeyName(14, "");
            this.ilsCommands.Images.SetKeyName(15, "");
            this.ilsCommands.Images.SetKeyName(16, "");
            this.ilsCommands.Images.SetKeyName(17, "");
            this.ilsCommands.Images.SetKeyName(18, "");
            this.ilsCommands.Images.SetKeyName(19, "");
            // 
            // ctlPreview
            // 
            this.ctlPreview.AutoZoom = false;
            this.ctlPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlPreview.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.ctlPreview.Location = new System.Drawing.Point(0, 62);
            this.ctlPreview.Name = "ctlPreview";
            this.ctlPreview.Size = new System.Drawing.Size(828, 536);
            this.ctlPreview.TabIndex = 7;
            this.ctlPreview.UseAntiAlias = true;
            this.ctlPreview.Zoom = 1;
            this.ctlPreview.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FormPrintPreview_KeyUp);
            // 
            // ctlToolbar
            // 
            this.ctlToolbar.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            this.ctlToolbar.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbbPrintNow,
            this.tbbSeparator1,
            this.tbbPrevPage,
            this.tbbPageNo,
            this.tbbNextPage,
            this.tbbSeparator2,
            this.tbbPrinterSettings,
            this.tbbEnvelopeSettings,
            this.tbbEnvelopeData,
            this.tbbSeparator3,
            this.tbbZoomOut,
            this.tbbZoomIndicator,
            this.tbbZoomIn});
            this.ctlToolbar.Controls.Add(this.lblPageNo);
            this.ctlToolbar.Controls.Add(this.cmbZoom);
            this.ctlToolbar.Divider = false;
            this.ctlToolbar.DropDownArrows = true;
            this.ctlToolbar.ImageList = this.ilsCommands;
            this.ctlToolbar.Location = new System.Drawing.Point(0, 4);
            this.ctlToolbar.Name = "ctlToolbar";
            this.ctlToolbar.ShowToolTips = true;
            this.ctlToolbar.Size = new System.Drawing.Size(828, 30);
            this.ctlToolbar.TabIndex = 6;
            this.ctlToolbar.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
            this.ctlToolbar.Wrappable = false;
            this.ctlToolbar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.ctlToolbar_ButtonClick);
            this.ctlToolbar.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FormPrintPreview_KeyUp);
            // 
            // tbbPrintNow
            // 
            this.tbbPrintNow.ImageIndex = 7;
            this.tbbPrintNow.Name = "tbbPrintNow";
            this.tbbPrintNow.Text = "Печатать!";
            this.tbbPrintNow.ToolTipText = "Печатать немедленно";
            // 
            // tbbSeparator1
            // 
            this.tbbSeparator1.Name = "tbbSeparator1";
            this.tbbSeparator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
            // 
            // tbbPageNo
            // 
            this.tbbPageNo.Enabled = false;
            this.tbbPageNo.Name = "tbbPageNo";
            this.tbbPageNo.Text = "Стр";
            // 
            // tbbNextPage
            // 
            this.tbbNextPage.ImageIndex = 3;
            this.tbbNextPage.Name = "tbbNextPage";
            this.tbbNextPage.ToolTipText = "Следующая страница";
            // 
            // tbbSeparator2
            // 
            this.tbbSeparator2.Name = "tbbSeparator2";
            this.tbbSeparator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
            // 
            // tbbPrinterSettings
            // 
            this.tbbPrinterSettings.ImageIndex = 8;
            this.tbbPrinterSettings.Name = "tbbPrinterSettings";
            this.tbbPrinterSettings.Text = "Принтер…";
            this.tbbPrinterSettings.ToolTipText = "Настройки принтера";
            // 
            // tbbEnvelopeSettings
            // 
            this.tbbEnvelopeSettings.ImageIndex = 19;
            this.tbbEnvelopeSettings.Name = "tbbEnvelopeSettings";
            this.tbbEnvelopeSettings.Text = "Конверт…";
            this.tbbEnvelopeSettings.ToolTipText = "Настройки конверта";
            // 
            // tbbEnvelopeData
            // 
            this.tbbEnvelopeData.ImageIndex = 9;
            this.tbbEnvelopeData.Name = "tbbEnvelopeData";
            this.tbbEnvelopeData.Text = "Данные (Кому/Куда, От кого/Откуда)…";
            this.tbbEnvelopeData.ToolTipText = "Значения Кому/Куда, От кого/Откуда";
            // 
            // tbbSeparator3
            // 
            this.tbbSeparator3.Name = "tbbSeparator3";
            this.tbbSeparator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
            // 
            // tbbZoomOut
            // 
            this.tbbZoomOut.ImageIndex = 1;
            this.tbbZoomOut.Name = "tbbZoomOut";
            this.tbbZoomOut.ToolTipText = "Уменьшить";
            // 
            // tbbZoomIndicator
            // 
            this.tbbZoomIndicator.Enabled = false;
            this.tbbZoomIndicator.Name = "tbbZoomIndicator";
            this.tbbZoomIndicator.Text = "10%";
            // 
            // tbbZoomIn
            // 
            this.tbbZoomIn.ImageIndex = 0;
            this.tbbZoomIn.Name = "tbbZoomIn";
            this.tbbZoomIn.ToolTipText = "Увеличить";
            // 
            // lblPageNo
            // 
            this.lblPageNo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lblPageNo.Location = new System.Drawing.Point(156, 8);
            this.lblPageNo.Name = "lblPageNo";
            this.lblPageNo.Size = new System.Drawing.Size(60, 17);
            this.lblPageNo.TabIndex = 6;
            this.lblPageNo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // cmbZoom
            // 
            this.cmbZoom.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cmbZoom.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.cmbZoom.Items.AddRange(new object[] {
            "500%",
            "200%",
            "150%",
            "100%",
            "75%",
            "50%",
            "25%",
            "10%"});
            this.cmbZoom.Location = new System.Drawing.Point(280, 4);
            this.cmbZoom.Name = "cmbZoom";
            this.cmbZoom.Size = new System.Drawing.Size(60, 21);
            this.cmbZoom.TabIndex = 2;
            this.cmbZoom.TabStop = false;
            this.cmbZoom.TextChanged += new System.EventHandler(this.cmbZoom_TextChanged);
            // 
            // ctlToolbar2
            // 
            this.ctlToolbar2.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            this.ctlToolbar2.AutoSize = false;
            this.ctlToolbar2.Controls.Add(this.cboxEnvelope);
            this.ctlToolbar2.Controls.Add(this.lOddEven);
            this.ctlToolbar2.Controls.Add(this.checkPageOdd);
            this.ctlToolbar2.Controls.Add(this.checkPageEven);
            this.ctlToolbar2.Divider = false;
            this.ctlToolbar2.DropDownArrows = true;
            this.ctlToolbar2.ImageList = this.ilsCommands;
            this.ctlToolbar2.Location = new System.Drawing.Point(0, 34);
            this.ctlToolbar2.Name = "ctlToolbar2";
            this.ctlToolbar2.ShowToolTips = true;
            this.ctlToolbar2.Size = new System.Drawing.Size(828, 28);
            this.ctlToolbar2.TabIndex = 7;
            this.ctlToolbar2.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
            this.ctlToolbar2.Wrappable = false;
            // 
            // cboxEnvelope
            // 
            this.cboxEnvelope.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboxEnvelope.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.cboxEnvelope.Location = new System.Drawing.Point(7, 2);
            this.cboxEnvelope.MaxDropDownItems = 30;
            this.cboxEnvelope.Name = "cboxEnvelope";
            this.cboxEnvelope.Size = new System.Drawing.Size(420, 21);
            this.cboxEnvelope.TabIndex = 2;
            this.cboxEnvelope.TabStop = false;
            this.cboxEnvelope.SelectionChangeCommitted += new System.EventHandler(this.cboxEnvelope_SelectionChangeCommitted);
            // 
            // lOddEven
            // 
            this.lOddEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.lOddEven.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.lOddEven.Location = new System.Drawing.Point(450, 6);
            this.lOddEven.Name = "lOddEven";
            this.lOddEven.Size = new System.Drawing.Size(105, 16);
            this.lOddEven.TabIndex = 20;
            this.lOddEven.Text = "Печатать страницы:";
            // 
            // checkPageOdd
            // 
            this.checkPageOdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPageOdd.Location = new System.Drawing.Point(570, 6);
            this.checkPageOdd.Name = "checkPageOdd";
            this.checkPageOdd.Size = new System.Drawing.Size(70, 16);
            this.checkPageOdd.TabIndex = 18;
            this.checkPageOdd.TabStop = false;
            this.checkPageOdd.Text = "нечётные";
            this.checkPageOdd.Click += new System.EventHandler(this.checkPageOdd_Click);
            // 
            // checkPageEven
            // 
            this.checkPageEven.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.checkPageEven.Location = new System.Drawing.Point(650, 6);
            this.checkPageEven.Name = "checkPageEven";
            this.checkPageEven.Size = new System.Drawing.Size(60, 16);
            this.checkPageEven.TabIndex = 19;
            this.checkPageEven.TabStop = false;
            this.checkPageEven.Text = "чётные";
            this.checkPageEven.Click += new System.EventHandler(this.checkPageEven_Click);
            // 
            // ctlStatusbarZoom
            // 
            this.ctlStatusbarZoom.Name = "ctlStatusbarZoom";
            this.ctlStatusbarZoom.Text = "Масштаб:";
            this.ctlStatusbarZoom.Width = 110;
            // 
            // ctlStatusbarPrinter
            // 
            this.ctlStatusbarPrinter.Name = "ctlStatusbarPrinter";
            this.ctlStatusbarPrinter.Text = "Printer";
            this.ctlStatusbarPrinter.Width = 175;
            // 
            // ctlStatusbarPageNo
            // 
            this.ctlStatusbarPageNo.Name = "ctlStatusbarPageNo";
            this.ctlStatusbarPageNo.Text = "Стр.";
            // 
            // ctlStatusbarStatus
            // 
            this.ctlStatusbarStatus.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.ctlStatusbarStatus.Name = "ctlStatusbarStatus";
            this.ctlStatusbarStatus.Width = 426;
            // 
            // ctlStatusBar
            // 
            this.ctlStatusBar.Location = new System.Drawing.Point(0, 598);
            this.ctlStatusBar.Name = "ctlStatusBar";
            this.ctlStatusBar.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.ctlStatusbarStatus,
            this.ctlStatusbarPrinter,
            this.ctlStatusbarPageNo,
            this.ctlStatusbarZoom});
            this.ctlStatusBar.ShowPanels = true;
            this.ctlStatusBar.Size = new System.Drawing.Size(828, 20);
            this.ctlStatusBar.TabIndex = 5;
            // 
            // FormPrintPreview
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.ClientSize = new System.Drawing.Size(828, 618);
            this.Controls.Add(this.ctlPreview);
            this.Controls.Add(this.ctlToolbar2);
            this.Controls.Add(this.ctlToolbar);
            this.Controls.Add(this.ctlStatusBar);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Name = "FormPrintPreview";
            this.Padding = new System.Windows.Forms.Padding(0, 4, 0, 0);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Печать конверта — Предварительный просмотр";
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormPrintPreview_Closing);
            this.Load += new System.EventHandler(this.FormPrintPreview_Load);
            this.LocationChanged += new System.EventHandler(this.FormPrintPreview_LocationOrSizeChanged);
            this.SizeChanged += new System.EventHandler(this.FormPrintPreview_LocationOrSizeChanged);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.FormPrintPreview_KeyUp);
            this.ctlToolbar.ResumeLayout(false);
            this.ctlToolbar2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarZoom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPrinter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarPageNo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ctlStatusbarStatus)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #region События формы
        /// <summary>
        /// False during construction and restore so that LocationChanged/SizeChanged events raised
        /// by RestoreWindowLocation do not overwrite the stored bounds.
        /// </summary>
        bool m_okCanSaveWindowSize;

        /// <summary>
        /// Bounds are applied first and maximizing last, so a maximized window still has the normal
        /// bounds to return to.
        /// </summary>
        private void RestoreWindowLocation()
        {
            Settings settings = Settings.GetInstance();
            this.Width = settings.AWindowWidth;
            this.Height = settings.AWindowHeight;
            this.Left = settings.AWindowLeft;
            this.Top = settings.AWindowTop;
            if (settings.AWindowMaximized)
                this.WindowState = FormWindowState.Maximized;
        }

        /// <summary>
        /// Warns that no default printer exists, opens the printer dialog, and refreshes the
        /// controls with whatever printer was chosen.
        /// </summary>
        private void ForceSetPrinter()
        {
            CommonUtils.AlertWarning(null, "Принтер по умолчанию не установлен.\r\nДля того чтобы печатать, необходимо определить принтер.");
            DoEditPrinterSettings();
            UpdateControls();
        }

        #region Статическое событие класса StaticOnLoad - событие загрузки формы
        /// <summary>
        /// Raised from the Load of every instance with the form as sender; being static,
        /// subscribers do not need a reference to a particular form.
        /// </summary>
        public static event EventHandler StaticOnLoad;
        #endregion
        #region Статическое событие класса StaticOnClosing - событие закрытия формы
        public static event EventHandler StaticOnClosing;
        #endregion

        /// <summary>
        /// The order of steps matters: bounds are restored before saving is enabled, the overlay
        /// controls are positioned, the printer is checked, settings are applied to the document,
        /// and only then is the page-count callback registered.
        /// </summary>
        private void FormPrintPreview_Load(object sender, System.EventArgs e)
        {
            RestoreWindowLocation();

            m_okCanSaveWindowSize = true;

            Settings settings = Settings.GetInstance();

            // Инициализируем положение индикатора страниц
            Rectangle rectPage = ctlToolbar.Buttons[(int)ToolbarButtons.PageNo].Rectangle;
            // The page label is laid over the disabled PageNo placeholder button so it appears to
            // sit inside the toolbar.
            lblPageNo.Location	= rectPage.Location;	
            lblPageNo.Size		= rectPage.Size;
            lblPageNo.BringToFront();

            // Requires DataArr to have been set; one envelope per record is assumed until the
            // print manager reports the real count.
            m_EnvelopeCount = m_DataArr.Length;

            // Инициализируем положение комбо Zoom
            Rectangle rectZoom = ctlToolbar.Buttons[(int)ToolbarButtons.ZoomIndicator].Rectangle;
            // The zoom combo covers the ZoomIndicator placeholder and is centred vertically: for a
            // 22-pixel button and a 21-pixel combo, integer division gives an offset of 0.
            cmbZoom.Left = (int)rectZoom.Left;
            cmbZoom.Top = (int)(rectZoom.Top + (rectZoom.Height - cmbZoom.Height) / 2);
            cmbZoom.Size = rectZoom.Size;
            cmbZoom.BringToFront();

            // With an invalid printer the user is sent to the printer dialog before the document
            // is handed to the preview.
            if (!m_Document.PrinterSettings.IsValid)
                ForceSetPrinter();
            
            if (m_Document != null && m_Document.PrinterSettings.IsValid)
            {
                ctlPreview.Document = m_Document;
                
                UpdateControls();
            }

            // Applies the saved envelope size, paper and orientation to the document and renders
            // the preview, even when the printer step above was cancelled.
            OnChangeSettings();
            if (StaticOnLoad != null)
                StaticOnLoad(this, new EventArgs());

            // From here on the print manager can call SetPageCount to change the navigation limit
            // after it lays out pages.
            print_manager.SetDelegateSetPageCount(new RealPrinter_PrintEnvelopeManager.SetPageCount(this.SetPageCount));
        }

        /// <summary>
        /// The maximized flag is updated in every state except minimized, so minimizing keeps the
        /// previous choice. Bounds are stored only in the normal state, so maximized or minimized
        /// sizes never replace the restorable bounds.
        /// </summary>
        private void FormPrintPreview_LocationOrSizeChanged(object sender, EventArgs e)
        {
            Settings settings = Settings.GetInstance();
            if (m_okCanSaveWindowSize)
            {
                if (this.WindowState != FormWindowState.Minimized)
                    settings.AWindowMaximized = (this.WindowState == FormWindowState.Maximized);
                if (this.WindowState == FormWindowState.Normal)
                {
                    settings.AWindowWidth = this.Width;
                    settings.AWindowHeight = this.Height;
                    settings.AWindowLeft = this.Left;
                    settings.AWindowTop = this.Top;
                }
            }
        }

        
        #endregion
        #region Вспомогательные методы
        /// <summary>
        /// Re-entry guard, because setting cmbZoom.Text below raises cmbZoom_TextChanged, which
        /// calls UpdateControls again.
        /// </summary>
        bool IsInUpdateControls;

        private void UpdateControls()
        {
            // Nothing is refreshed while the form is hidden; Load and later events call this again
            // once it is shown.
            if (this.Visible)
            {
                if (!IsInUpdateControls)
                {
                    IsInUpdateControls = true;

                    int pageNo = m_CurrentEnvelope+1;

                    Settings settings = Settings.GetInstance();

                    lblPageNo.Text = string.Format("Стр. {0}", pageNo);
                    ctlStatusbarPageNo.Text = string.Format("Страница: {0}", pageNo);
                    SetToolbarButtonsStates();

                    // Preview zoom is a fraction, so 0.75 is shown as 75%; a value such as 0.707
                    // after a keyboard zoom-out is rounded to 71%.
                    int iZoom = Convert.ToInt32(ctlPreview.Zoom * 100);
                    cmbZoom.Text = string.Format("{0}%", iZoom);
                    ctlStatusbarZoom.Text = string.Format("Масштаб: {0}%", iZoom);

                    //describe printer and paper
                    ctlStatusbarPrinter.Text = (m_Document == null) ? string.Empty : m_Document_PrinterSettings_PrinterName;

                    // The status text describes the selected envelope against the cached printer
                    // paper sizes.
                    EnvelopeSize sizeEnv = (EnvelopeSize)settings.AEnvelopeSize;
                    ctlStatusbarStatus.Text = UCCommons.BuildEnvelopeString(sizeEnv, m_Document_PrinterSettings_PaperSizes);

                    // The envelope combo list depends on the printer's paper sizes and the
                    // ignore-size/fix-A4 flags, so it is rebuilt on every refresh.
                    FillPaperSizeCombo();

                    // Keeps the custom-blank manager's background image in step with the selected
                    // combo entry.
                    EnvelopeSpec item = (EnvelopeSpec)cboxEnvelope.SelectedItem;
                    if(item != null)
                        item.UpdateManagerImagePath();
                    // Setting Checked in code does not raise Click, so this syncs the boxes
                    // without re-saving settings.
                    checkPageEven.Checked = settings.APageEven;
                    checkPageOdd.Checked = settings.APageOdd;

                    IsInUpdateControls = false;
                }
            }
        }

        /// <summary>
        /// Enables the previous button only after the first envelope and the next button only
        /// before the last; with 5 envelopes, index 0 disables previous and index 4 disables next.
        /// </summary>
        private void SetToolbarButtonsStates()
        {
            if (ctlToolbar.Buttons.Count >= 4)
            {
                ToolBar.ToolBarButtonCollection buttons = ctlToolbar.Buttons;

                Settings settings = Settings.GetInstance();
                buttons[(int)ToolbarButtons.PrevPage].Enabled	= (m_CurrentEnvelope >   0);
                buttons[(int)ToolbarButtons.NextPage].Enabled	= (m_CurrentEnvelope < (m_EnvelopeCount - 1));
            }
        }

        /// <summary>
        /// Called by hosts that supply fixed address data so the address-editing dialog cannot be
        /// opened.
        /// </summary>
        public void DisableDataChange()
        {
            tbbEnvelopeData.Enabled = false;
        }
        #endregion
        /// <summary>
        /// The clicked button's position is mapped back to the enum. Separators and the PageNo and
        /// ZoomIndicator placeholders match no case and only trigger the refresh below.
        /// </summary>
        private void ctlToolbar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
        {
            switch( (ToolbarButtons)ctlToolbar.Buttons.IndexOf(e.Button) )
            {
                case ToolbarButtons.PrintNow:
                    {
                        DoPrintNow();
                        break;
                    }
                case ToolbarButtons.EditEnvelopeSettings:
                    {
                        DoEditSettings();
                        break;
                    }
                case ToolbarButtons.EditPrinterSettings:
                    {
                        DoEditPrinterSettings();
                        break;
                    }
                case ToolbarButtons.ZoomOut:
                    {
                        DoZoomOut();
                        break;
                    }
                case ToolbarButtons.ZoomIn:
                    {
                        DoZoomIn();
                        break;
                    }
                case ToolbarButtons.PrevPage:
                    {
                        GoToPrevPage();
                        break;
                    }
                case ToolbarButtons.NextPage:
                    {
                        GoToNextPage();
                        break;
                    }
                case ToolbarButtons.EditEnvelopeData:
                    {
                        DoEditEnvelopeData();
                        break;
                    }
            }
            // Every click, even one that changed nothing, refreshes labels, zoom text and button
            // states.
            UpdateControls();
        }

		private bool IsForm119(EnvelopeSize sz)
		{
			return EnvelopeMetrics.IsForm119(sz);
		}

        /// <summary>
        /// Returns how many preview pages one envelope takes, which sets both the preview row count
        /// and the start page of each envelope.
        /// </summary>
        private int PagesPerEnvelope(EnvelopeSize sz)
        {
            Settings settings = Settings.GetInstance();
            // A non-negative current index in the custom-blank manager means custom blanks were
            // found; a two-page blank then counts as a front and back for the envelope.
            bool okCustomBlanksAvailable = Manager.Instance.CurrentIndex >= 0;
            bool okCustomBlankForEnv = okCustomBlanksAvailable && Manager.Instance.CurrentBlank.Pages.Count == 2;
            // With custom blanks, one page is used when odd or even printing is switched off or
            // the blank has a single page; two pages only when both are on and the blank has two
            // pages.
            if (okCustomBlanksAvailable)
            {
                // бланки принадлежат фирме
                if ((!settings.APageEven) || (!settings.APageOdd))
                    return 1;

                // бланки принадлежат фирме и для конверта есть фоновый бланк
                if (!okCustomBlankForEnv)
                    return 1;
                
                // Example: both odd and even selected and a two-page blank means envelope index 3
                // starts at preview page 6.
                return 2;
            }
            else
            {
                // не нашли бланков на компьютере - алгоритм отключен
                if ((IsForm119(sz) && settings.APageEven && settings.APageOdd) || okCustomBlankForEnv)
                    return 2;
                else
                    return 1;
            }
        }

        /// <summary>
        /// Advances one envelope and scrolls the preview; callers check the upper limit first (the
        /// toolbar button is disabled, and the key handler tests the count).
        /// </summary>
        private void GoToNextPage()
        {
            m_CurrentEnvelope++;
            Settings settings = Settings.GetInstance();
            int pages_per_env = PagesPerEnvelope(settings.AEnvelopeSize);
            // Example: envelope index 2 with two pages per envelope starts the preview at page 4
            // and shows pages 4 and 5 as the two rows.
            ctlPreview.StartPage = m_CurrentEnvelope * pages_per_env;
        }

        /// <summary>
        /// Mirror of GoToNextPage; callers keep the index from going below zero.
        /// </summary>
        private void GoToPrevPage()
        {
            m_CurrentEnvelope--;
            Settings settings = Settings.GetInstance();
            int pages_per_env = PagesPerEnvelope(settings.AEnvelopeSize);
            ctlPreview.StartPage = m_CurrentEnvelope * pages_per_env;
        }
		
        /// <summary>
        /// Dividing by the square root of two means two clicks halve the zoom (1.0 → 0.707 → 0.5),
        /// and the result is clamped at 10%, the lowest value the combo accepts.
        /// </summary>
        private void DoZoomOut()
        {
            double zoom = ctlPreview.Zoom / Math.Sqrt(2);
            ctlPreview.Zoom = (zoom < 0.1) ? 0.1 : zoom;
        }

        /// <summary>
        /// Two clicks double the zoom (1.0 → 1.414 → 2.0), clamped at 500%, the highest value the
        /// combo accepts.
        /// </summary>
        private void DoZoomIn()
        {
            double zoom = ctlPreview.Zoom * Math.Sqrt(2);
            ctlPreview.Zoom = (zoom > 5) ? 5 : zoom;
        }

        

        #region Обработка комбо для типа конверта выбор значения
        /// <summary>
        /// Applies a newly chosen envelope entry: the page selection and the sender name form are
        /// set first, and then the envelope type, custom blank index and default offsets are stored
        /// and saved before the preview is rebuilt.
        /// </summary>
        private void cboxEnvelope_SelectionChangeCommitted(object sender, EventArgs e)
        {
            Settings settings = Settings.GetInstance();
            Manager man = Manager.Instance;
            EnvelopeSpec item = (EnvelopeSpec)cboxEnvelope.SelectedItem;
            
            // A notification entry prints only one side: the even box is cleared and the odd box
            // set, each followed by its Click handler so the choice is saved and rendered. The
            // sender name is switched to the dative form wherever one is given.
            if(item.isNotify)
            {
                checkPageEven.Checked = false;
                this.checkPageEven_Click(this, e);
                this.checkPageOdd.Checked = true;
                this.checkPageOdd_Click(this, e);
                foreach(Data d in m_DataArr)
                {
                    if(d.FromNameDative != string.Empty)
                    d.FromName = d.FromNameDative;
                }
            }
            else
            {
                // A normal envelope selects both odd and even pages and uses the genitive sender
                // name where one is given; records with an empty alternative keep their current
                // FromName.
                this.checkPageOdd.Checked = true;
                checkPageEven.Checked = true;
                this.checkPageOdd_Click(this, e);
                this.checkPageEven_Click(this, e);
                foreach(Data d in m_DataArr)
                {
                    if(d.FromNameGenitive != string.Empty)
                        d.FromName = d.FromNameGenitive;
                }
            }
            DataArr = m_DataArr;

            // Brings the custom-blank background in line with the new entry before the size and
            // blank index are saved.
            item.UpdateManagerImagePath();
            settings.AEnvelopeSize = item.Type;
            // The custom-blank manager's current index follows the entry, which changes the
            // results of PagesPerEnvelope.
            man.CurrentIndex = item.iCustomBlank;

            // Resets the envelope offsets to the defaults of the new size, so offsets tuned for a
            // previous envelope are not carried over.
            Settings.DefaultEnvOffset(settings, settings.AEnvelopeSize);
            // Static flag read by the address dialog so it knows a notification form is active.
            FormEnvelopeData.isNotify = item.isNotify;
            settings.SaveSettings();
            OnChangeSettings(); 
        }
        #endregion

        #region Обработка комбо для окончаний страниц
        /// <summary>
        /// Guard so that each checkbox handler runs its save-and-render step only once, even when
        /// called again while already running.
        /// </summary>
        bool OddEvenClicked = false;

        /// <summary>
        /// Stores the odd-page choice, keeping at least one of odd or even selected: clearing odd
        /// while even is off turns even back on in both the settings and the box. Reversed printing
        /// is switched off whenever both boxes are checked.
        /// </summary>
        private void checkPageOdd_Click(object sender, EventArgs e)
        {
            Settings settings = Settings.GetInstance();
            if(checkPageEven.Checked && checkPageOdd.Checked)
                settings.APrintReversed = false;
            if(!OddEvenClicked)
            {
                OddEvenClicked = true;
                settings.APageOdd = checkPageOdd.Checked;
                if (!settings.APageOdd && !settings.APageEven)
                {
                    settings.APageEven = true;
                    checkPageEven.Checked = true;
                }
                settings.SaveSettings();
                OnChangeSettings();
                OddEvenClicked = false;
            }
            
        }

        /// <summary>
        /// Same rule as the odd handler with roles swapped: clearing even while odd is off turns
        /// odd back on, so printing never has zero sides selected.
        /// </summary>
        private void checkPageEven_Click(object sender, EventArgs e)
        {
            Settings settings = Settings.GetInstance();
            if(checkPageEven.Checked && checkPageOdd.Checked)
                settings.APrintReversed = false;
            if(!OddEvenClicked)
            {
                OddEvenClicked = true;
                settings.APageEven = checkPageEven.Checked;
                if (!settings.APageOdd && !settings.APageEven)
                {
                    settings.APageOdd = true;
                    checkPageOdd.Checked = true;
                }
                settings.SaveSettings();
                OnChangeSettings();
                OddEvenClicked = false;
            }
        }
        #endregion

        /// <summary>
        /// The list depends on the cached printer paper sizes and on the ignore-size and fix-A4
        /// settings.
        /// </summary>
        private void FillPaperSizeCombo()
        {
            Settings settings = Settings.GetInstance();
            CustomEnvelopeSpec.FillPaperSizeCombo(cboxEnvelope, m_Document_PrinterSettings_PaperSizes, settings.AIgnoreSize, settings.AFixSizeA4);
        }

        /// <summary>
        /// Reads the type of the selected combo entry, so an entry must be selected.
        /// </summary>
        public EnvelopeSize GetCurrentEnvelopeSize()
        {
            EnvelopeSpec item = (EnvelopeSpec)cboxEnvelope.SelectedItem;
            return (EnvelopeSize)item.Type;
        }

        #region Методы - обработчики нажатия кнопок на панели
        /// <summary>
        /// The settings dialog gets live updates: its ChangeEvent is wired to OnChangeSettings
        /// while it is open, OK applies the settings once more, and the handler is removed
        /// afterwards so the closed dialog no longer calls this form.
        /// </summary>
        private void DoEditSettings()
        {
            FormSettings settings = new FormSettings(m_Document);
            FormSettings.ChangeHandler ChangeHandler = new FormSettings.ChangeHandler(this.OnChangeSettings);
            settings.ChangeEvent += ChangeHandler;
			
            if (settings.ShowDialog(this) == DialogResult.OK)
                this.OnChangeSettings();

            settings.ChangeEvent -= ChangeHandler;
        }

        /// <summary>
        /// Fills the printer cache from the given settings. When the printer is invalid only the
        /// validity flag changes, and the previous name and paper list stay as they were.
        /// </summary>
        private void PreLoadPrinterSettingsInfo(PrinterSettings ps)
        {
            m_Document_PrinterSettings_IsValid = ps.IsValid;
            if (m_Document_PrinterSettings_IsValid)
            {
                m_Document_PrinterSettings_PrinterName = ps.PrinterName;
                // The list is cleared before refilling, so a new printer's paper sizes replace the
                // old ones rather than being appended.
                m_Document_PrinterSettings_PaperSizes.Clear();
                IEnumerable eapsizes = ps.PaperSizes;
                foreach (PaperSize item in eapsizes)
                {
                    m_Document_PrinterSettings_PaperSizes.Add(item);
                }
            }
        }

        /// <summary>
        /// Lets the user choose a printer. On OK the dialog's settings become the document's, the
        /// cache and status bar are refreshed, and the preview gets the document only if the new
        /// printer is valid.
        /// </summary>
        private void DoEditPrinterSettings()
        {
            PrintDialog dlg = new PrintDialog();
            dlg.Document = m_Document;
            if (dlg.ShowDialog(this) == DialogResult.OK)
            {
                if(m_Document == null)
                    ctlStatusbarPrinter.Text = string.Empty;
                else
                {
                    // The dialog's settings object is assigned to the document and then read back
                    // into the cache, so paper matching uses the new printer's sizes.
                    PrinterSettings ps = dlg.PrinterSettings;
                    m_Document.PrinterSettings = ps;
                    PreLoadPrinterSettingsInfo(ps);
                    ctlStatusbarPrinter.Text = m_Document_PrinterSettings_PrinterName;
                    if(m_Document.PrinterSettings.IsValid)
                        ctlPreview.Document = m_Document;
                }
                // Reapplies paper size and orientation, because the new printer may offer
                // different paper sizes.
                this.OnChangeSettings();
            }
        }
        #endregion
        #region Обработка комбо Zoom
        /// <summary>
        /// Fires both for list picks and for typing, and also when UpdateControls writes the text;
        /// that write re-enters UpdateControls only to hit its re-entry guard.
        /// </summary>
        private void cmbZoom_TextChanged(object sender, EventArgs e)
        {
            // Example: "150%" becomes "150", is parsed to 150 and sets a zoom of 1.5.
            string sZoom = cmbZoom.Text.Replace("%", string.Empty);

            double zoom = 100.0;
            try
            {
                // Parsing uses the current culture; any text that does not parse, such as a
                // half-typed value, is ignored and the zoom stays unchanged.
                zoom = Double.Parse(sZoom);
            }
            catch
            {
                return;
            }

            // Values outside 10–500 are ignored, the same range DoZoomIn and DoZoomOut clamp to;
            // typing "5" on the way to "50" therefore changes nothing until the number is
            // complete.
            if (zoom < 10 || zoom > 500)
                return;

            ctlPreview.Zoom = zoom/100.0;
            UpdateControls();
            // Focus goes back to the preview so the Page Up/Page Down handling, which needs the
            // preview focused, works right away.
            ctlPreview.Focus();
        }
        #endregion
        #region Обработка клавиш
        /// <summary>
        /// The same handler is wired to the form, the preview and the toolbar. Because KeyPreview
        /// is on, the form raises its own KeyUp for keys pressed in child controls, so only the
        /// form's call is handled and each key acts once.
        /// </summary>
        private void FormPrintPreview_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (sender != this)
                return;
            // Virtual key codes for numeric-keypad plus and minus zoom in and out from anywhere in
            // the form.
            if(e.KeyValue == 107)
                this.DoZoomIn();
            else if(e.KeyValue == 109)
                this.DoZoomOut();
            // Page keys only navigate while the preview has focus, so they do not clash with the
            // zoom combo.
            if(ctlPreview.ContainsFocus)
            {
                // Codes 34 and 33 are Page Down and Page Up; each is bounded by the envelope
                // count, matching the enabled state of the toolbar arrows.
                if( e.KeyValue == 34 && m_CurrentEnvelope < (m_EnvelopeCount - 1) )
                    GoToNextPage();
                if( e.KeyValue == 33 && m_CurrentEnvelope > 0 )
                    GoToPrevPage();
                // Refreshes after any key while the preview is focused, which also shows the zoom
                // change made above.
                this.UpdateControls();
            }
        }
        #endregion
        #region Копирование и сравнение настроек печати
        /// <summary>
        /// Combo index of the envelope entry last printed successfully, or -1 when nothing has been
        /// printed or the last print attempt has not finished.
        /// </summary>
        int _lastPrintDocument = -1;
        /// <summary>
        /// Snapshot of the settings used for the last successful print, keyed by setting name; it
        /// is compared with the current settings before printing again.
        /// </summary>
        Dictionary<string, object> _lastSettingsPrint = new Dictionary<string, object>();
        /// <summary>
        /// Adds rather than sets entries, so it must run on the empty dictionary that DoPrintNow
        /// creates right before printing; a second call on the same dictionary would throw on
        /// duplicate keys.
        /// </summary>
        private void CopyLastSetting(Settings settings)
        {
            _lastSettingsPrint.Add("ADrawFrames", settings.ADrawFrames);
            _lastSettingsPrint.Add("AIgnoreSize", settings.AIgnoreSize);
            _lastSettingsPrint.Add("AFixSizeA4", settings.AFixSizeA4);
            _lastSettingsPrint.Add("AHighlightPage", settings.AHighlightPage);
            _lastSettingsPrint.Add("AHighlightPrintableArea", settings.AHighlightPrintableArea);
            _lastSettingsPrint.Add("ATranspose", settings.ATranspose);
            _lastSettingsPrint.Add("ALogoFilename", settings.ALogoFilename);
            _lastSettingsPrint.Add("ALogoX", settings.ALogoX);
            _lastSettingsPrint.Add("ALogoY", settings.ALogoY);
            _lastSettingsPrint.Add("AWidthLogo", settings.AWidthLogo);
            _lastSettingsPrint.Add("AHeightLogo", settings.AHeightLogo);
            _lastSettingsPrint.Add("ALogoAligmnentV", settings.ALogoAligmnentV);
            _lastSettingsPrint.Add("ALogoAligmnentH", settings.ALogoAligmnentH);
            _lastSettingsPrint.Add("ADrawLogo", settings.ADrawLogo);
            _lastSettingsPrint.Add("ALogoFill", settings.ALogoFill);
            _lastSettingsPrint.Add("ALogoKeepProportion", settings.ALogoKeepProportion);
            _lastSettingsPrint.Add("ALogoUseImageSize", settings.ALogoUseImageSize);
            _lastSettingsPrint.Add("AXEnvOffset", settings.AXEnvOffset);
            _lastSettingsPrint.Add("AEnvAligmnentH", settings.AEnvAligmnentH);
            _lastSettingsPrint.Add("AEnvAligmnentV", settings.AEnvAligmnentV);
            _lastSettingsPrint.Add("AEvenOdd", settings.AEvenOdd);
            _lastSettingsPrint.Add("APageOdd", settings.APageOdd);
            _lastSettingsPrint.Add("APageEven", settings.APageEven);
            _lastSettingsPrint.Add("APrintSomeEnv", settings.APrintSomeEnv);
            _lastSettingsPrint.Add("APrintBorder", settings.APrintBorder);
            _lastSettingsPrint.Add("APrintReversed", settings.APrintReversed);
            _lastSettingsPrint.Add("AMarginLeft", settings.AMarginLeft);
            _lastSettingsPrint.Add("AMarginTop", settings.AMarginTop);
            _lastSettingsPrint.Add("AMarginRight", settings.AMarginRight);
            _lastSettingsPrint.Add("AMarginBottom", settings.AMarginBottom);
            // The stored key is "AAddNumberToNot" and SettingsMatch reads the same spelling, so
            // both places must change together.
            _lastSettingsPrint.Add("AAddNumberToNot", settings.AAddNumberToNote);
            _lastSettingsPrint.Add("AAddNoteToAddress", settings.AAddNoteToAddress);
        }

        /// <summary>
        /// Returns false at the first stored value that differs from the current one. Each cast
        /// must match the type stored by CopyLastSetting, and the string logo file name is compared
        /// by value. Settings not listed here, such as the envelope size, do not count as a change.
        /// </summary>
        private bool SettingsMatch(Settings settings)
        {
            if ((bool)_lastSettingsPrint["ADrawFrames"] != settings.ADrawFrames)
                return false;
            if ((bool)_lastSettingsPrint["AIgnoreSize"] != settings.AIgnoreSize)
                return false;
            if ((bool)_lastSettingsPrint["AFixSizeA4"] != settings.AFixSizeA4)
                return false;
            if ((bool)_lastSettingsPrint["AHighlightPage"] != settings.AHighlightPage)
                return false;
            if ((bool)_lastSettingsPrint["AHighlightPrintableArea"] != settings.AHighlightPrintableArea)
                return false;
            if ((bool)_lastSettingsPrint["ATranspose"] != settings.ATranspose)
                return false;
            if ((string)_lastSettingsPrint["ALogoFilename"] != settings.ALogoFilename)
                return false;
            if ((float)_lastSettingsPrint["ALogoX"] != settings.ALogoX)
                return false;
            if ((float)_lastSettingsPrint["ALogoY"] != settings.ALogoY)
                return false;
            if ((float)_lastSettingsPrint["AWidthLogo"] != settings.AWidthLogo)
                return false;
            if ((float)_lastSettingsPrint["AHeightLogo"] != settings.AHeightLogo)
                return false;
            if ((AlignMode)_lastSettingsPrint["ALogoAligmnentV"] != settings.ALogoAligmnentV)
                return false;
            if ((AlignMode)_lastSettingsPrint["ALogoAligmnentH"] != settings.ALogoAligmnentH)
                return false;
            if ((bool)_lastSettingsPrint["ADrawLogo"] != settings.ADrawLogo)
                return false;
            if ((bool)_lastSettingsPrint["ALogoFill"] != settings.ALogoFill)
                return false;
            if ((bool)_lastSettingsPrint["ALogoKeepProportion"] != settings.ALogoKeepProportion)
                return false;
            if ((bool)_lastSettingsPrint["ALogoUseImageSize"] != settings.ALogoUseImageSize)
                return false;
            if ((float)_lastSettingsPrint["AXEnvOffset"] != settings.AXEnvOffset)
                return false;
            if ((AlignMode)_lastSettingsPrint["AEnvAligmnentH"] != settings.AEnvAligmnentH)
                return false;
            if ((AlignMode)_lastSettingsPrint["AEnvAligmnentV"] != settings.AEnvAligmnentV)
                return false;
            if ((bool)_lastSettingsPrint["AEvenOdd"] != settings.AEvenOdd)
                return false;
            if ((bool)_lastSettingsPrint["APageOdd"] != settings.APageOdd)
                return false;
            if ((bool)_lastSettingsPrint["APageEven"] != settings.APageEven)
                return false;
            if ((bool)_lastSettingsPrint["APrintSomeEnv"] != settings.APrintSomeEnv)
                return false;
            if ((bool)_lastSettingsPrint["APrintBorder"] != settings.APrintBorder)
                return false;
            if ((bool)_lastSettingsPrint["APrintReversed"] != settings.APrintReversed)
                return false;
            if ((float)_lastSettingsPrint["AMarginLeft"] != settings.AMarginLeft)
                return false;
            if ((float)_lastSettingsPrint["AMarginTop"] != settings.AMarginTop)
                return false;
            if ((float)_lastSettingsPrint["AMarginRight"] != settings.AMarginRight)
                return false;
            if ((float)_lastSettingsPrint["AMarginBottom"] != settings.AMarginBottom)
                return false;
            if ((bool)_lastSettingsPrint["AAddNumberToNot"] != settings.AAddNumberToNote)
                return false;
            if ((bool)_lastSettingsPrint["AAddNoteToAddress"] != settings.AAddNoteToAddress)
                return false;
            return true;
        }
        #endregion
        #region Обработка нажатия кнопки "немедленного запуска печати"
        /// <summary>
        /// Prints the document, first asking for confirmation when the same envelope entry and the
        /// same settings snapshot were already printed. A print failure with an invalid printer
        /// leads to the printer dialog instead of an exception.
        /// </summary>
        private void DoPrintNow()
        {
            bool printingNow = true;
            Settings settings = Settings.GetInstance();
            // All four conditions must hold for the question to appear; after a failed print the
            // index is -1, so the next attempt proceeds without asking.
            if (_lastPrintDocument != -1 && _lastSettingsPrint != null && cboxEnvelope.SelectedIndex == _lastPrintDocument && SettingsMatch(settings))
                printingNow = OBVEVO.Common.Alert.YesNo(this, "Выбранные документы с текущими настройками уже были распечатаны, повторить печать?");
            
            if (printingNow)
            {
                // The previous record is discarded before printing, so a failed print leaves no
                // record and cannot trigger the repeat question.
                _lastSettingsPrint = new Dictionary<string,object>();
                _lastPrintDocument = -1;
                bool errorSetPrinter = false;
                // GetKeyState reports a pressed key with its high bit set, which makes the
                // returned short negative.
                bool keyShift = CommonUtils.GetKeyState(0x10)<0; //shift
                bool keyControl = CommonUtils.GetKeyState(0x11)<0; //control
                try
                {
                    // Debug output is turned on only when Shift and Ctrl are both held and the
                    // user confirms the test print; in every other case it is false.
                    RealGraphicPrinter.Debug = keyShift && keyControl && CommonUtils.AlertYesNo(this, "Хотите произвести тестовую печать?");
                    m_Document.Print();
                    // The entry index and settings are recorded only after Print returns without
                    // an exception.
                    _lastPrintDocument = cboxEnvelope.SelectedIndex;
                    CopyLastSetting(settings);
                }
                catch (Exception ex)
                {
                    // The failure is logged; with a valid cached printer the exception is thrown
                    // on to the caller after the finally block, otherwise it is treated as a
                    // missing printer.
                    FormPrintPreview.log.Error("FormPrintPreview_KeyUp", ex);

                    if (m_Document_PrinterSettings_IsValid)

                       throw ex;
                    // Checked after the finally block, so debug logs are packed up before the
                    // printer dialog opens.
                    errorSetPrinter = true;
                }
                finally
                {
                    // After a test print, the log files are gathered into a zip archive and
                    // wrapped into a mail file built from an embedded template, which is then
                    // opened with the shell.
                    if (RealGraphicPrinter.Debug)
                    {
                        RealGraphicPrinter.Debug = false;
                        ArrayList filesInLogs = new ArrayList();
                        string zipFilename = Path.Combine(Settings.DirectoryLogs, "PrintEnvelopeLog.zip");
                        string logFilename = Path.Combine(Settings.DirectoryLogs, "PrintEnvelope.DLL.pe.log.txt");
                        string imgFilename = Path.Combine(Settings.DirectoryLogs, "PrintEnvelope.DLL.pe.png");

                        // Files whose names end in "log" are copied to the same name plus ".txt",
                        // replacing older copies, and the copies rather than the originals are
                        // listed for the archive.
                        foreach (string file in Directory.GetFiles(Settings.DirectoryLogs, "*log"))
                        {
                            filesInLogs.Add(file + ".txt");
                            if (File.Exists(file + ".txt"))
                                File.Delete(file + ".txt");
                            File.Copy(file, file + ".txt");
                        }

                        if (File.Exists(logFilename))
                            filesInLogs.Add(logFilename);
                        if (File.Exists(imgFilename))
                            filesInLogs.Add(imgFilename);
                        // The test-print log and image are added only when they exist, so the
                        // archive holds whatever the test run produced.
                        ConstrUtils.CompressFiles(zipFilename, (string[])filesInLogs.ToArray(typeof(string)));

       
                        Type type = this.GetType();
                        Assembly myAssembly = type.Assembly;
                        // The mail body comes from a template resource stored next to this type's
                        // namespace; its placeholders are filled in below.
                        Stream stream = myAssembly.GetManifestResourceStream(type, "MailTemplate.txt");

                        StreamReader myStreamReader = new StreamReader(stream);
                        string xmlContext = myStreamReader.ReadToEnd();
                        #region Подстановка данных в заготовку письма
                        xmlContext = xmlContext.Replace("$to", @"support@mailbox.example");
                        xmlContext = xmlContext.Replace("$subject", "Печать конвертов!");
                        xmlContext = xmlContext.Replace("$date", DateTime.Now.ToString());
                        xmlContext = xmlContext.Replace("$text", "Лог файл программы Печать конвертов!");

                        xmlContext = xmlContext.Replace("$html", @"<h1>Лог файл программы Печать конвертов!</h1>");

                        FileStream file2zip = File.OpenRead(zipFilename);
                        byte[] fileData = new byte[0];
                        // Reads the whole archive into a buffer sized to the file length, for
                        // base64 encoding as the attachment content.
                        while (file2zip.Position != file2zip.Length)
                        {
                            fileData = new byte[file2zip.Length];
                            file2zip.Read(fileData, 0, (int)file2zip.Length);
                        }
                        file2zip.Close();
                        string file_to_mime_base64 = Convert.ToBase64String(fileData);

                        // "$filecontent" must be replaced before "$file", because "$file" is a
                        // prefix of it and would otherwise break that placeholder.
                        xmlContext = xmlContext.Replace("$filecontent", file_to_mime_base64);
                        xmlContext = xmlContext.Replace("$file", Path.GetFileName(zipFilename));
                        #endregion
                        // The mail file sits next to the archive and any older one is deleted
                        // first.
                        string emlFilename = zipFilename + ".eml";
                        if (File.Exists(emlFilename))
                            File.Delete(emlFilename);
                        StreamWriter SW = new StreamWriter(zipFilename + ".eml");
                        SW.Write(xmlContext);
                        SW.Close();
                        // Shell execute opens the mail file with the application registered for
                        // that file type.
                        Process p = Process.Start(new ProcessStartInfo(emlFilename) { UseShellExecute = true });
                    }
                }
                // Runs only when printing failed with an invalid printer, and only after the debug
                // handling has finished.
                if (errorSetPrinter)
                    ForceSetPrinter();
            }
        }
        #endregion
        #region Обработка нажатия на кнопку "Кому/куда/От кого/откуда"
        /// <summary>
        /// Edits the address data of the envelopes on the current page: with several envelopes per
        /// page and APrintSomeEnv on, a popup menu lets the user pick which one; otherwise one
        /// record is edited directly.
        /// </summary>
        private void DoEditEnvelopeData()
        {
            
            int coun_env_on_page = print_manager.m_CountEnvOnPage;
            // Example: 2 envelopes per page on page index 3 starts at record 6; with 7 records the
            // slice holds min(2, 7 − 6) = 1 record.
            int index = coun_env_on_page * this.m_CurrentEnvelope;

            // The slice holds references to the same Data objects, so edits made through the menu
            // change m_DataArr.
            Data[] data = new Data[Math.Min(coun_env_on_page, m_DataArr.Length - index)];
            Array.Copy((Array)m_DataArr, index, (Array)data, 0, data.Length);

            Settings settings = Settings.GetInstance();
            if (settings.APrintSomeEnv && coun_env_on_page > 1)
            {
                PopupMyMenuHelper menu = new PopupMyMenuHelper(data, this.tbbEnvelopeData, new MyMenuHelper.EditData(EditEnvelopeData));
                // The menu opens just below the data button, 10 pixels in from its left edge,
                // converted from client to screen coordinates.
                menu.ShowPopupMenu(this.PointToScreen(new Point(DisplayRectangle.X+ tbbEnvelopeData.Rectangle.X + 10, DisplayRectangle.Y + tbbEnvelopeData.Rectangle.Y + tbbEnvelopeData.Rectangle.Height)));
            }
            else
                this.EditEnvelopeData(m_DataArr[m_CurrentEnvelope]);
        }

        /// <summary>
        /// Opens the address dialog for one record. Its ChangeEvent re-renders the preview while
        /// the dialog is open, and the handler is removed when it closes.
        /// </summary>
        private void EditEnvelopeData(Data data)
        {
            Settings settings = Settings.GetInstance();
            FormEnvelopeData frm = new FormEnvelopeData(data);
            FormEnvelopeData.ChangeHandler ChangeHandler = new FormEnvelopeData.ChangeHandler(OnChangeSettings);
            // The dialog is told whether the active custom blank is the one configured for
            // envelopes or the one for notifications; both require the CustomBlank envelope type.
            frm.isCustomBlankEnvelope = 
                (settings.AEnvelopeSize == EnvelopeSize.CustomBlank && settings.ACustomBlankIndex == Manager.Instance.CurrentIndex);
            frm.isCustomBlankNotification = 
                (settings.AEnvelopeSize == EnvelopeSize.CustomBlank && settings.ACustomBlankNotificationIndex == Manager.Instance.CurrentIndex);
            frm.ChangeEvent += ChangeHandler;
            frm.ShowDialog(this);
            frm.ChangeEvent -= ChangeHandler;
        }
        #endregion
        #region OnChangeSettings - обработка события "изменился формат конверта"
        /// <summary>
        /// Chooses the printer paper for an envelope in steps. First the size nearest the envelope
        /// paper is used, unless ignore-size or fix-A4 is on. Next comes the size nearest A4 (when
        /// fix-A4 is on) or the envelope's A-series size. When that also fails, the envelope paper
        /// is returned for any A-series size not named "A3". For "A3", an exact A4 is tried before
        /// falling back to the envelope paper.
        /// </summary>
        public static PaperSize FixPaperSize(EnvelopeMetrics metrics, IEnumerable sizes)
        {
            log.Debug(string.Format("FormPrintPreview.FixPaperSize for {0}", metrics.EnvelopeName));
            PaperSize envelope_paper = metrics.PaperSize;
            PaperSize application_paper = PrintingUtils.FindNearPaperSize(envelope_paper, sizes);

            Settings settings = Settings.GetInstance();

            // Both flags must be off for the envelope-sized paper to be accepted; with either on,
            // the method goes straight to the larger-sheet search.
            if (!settings.AIgnoreSize && !settings.AFixSizeA4)
                if (application_paper != null)
                {
                    log.Debug("FindNearPaperSize(envelope_paper)!=null");
                    return application_paper;
                }
            // The second search looks for a larger sheet the envelope can be printed on, using A4
            // when fix-A4 is set and otherwise the envelope's A-series size.
            log.Debug("FindNearPaperSize(envelope_paper)==null");

            // пытаемся найти ближайший больший формат
            application_paper = PrintingUtils.FindNearPaperSize((settings.AFixSizeA4) ? PrintEnvelopeManager.PaperSizeA4 : metrics.PaperSizeA, sizes);
            if (application_paper != null)
            {
                log.Debug("FindNearPaperSize(metrics.PaperSizeA)!=null");
                return application_paper;
            }
            log.Debug("FindNearPaperSize(metrics.PaperSizeA)==null");

            // For any A-series size other than A3 the envelope's own paper is returned unchanged;
            // the log texts in this branch and the next are the wrong way round relative to the
            // test.
            if (metrics.PaperSizeA.PaperName != @"A3")
            {
                log.Debug(@"metrics.PaperSizeA.PaperName==""A3""");
                return envelope_paper;
            }
            log.Debug(@"metrics.PaperSizeA.PaperName!=""A3""");

            // Пытаемся поставить A4 последней возможностью
            application_paper = PrintingUtils.FindExactPaperKind(PaperKind.A4, sizes);
            // For A3 an exact A4 entry is tried, since that sheet is more common; the envelope
            // paper is the last resort.
            if (application_paper != null)
                return application_paper;

            return envelope_paper;
        }
        /// <summary>
        /// Central refresh after any settings change: it applies orientation and paper to the
        /// document, passes the paper to the print manager, sets the preview start page and row
        /// count, updates the status text, and invalidates the preview so the pages are generated
        /// again.
        /// </summary>
        private void OnChangeSettings()
        {
            log.Debug("FormPrintPreview.OnChangeSettings();");
            if (m_Document != null)
            {
                Settings settings = Settings.GetInstance();
                EnvelopeSize envSize = (EnvelopeSize)settings.AEnvelopeSize;
                EnvelopeMetrics metrics = Factory.Metrics(envSize);
                PaperSize printer_paper = FormPrintPreview.FixPaperSize(metrics, m_Document_PrinterSettings_PaperSizes);
                // Landscape is the inverse of the transpose setting and is written only when it
                // differs.
                if (m_Document.DefaultPageSettings.Landscape != !(bool)settings.ATranspose)
                    m_Document.DefaultPageSettings.Landscape = !(bool)settings.ATranspose;
                log.Debug(string.Format("FormPrintPreview.m_Document.DefaultPageSettings.PaperSize= {0};", printer_paper.PaperName));
                m_Document.DefaultPageSettings.PaperSize = printer_paper;
                if (print_manager != null)
                {
                    log.Debug("print_manager.m_DefaultPaperSize= printer_paper;");
                    // The print manager gets the same paper as the document so that its page
                    // layout matches what is printed.
                    print_manager.m_DefaultPaperSize = printer_paper;
                }
                log.Debug(string.Format("FormPrintPreview.m_Document.DefaultPageSettings.PaperSize= {0};", m_Document.DefaultPageSettings.PaperSize));

                // Rows equal pages per envelope, so a two-sided envelope shows front and back
                // stacked, and the start page is recomputed because the page count per envelope
                // may have changed.
                int pages_per_env = PagesPerEnvelope(envSize);
                ctlPreview.StartPage = m_CurrentEnvelope * pages_per_env;
                ctlPreview.Rows = pages_per_env;
                ctlStatusbarStatus.Text = UCCommons.BuildEnvelopeString(envSize, m_Document_PrinterSettings_PaperSizes);
            }

            log.Debug(string.Format("ctlPreview.InvalidatePreview for Rows={0}, StartPage={1}", ctlPreview.Rows, ctlPreview.StartPage));
            // Runs even without a document, so the preview control always discards pages rendered
            // earlier.
            ctlPreview.InvalidatePreview();
        }
        #endregion

        /// <summary>
        /// Raises the static closing event with this form as sender; closing is not cancelled here.
        /// </summary>
        private void FormPrintPreview_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (StaticOnClosing != null)
                StaticOnClosing(this, new EventArgs());
        }

        /// <summary>
        /// Callback from the print manager after it lays out pages; it replaces the navigation
        /// limit and refreshes the arrow buttons and labels.
        /// </summary>
        private void SetPageCount(int count)
        {
            m_EnvelopeCount = count;
            UpdateControls();
        }
    }
}
