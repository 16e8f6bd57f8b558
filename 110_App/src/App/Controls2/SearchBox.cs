/*
 * Pairs a drop-down of text-match modes with a query text box and moves their state in and out of
 * an IReportPage entry. The mode's combo index is stored as the page's data and the query text as
 * its name. Every edit of the text invokes the subscribed change handler with true. The
 * constructor fills the mode list, leaving out EndsWith when asked to.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using App.Core2;
using App.Grid;
using App.Storage;
using Reporting;

namespace App.Controls2
{
    public class SearchBox : UserControl, IStatement, IConfigurable
    {
        private QueryNode details;
        private FlagChangedHandler changeHandler;
        private IContainer components;
        private ComboBox modeComboBox;
        internal TextBox QueryBox;
        private IReportPage page;
        /// <summary>
        /// When false, the constructor leaves TextMatchMode.EndsWith out of the mode list.
        /// </summary>
        private bool includeEndsWith = true;

        public void SetChangeHandler(FlagChangedHandler handler)
        {
            // Handlers are combined with +=, so adding the same handler twice makes it run twice
            // per text change.
            changeHandler += handler;
        }

        public void RemoveChangeHandler(FlagChangedHandler handler)
        {
            changeHandler -= handler;
        }

        public SearchBox() : this(true)
        {
        }

        public SearchBox(bool includeEndsWith)
        {
            this.includeEndsWith = includeEndsWith;
            InitializeComponent();
            // Enum.GetValues returns the modes in ascending value order, so the combo items follow
            // that order, minus EndsWith when it is excluded.
            foreach (TextMatchMode mode in Enum.GetValues(typeof(TextMatchMode)))
            {
                if (this.includeEndsWith || mode != TextMatchMode.EndsWith)
                    modeComboBox.Items.Add(EnumCaption.GetCaption(mode));
            }
            modeComboBox.TabStop = false;
            // Starts on the first mode, so SelectedIndex is 0 rather than -1 until SetEntry or the
            // user changes it.
            modeComboBox.SelectedIndex = 0;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            QueryBox = new TextBox();
            modeComboBox = new ComboBox();
            SuspendLayout();
            // 
            // QueryBox
            // 
            QueryBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            QueryBox.Location = new Point(168, 10);
            QueryBox.MaxLength = 255;
            QueryBox.Name = "cbbDocumentType";
            QueryBox.Size = new Size(292, 21);
            QueryBox.TabIndex = 1;
            QueryBox.Text = "";
            QueryBox.TextChanged += new EventHandler(QueryBox_TextChanged);
            // 
            // modeComboBox
            // 
            modeComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            modeComboBox.Location = new Point(10, 10);
            modeComboBox.Name = "cbbType";
            modeComboBox.Size = new Size(150, 21);
            modeComboBox.TabIndex = 0;
            // 
            // SearchBox
            // 
            Controls.Add(modeComboBox);
            Controls.Add(QueryBox);
            Font = new Font("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            Name = "ucDocumentRow";
            Size = new Size(470, 40);
            ResumeLayout(false);
        }

        private void QueryBox_TextChanged(object sender, EventArgs e)
        {
            // Fires on every keystroke or programmatic text change, including the one made by
            // SetEntry; the null check covers the case of no subscriber.
            if (changeHandler != null)
                changeHandler.Invoke(true);
        }

        public IReportBundle GetEntry()
        {
            if (page != null)
            {
                // The stored page is updated in place from the current controls before it is
                // returned; with no page set, null is returned and nothing is written.
                page.SetData((TextMatchMode)modeComboBox.SelectedIndex);
                page.SetName(QueryBox.Text);
            }
            return (IReportBundle)page;
        }

        public void SetEntry(IReportBundle entry)
        {
            // The same object is kept, so a later GetEntry writes back into the entry the caller
            // passed; a null entry leaves the controls as they are.
            page = (IReportPage)entry;
            if (page != null)
            {
                // The page's stored data is cast back to an int and used directly as the combo
                // index.
                modeComboBox.SelectedIndex = (int)page.GetData();
                QueryBox.Text = page.GetName();
            }
        }

        public QueryNode GetDetails()
        {
            return details;
        }

        public void SetDetails(QueryNode value)
        {
            details = value;
        }

        public int GetCount()
        {
            return 70;
        }

        public void RegisterHandler(EventHandler handler)
        {
        }

        public void BindValidator(FormValidator validator)
        {
        }
    }
}
