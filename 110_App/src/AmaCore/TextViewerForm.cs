/*
 * Shows a text file read-only in a docked, scrollable text box and lets the user copy it elsewhere
 * through a Save As menu item. The file is deleted when the window closes. The parameterised
 * constructor records which file to show and how to decode it, the Load handler reads it, and
 * OnClosed removes it. The file therefore only lives as long as this form. The accessor pairs wrap
 * the designer fields. The Save As and Close setters move their Click handlers from the old item
 * to the new one, which is how InitializeComponent wires those items.
 */
using App.Resources;
using System.IO;
using System.Text;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.VisualBasic.CompilerServices;

namespace AmaCore
{
    [ComVisible(true)]
    public class TextViewerForm : Form
    {

        private System.ComponentModel.IContainer components;
        [AccessedThroughProperty("ctlText")]
        private TextBox _contentBox;
        [AccessedThroughProperty("MainMenu1")]
        private MainMenu _menuBar;
        [AccessedThroughProperty("mnuSaveAs")]
        private MenuItem _saveAsMenuItem;
        [AccessedThroughProperty("mnuPrint")]
        private MenuItem _printMenuItem;
        [AccessedThroughProperty("mnuClose")]
        private MenuItem _closeMenuItem;
        /// <summary>
        /// The file that is shown, copied by Save As and deleted on close. It stays empty unless
        /// the constructor with parameters sets it.
        /// </summary>
        private string _filePath = "";
        /// <summary>
        /// When true the text is decoded with Encoding.Default, instead of StreamReader's default
        /// UTF-8 decoding with byte order mark detection.
        /// </summary>
        private bool _useDefaultEncoding = false;

        public TextViewerForm()
        {
            // Load runs only when the form is first shown, so the parameterised constructor has
            // already stored the path by the time the file is read.
            Load += TextViewerForm_Load;
            InitializeComponent();
        }

