/*
 * A modal form that asks for the values of a filter's call-time conditions, meaning those saved
 * with IsFilled false. It builds one FilterConditionControl per such condition and stacks them
 * vertically, then sizes the form to fit. HashTable records each control's original position in
 * FieldFilters. On Apply, every control is validated, and each edited item is written back into
 * the filter at that position.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;

using OBVEVO.Common;
using OBVEVO.Common.CS;

using GARTARO.Filters.Core;

namespace GARTARO.Filters.GUI
{
    /// <summary>
    /// Summary description for FilterTemplateDialog.
    /// </summary>
    public class FilterTemplateDialog : Form, IFilterSpecificatorList
    {
        private Button buttonApplyFilter;
        private Button buttonCancel;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;


        private NamedCustomDBFilter CurrentFilter
        {
            get
            {
                return args.Filter;
            }
        }



        /// <summary>
        /// HashTable is indexed by control TabIndex and holds positions in FieldFilters. For
        /// example, items [filled, unfilled, unfilled] give [1, 2].
        /// </summary>
        private ArrayList ConditionControls = new ArrayList();
        private ArrayList Tags = new ArrayList();
        private ArrayList HashTable = new ArrayList();
        private FilterTemplateDialogArguments args;

        /// <summary>
        /// Public constructor with FilterTemplateDialogArguments
        /// </summary>
        /// <param name="args">ref to FilterTemplateDialogArguments</param>
        public FilterTemplateDialog(FilterTemplateDialogArguments args)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            buttonApplyFilter.DialogResult = DialogResult.OK;
            buttonCancel.DialogResult = DialogResult.Cancel;

            this.args = args;

            DataLoad();
        }

        /// <summary>
        /// Fill(this) first populates Tags through AddSpecNode, so GetHashNumber can match each
        /// condition to its spec tag.
        /// </summary>
        public void DataLoad()
        {
            this.Text = CurrentFilter.Name;

            // Running vertical position; each control's height is added to it as the control is
            // placed.
            int ynow = 10;

            CurrentFilter.FieldSpecificators.Fill(this);

            int tabindex = 0, nFiltr = 0;

            foreach (CustomFilterItem cfi in CurrentFilter.FieldFilters)
            {
                if (!cfi.IsFilled)
                {
                    int index = GetHashNumber(cfi);

                    if (index != -1)
                    {
                        FilterConditionControl fc = new FilterConditionControl(cfi, (NodeTag)Tags[index], args.Home);

                        fc.Anchor = AnchorStyles.None;

                        ConditionControls.Add(fc);

                        fc.Location = new Point(0, ynow);
                        // ResizeControl is given the width 508 and returns the height to advance
                        // by.
                        ynow += fc.ResizeControl(508);

                        fc.TabIndex = tabindex;
                        if (tabindex == 0 && fc.CanFocus)
                            fc.Focus();

                        tabindex++;

                        HashTable.Add(nFiltr);
                    }
                    else
                    {
                        // A condition with no matching spec ends loading early. No control is
                        // added and the buttons are not moved.
                        Alert.Warning(null, "Пользовательский фильтр содержит неверные значения");
                        DialogResult = DialogResult.None;
                        return;
                    }
                }
                // Counts every item, filled or not, so it always equals the item's index in
                // FieldFilters.
                nFiltr++;
            }

            buttonApplyFilter.Location = new Point(buttonApplyFilter.Location.X, ynow);
            buttonApplyFilter.TabStop = false;

            buttonCancel.Location = new Point(buttonCancel.Location.X, ynow);
            buttonCancel.TabStop = false;

            // Reserves a row for the buttons plus a margin. For two controls of heights 30 and 40:
            // ynow goes 10, 40, 80; the buttons sit at y 80, and the form becomes 515 by 148.
            ynow += 28;

            this.Size = new Size(515, ynow + 40);

            foreach (UserControl fc in ConditionControls)
                this.Controls.Add(fc);

            FormBorderStyle = FormBorderStyle.FixedDialog;
        }




        /// <summary>
        /// Method for DataLoad()
        /// Returns the hash number of the CustomFilterItem
        /// </summary>
        /// <param name="cfi">CustomFilterItem</param>
        /// <returns>Integer</returns>
        private int GetHashNumber(IFilterItem cfi)
        {
            // Returns the index of the first non-null tag with the same id, or -1 if there is
            // none.
            int hn = -1;

            for (int i = 0; i < Tags.Count; i++)
            {
                NodeTag node_tag = (NodeTag)Tags[i];

                if ((node_tag != null) && (node_tag.id == cfi.id))
                {
                    hn = i;
                    break;
                }
            }

            return hn;
        }




        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }


        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.buttonApplyFilter = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // buttonApplyFilter
            // 
            this.buttonApplyFilter.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonApplyFilter.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.buttonApplyFilter.Location = new System.Drawing.Point(10, 10);
            this.buttonApplyFilter.Name = "buttonApplyFilter";
            this.buttonApplyFilter.Size = new System.Drawing.Size(235, 23);
            this.buttonApplyFilter.TabIndex = 0;
            this.buttonApplyFilter.Text = "Применить фильтр";
            this.buttonApplyFilter.Click += new System.EventHandler(this.ApplyClick);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonCancel.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.buttonCancel.Location = new System.Drawing.Point(257, 10);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(235, 23);
            this.buttonCancel.TabIndex = 1;
            this.buttonCancel.Text = "Отменить";
            // 
            // FilterTemplateDialog
            // 
            this.AcceptButton = this.buttonApplyFilter;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(502, 43);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.buttonCancel,
                                                                          this.buttonApplyFilter});
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FilterTemplateDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// The button's DialogResult is OK. Setting None here keeps the form open when a condition
        /// is invalid.
        /// </summary>
        private void ApplyClick(object sender, EventArgs e)
        {
            if (CheckCorrectFilling())
            {
                FillObjects();
            }
            else
            {
                DialogResult = DialogResult.None;
            }
        }




        /// <summary>
        /// Add specify node...
        /// Additional method for IFilterSpecificatorList
        /// </summary>
        /// <param name="text"></param>
        /// <param name="node_tag"></param>
        public void AddSpecNode(string text, NodeTag node_tag)
        {
            // Adds every tag, null included, with no duplicate check, so indexes follow the order
            // the specs are filled in.
            Tags.Add(node_tag);
        }


        private void FillObjects()
        {
            int j = 0;
            foreach (FilterConditionControl cfv in ConditionControls)
            {
                // Relies on each control's TabIndex still being the one assigned in DataLoad,
                // since that value is the key into HashTable.
                CurrentFilter.FieldFilters[(int)HashTable[cfv.TabIndex]] = cfv.GetModifiedFilterItem();
                j++;
            }
        }


        /// <summary>
        /// Stops at the first invalid control, warns, and moves focus to it.
        /// </summary>
        private bool CheckCorrectFilling()
        {
            foreach (FilterConditionControl fc in ConditionControls)
            {
                if (!fc.ValidateControl())
                {
                    Alert.Warning(this, "Некоторые условия фильтра неверно заполнены");
                    fc.Focus();
                    return false;
                }
            }

            return true;
        }
    }


    /// <summary>
    /// For FilterTemplateDialog constructor
    /// </summary>
    public class FilterTemplateDialogArguments
    {

        /// <summary>
        /// NamedCustomDBFilter object
        /// </summary>
        public NamedCustomDBFilter Filter;

        /// <summary>
        /// Window with container
        /// </summary>
        public object Home;


        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="filter">Filter item</param>
        /// <param name="home">Home window</param>
        public FilterTemplateDialogArguments(NamedCustomDBFilter filter, object home)
        {
            // Filter is read by the dialog, and Home is handed to each condition control.
            this.Filter = filter;
            Home = home;
        }
    }
}