        [DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal virtual TextBox ContentBox()
        {
            return _contentBox;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetContentBox(TextBox value)
        {
            _contentBox = value;
        }

        internal virtual MainMenu MenuBar()
        {
            return _menuBar;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetMenuBar(MainMenu value)
        {
            _menuBar = value;
        }

        internal virtual MenuItem SaveAsMenuItem()
        {
            return _saveAsMenuItem;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetSaveAsMenuItem(MenuItem value)
        {
            // Unhooks the handler from any previous item before hooking the new one, so replacing
            // or re-setting the item never makes the handler fire twice. Passing null only
            // detaches.
            EventHandler handler = SaveAsMenuItem_Click;
            MenuItem menuItem = _saveAsMenuItem;
            if (menuItem != null)
            {
                menuItem.Click -= handler;
            }
            _saveAsMenuItem = value;
            menuItem = _saveAsMenuItem;
            if (menuItem != null)
            {
                menuItem.Click += handler;
            }
        }

        internal virtual MenuItem PrintMenuItem()
        {
            return _printMenuItem;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetPrintMenuItem(MenuItem value)
        {
            _printMenuItem = value;
        }

        internal virtual MenuItem CloseMenuItem()
        {
            return _closeMenuItem;
        }

        [MethodImpl(MethodImplOptions.Synchronized)]
        internal virtual void SetCloseMenuItem(MenuItem value)
        {
            // Same handler swap as SetSaveAsMenuItem, here for CloseMenuItem_Click.
            EventHandler handler = CloseMenuItem_Click;
            MenuItem menuItem = _closeMenuItem;
            if (menuItem != null)
            {
                menuItem.Click -= handler;
            }
            _closeMenuItem = value;
            menuItem = _closeMenuItem;
            if (menuItem != null)
            {
                menuItem.Click += handler;
            }
        }

        /// <summary>
        /// Creates the controls through the setters so the Click handlers get attached. It fills
        /// the form with the read-only text box and puts the three items directly on the menu bar,
        /// with the print item hidden.
        /// </summary>
        [DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ResourceManager resources = new ResourceManager(typeof(TextViewerForm));
            this.SetContentBox(new TextBox());
            this.SetMenuBar(new MainMenu());
            SetSaveAsMenuItem(new MenuItem());
            SetPrintMenuItem(new MenuItem());
            SetCloseMenuItem(new MenuItem());
            SuspendLayout();
            ContentBox().BackColor = SystemColors.ControlLightLight;
            ContentBox().Dock = DockStyle.Fill;
            ContentBox().Font = new Font(StringTable.Nx(), 9f, FontStyle.Regular, GraphicsUnit.Point, 204);
            ContentBox().Location = new Point(4, 4);
            ContentBox().Multiline = true;
            ContentBox().Name = StringTable.NY();
            ContentBox().ReadOnly = true;
            ContentBox().ScrollBars = ScrollBars.Both;
            ContentBox().Size = new Size(634, 432);
            ContentBox().TabIndex = 0;
            ContentBox().Text = StringTable.ao();
            MenuBar().MenuItems.AddRange(new MenuItem[]{SaveAsMenuItem(),
            PrintMenuItem(),
            CloseMenuItem() });
            SaveAsMenuItem().Index = 0;
            SaveAsMenuItem().Text = StringTable.Ny();
            PrintMenuItem().Index = 1;
            PrintMenuItem().Text = StringTable.NZ();
            PrintMenuItem().Visible = false;
            CloseMenuItem().Index = 2;
            CloseMenuItem().Text = StringTable.bv();
            AutoScaleBaseSize = new Size(5, 14);
            ClientSize = new Size(642, 440);
            Controls.Add(ContentBox());
            DockPadding.All = 4;
            Font = new Font(StringTable.bs(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            Icon = (Icon)resources.GetObject(StringTable.Nz());
            Menu = MenuBar();
            Name = StringTable.nA();
            StartPosition = FormStartPosition.CenterScreen;
            Text = StringTable.na();
            ResumeLayout(false);
        }
        /// <summary>
        /// Runs the parameterless constructor first, so the controls exist before the title is set.
        /// The path argument only feeds the title, while file is the one opened, copied and
        /// deleted.
        /// </summary>
        public TextViewerForm(string path, string file, bool useDefaultEncoding = false) : this()
        {
            _filePath = file;
            _useDefaultEncoding = useDefaultEncoding;
            this.Text = StringTable.nB() + path;
        }
        private void TextViewerForm_Load(object sender, EventArgs e)
        {
            try
            {
                // A failure to open or read, for example a missing file, is reported through
                // MessageDisplay. The text box then keeps the text it got in InitializeComponent.
                FileStream fileStream = File.OpenRead(_filePath);
                StreamReader streamReader;
                if (_useDefaultEncoding)
                {
                    streamReader = new StreamReader(fileStream, Encoding.Default);
                }
                else
                {
                    streamReader = new StreamReader(fileStream);
                }
                ContentBox().Text = streamReader.ReadToEnd();
                fileStream.Close();
            }
            catch (Exception ex)
            {
                MessageDisplay.ShowExceptionMessage(ex, null);
            }
            // Runs on both the success and the error path, leaving the caret at the start with
            // nothing selected.
            ContentBox().SelectionStart = 0;
            ContentBox().SelectionLength = 0;
        }
        /// <summary>
        /// Deletes the shown file once the window has closed, so Save As is the only way to keep a
        /// copy. If the file is already gone, nothing happens.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            if (File.Exists(_filePath))
            {
                File.Delete(_filePath);
            }
        }
        private void CloseMenuItem_Click(object sender, EventArgs e)
        {
            Close();
        }
        private void SaveAsMenuItem_Click(object sender, EventArgs e)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = StringTable.nb();
            saveFileDialog.DefaultExt = StringTable.nC();
            saveFileDialog.Title = StringTable.nc();
            // Any result other than Cancel counts as confirmation.
            if (saveFileDialog.ShowDialog(this) != DialogResult.Cancel)
            {
                string fileName = saveFileDialog.FileName;
                try
                {
                    // Copies instead of moving because the source must stay until OnClosed deletes
                    // it. Overwrite is true, so an existing target file is replaced.
                    File.Copy(_filePath, fileName, true);
                }
                catch (SystemException ex)
                {
                    // IO and access failures derive from SystemException. They appear as a warning
                    // with the exception text, and the form stays open.
                    MessageDisplay.ShowWarning(this, ex.Message);
                }
            }
        }
    }
}
