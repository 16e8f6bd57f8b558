/*
 * A modal form that builds or edits one condition of a NamedCustomDBFilter. The constructor sets
 * the filter and loads the specification list: the filter's specs call back into AddSpecNode,
 * which fills the combo box and the parallel Tags list and skips ids that other conditions already
 * use. Choosing an entry puts that spec's editor control into the panel and hooks it to the shared
 * ValidationContext. On OK, ConditionAddClick clones the editor's item, wraps it, records the fill
 * mode and stores it for CurrentFilterItem. Conditions saved as not filled are the ones
 * FilterTemplateDialog later asks for.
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
    /// Summary description for FilterConditionDialog.
    /// </summary>
    public class FilterConditionDialog : Form, IFilterSpecificatorList
    {
        private Label labelConditionSpecificator;
        private ComboBox cmbConditionSpecificator;
        internal Button buttonAddCondition;
        internal Panel pnlFilterValueEditor;
        private Label labelConditionEditor;
        internal Button buttonCancelModify;
        private RadioButton radioButtonFill;
        private RadioButton radioButtonNotFill;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Passes through to the filter's FieldFilters list. It reads as null, and writes are
        /// dropped, while no filter is set.
        /// </summary>
        private ArrayList m_FilterValues
        {
            get
            {
                if (m_Filter == null) return null;
                else
                    return m_Filter.FieldFilters;
            }

            set
            {
                if (m_Filter != null)
                    m_Filter.FieldFilters = value;
            }
        }

        /// <summary>
        /// Setting a filter also starts a fresh Tags list, because LoadSpecifications appends to
        /// Tags but never clears it.
        /// </summary>
        internal NamedCustomDBFilter Filter
        {
            set
            {
                m_Filter = value;
                Tags = new ArrayList();
            }
        }


        /// <summary>
        /// The item built by the last successful ConditionAddClick. It stays null if the panel
        /// never had an editor or validation failed before any item was built.
        /// </summary>
        internal CustomFilterItem CurrentFilterItem
        {
            get
            {
                return cfi;
            }
        }




        /// <summary>
        /// The order of steps matters here. The edited item must be known before DialogLoad,
        /// because FillKeys keeps that item's own id out of the excluded keys. A modifiedindex of
        /// -1 means a new condition is being added.
        /// </summary>
        public FilterConditionDialog(NamedCustomDBFilter filter, int modifiedindex, object home, bool iscustomsettable)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            this.home = home;
            Filter = filter;

            ctx = new ValidationContext();

            if (modifiedindex > -1)
                CustomFilter = (CustomFilterItem)m_FilterValues[modifiedindex];

            DialogLoad(filter);

            if (modifiedindex > -1)
                DModifyItem(modifiedindex);
            else
                ConditionAddClick();

            // When iscustomsettable is false, the "set at call time" choice cannot be picked.
            if (!iscustomsettable) radioButtonNotFill.Enabled = false;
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


        /// <summary>
        /// FillKeys runs first so that AddSpecNode can skip ids that are already taken. A filter
        /// with no specs raises an exception naming the filter.
        /// </summary>
        private void LoadSpecifications()
        {
            FillKeys();

            cmbConditionSpecificator.Items.Clear();

            if (m_Filter != null)
            {
                FilterItemsSpecs specs = m_Filter.FieldSpecificators;

                if (specs != null)
                    specs.Fill(this);
                else
                {
                    string sn = m_Filter.Name;
                    throw new Exception(String.Format("Пустой спецификатор фильтра \"{0}\"", sn));
                }
            }
        }

        /// <summary>
        /// Collects the ids of all existing conditions except the one being edited. For example,
        /// with conditions A and B and A under edit, Keys becomes [B], so A stays offered in the
        /// list.
        /// </summary>
        private void FillKeys()
        {
            Keys.Clear();

            string modkey = (CustomFilter == null) ? string.Empty : CustomFilter.id;

            foreach (CustomFilterItem cfi in m_Filter.FieldFilters)
            {
                if ((modkey != string.Empty) && (cfi.id == modkey)) continue;
                Keys.Add(cfi.id);
            }
        }

        /// <summary>
        /// Additional method to IFilterSpecificatorList.
        /// Adds a specification node into the combobox
        /// unless its key is already used.
        /// </summary>
        /// <param name="text"></param>
        /// <param name="node_tag"></param>
        public void AddSpecNode(string text, NodeTag node_tag)
        {
            // A null tag is looked up under an empty key and shown in brackets. Whatever is added
            // here, its tag goes into Tags at the same position as its combo item, so
            // SelectedIndex can index Tags directly.
            if (Keys.IndexOf(node_tag == null ? string.Empty : node_tag.id) == -1)
            {
                if (node_tag == null)
                    cmbConditionSpecificator.Items.Add("[" + text + "]");
                else
                    cmbConditionSpecificator.Items.Add(text);

                Tags.Add(node_tag);
            }
        }




        /// <summary>
        /// Find tag with spec. id
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        private NodeTag FindTagWithKey(string key)
        {
            // A linear scan that skips null tags and returns the first tag whose id matches, or
            // null if none does.
            NodeTag result = null;

            foreach (NodeTag node_tag in Tags)
            {
                if ((node_tag != null) && (node_tag.id == key))
                {
                    result = node_tag;
                    break;
                }
            }
            return result;
        }

        private void ConditionRemoveClick()
        {
            pnlFilterValueEditor.Controls.Clear();
        }

        /// <summary>
        /// Setting SelectedIndex below fires SpecificatorIndexChanged. That handler installs a
        /// fresh editor for the spec; this method then replaces it with one bound to the existing
        /// item. The item's id must be present in Tags.
        /// </summary>
        private void ModifyCondition(int index)
        {
            if (CustomFilter.IsFilled)
            {
                radioButtonFill.Checked = true;
                radioButtonNotFill.Checked = false;
            }
            else
            {
                radioButtonFill.Checked = false;
                radioButtonNotFill.Checked = true;
            }

            NodeTag node_tag = FindTagWithKey(CustomFilter.id);

            cmbConditionSpecificator.SelectedIndex = Tags.IndexOf(node_tag);

            current_wrapper = node_tag.wrapper;


            // The editor comes from the item's own spec. For a SubFilterItem, the editor is given
            // the Original item rather than the wrapper.
            object data_source = CustomFilter.Specification.CreateEditor(home);
            ((IFieldValueEditor)data_source).FilterItemSpec = CustomFilter.Specification;
            ((IFieldValueEditor)data_source).FilterItem =
                (CustomFilter is SubFilterItem) ? ((SubFilterItem)CustomFilter).Original :
                ((CustomFilterItem)CustomFilter);

            if (data_source != null)
            {
                UserControl data_control = (UserControl)data_source;
                data_control.Dock = DockStyle.Fill;

                //
                // Add Slave Data Changed handler for filter item editor
                //
                ((IFieldValueEditor)data_source).FilterChanged += new OnModify(SlaveDataChanged);

                // Clears the fresh editor that the selection-change handler just added, before
                // this bound one goes in.
                ConditionRemoveClick();

                pnlFilterValueEditor.Controls.Add(data_control);

                buttonCancelModify.Text = "Отменить изменение";
                buttonCancelModify.Enabled = true;

                labelConditionEditor.Enabled = true;
                labelConditionSpecificator.Enabled = true;
                cmbConditionSpecificator.Enabled = true;

                //
                // Validation
                //
                ((IValidateable)data_source).InitializeValidation(new EventHandler(CheckChanged));
                ValidateEditor();
            }
        }

        #region From InitializeComponents

        private void InitializeComponent()
        {
            this.labelConditionSpecificator = new System.Windows.Forms.Label();
            this.cmbConditionSpecificator = new System.Windows.Forms.ComboBox();
            this.buttonAddCondition = new System.Windows.Forms.Button();
            this.pnlFilterValueEditor = new System.Windows.Forms.Panel();
            this.labelConditionEditor = new System.Windows.Forms.Label();
            this.buttonCancelModify = new System.Windows.Forms.Button();
            this.radioButtonFill = new System.Windows.Forms.RadioButton();
            this.radioButtonNotFill = new System.Windows.Forms.RadioButton();
            this.SuspendLayout();
            // 
            // labelConditionSpecificator
            // 
            this.labelConditionSpecificator.AutoSize = true;
            this.labelConditionSpecificator.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.labelConditionSpecificator.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.labelConditionSpecificator.Location = new System.Drawing.Point(10, 10);
            this.labelConditionSpecificator.Name = "labelConditionSpecificator";
            this.labelConditionSpecificator.Size = new System.Drawing.Size(66, 17);
            this.labelConditionSpecificator.TabIndex = 8;
            this.labelConditionSpecificator.Text = "Параметр:";
            // 
            // cmbConditionSpecificator
            // 
            this.cmbConditionSpecificator.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
            this.cmbConditionSpecificator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbConditionSpecificator.Location = new System.Drawing.Point(90, 10);
            this.cmbConditionSpecificator.MaxDropDownItems = 16;
            this.cmbConditionSpecificator.Name = "cmbConditionSpecificator";
            this.cmbConditionSpecificator.Size = new System.Drawing.Size(390, 21);
            this.cmbConditionSpecificator.TabIndex = 0;
            this.cmbConditionSpecificator.SelectedIndexChanged += new System.EventHandler(this.SpecificatorIndexChanged);
            // 
            // buttonAddCondition
            // 
            this.buttonAddCondition.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonAddCondition.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonAddCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonAddCondition.Location = new System.Drawing.Point(126, 209);
            this.buttonAddCondition.Name = "buttonAddCondition";
            this.buttonAddCondition.Size = new System.Drawing.Size(170, 24);
            this.buttonAddCondition.TabIndex = 4;
            this.buttonAddCondition.Text = "Добавить условие";
            this.buttonAddCondition.Click += new System.EventHandler(this.buttonAddCondition_Click);
            // 
            // pnlFilterValueEditor
            // 
            this.pnlFilterValueEditor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
            this.pnlFilterValueEditor.Location = new System.Drawing.Point(40, 120);
            this.pnlFilterValueEditor.Name = "pnlFilterValueEditor";
            this.pnlFilterValueEditor.Size = new System.Drawing.Size(440, 80);
            this.pnlFilterValueEditor.TabIndex = 3;
            // 
            // labelConditionEditor
            // 
            this.labelConditionEditor.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.labelConditionEditor.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.labelConditionEditor.Location = new System.Drawing.Point(10, 50);
            this.labelConditionEditor.Name = "labelConditionEditor";
            this.labelConditionEditor.Size = new System.Drawing.Size(150, 20);
            this.labelConditionEditor.TabIndex = 10;
            this.labelConditionEditor.Text = "Условие и значение:";
            // 
            // buttonCancelModify
            // 
            this.buttonCancelModify.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonCancelModify.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancelModify.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.buttonCancelModify.Location = new System.Drawing.Point(310, 209);
            this.buttonCancelModify.Name = "buttonCancelModify";
            this.buttonCancelModify.Size = new System.Drawing.Size(170, 24);
            this.buttonCancelModify.TabIndex = 5;
            this.buttonCancelModify.Text = "Отменить изменения";
            this.buttonCancelModify.Click += new System.EventHandler(this.buttonCancelModify_Click);
            // 
            // radioButtonFill
            // 
            this.radioButtonFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonFill.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.radioButtonFill.Location = new System.Drawing.Point(20, 96);
            this.radioButtonFill.Name = "radioButtonFill";
            this.radioButtonFill.Size = new System.Drawing.Size(186, 24);
            this.radioButtonFill.TabIndex = 2;
            this.radioButtonFill.TabStop = true;
            this.radioButtonFill.Text = "Указать точное значение";
            this.radioButtonFill.CheckedChanged += new System.EventHandler(this.IsFillCheckedChanged);
            // 
            // radioButtonNotFill
            // 
            this.radioButtonNotFill.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.radioButtonNotFill.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.radioButtonNotFill.Location = new System.Drawing.Point(20, 72);
            this.radioButtonNotFill.Name = "radioButtonNotFill";
            this.radioButtonNotFill.Size = new System.Drawing.Size(210, 24);
            this.radioButtonNotFill.TabIndex = 1;
            this.radioButtonNotFill.TabStop = true;
            this.radioButtonNotFill.Text = "Указать при вызове фильтра";
            this.radioButtonNotFill.CheckedChanged += new System.EventHandler(this.IsNotFillCheckedChanged);
            // 
            // FilterConditionDialog
            // 
            this.AcceptButton = this.buttonAddCondition;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 14);
            this.CancelButton = this.buttonCancelModify;
            this.ClientSize = new System.Drawing.Size(492, 243);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.labelConditionSpecificator, this.cmbConditionSpecificator, this.buttonAddCondition,
                                                                          this.pnlFilterValueEditor, this.labelConditionEditor, this.buttonCancelModify,
                                                                          this.radioButtonFill, this.radioButtonNotFill});
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(204)));
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FilterConditionDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "FilterConditionDialog";
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// Ids of existing conditions that the combo box must not offer again.
        /// </summary>
        private ArrayList Keys = new ArrayList();
        /// <summary>
        /// The button's DialogResult is OK, so the form closes. When no item has been built, the
        /// result is changed to No.
        /// </summary>
        private void buttonAddCondition_Click(object sender, EventArgs e)
        {
            ConditionAddClick();

            if (cfi == null)
            {
                DialogResult = DialogResult.No;
            }
        }




        /// <summary>
        /// Tags runs parallel to the combo items; null entries are allowed. current_wrapper is the
        /// selected tag's wrapper and is applied to the built item. ctx is the validation state
        /// that ConditionAddClick checks.
        /// </summary>
        private ArrayList Tags = new ArrayList();
        private IWrapper current_wrapper;
        private ValidationContext ctx;
        private NamedCustomDBFilter m_Filter;

        #region Class IFilterSpecificatorList9

        /// <summary>
        /// Keeps the two radio buttons opposite each other and enables the editor panel only in
        /// fill mode.
        /// </summary>
        private void SPanelEnable(bool value)
        {
            radioButtonFill.Checked = value;
            pnlFilterValueEditor.Enabled = value;
            radioButtonNotFill.Checked = !value;
        }

        #endregion

        #region CheckDataChanged

        /// <summary>
        /// Data integrity
        /// </summary>
        private void ValidateEditor()
        {
            // Restarts validation and checks only the first control in the panel. The result is
            // left in ctx for ConditionAddClick to read.
            ctx.StartValidation();

            if (pnlFilterValueEditor.Controls.Count > 0)
            {
                IFieldValueEditor data_source = pnlFilterValueEditor.Controls[0] as IFieldValueEditor;

                if (data_source != null)
                {
                    ((IValidateable)data_source).ValidateControls(ctx);
                }
            }
        }

        private void CheckChanged(object sender, EventArgs e)
        {
            ValidateEditor();
        }

        #endregion

        /// <summary>
        /// Exact-value mode: the value editor is usable.
        /// </summary>
        private void IsFillCheckedChanged(object sender, EventArgs e)
        {
            pnlFilterValueEditor.Enabled = true;
        }

        /// <summary>
        /// Call-time mode: the value is not entered here, so the editor is disabled.
        /// </summary>
        private void IsNotFillCheckedChanged(object sender, EventArgs e)
        {
            pnlFilterValueEditor.Enabled = false;
        }



        #region INITIALISAZE

        /// <summary>
        /// Resets the form to an empty state and fills the specification list. Both buttons stay
        /// disabled until an entry is selected.
        /// </summary>
        public void DialogLoad(NamedCustomDBFilter filter)
        {
            cmbConditionSpecificator.SelectedIndex = -1;
            cmbConditionSpecificator.Enabled = true;

            buttonCancelModify.Enabled = false;
            buttonAddCondition.Enabled = false;

            Text = "Редактируемое условие";

            SPanelEnable(true);

            LoadSpecifications();

            current_wrapper = null;

            ctx.Initialize();
        }

        #endregion




        private void Validate(bool param)
        {
            {
                buttonAddCondition.Enabled = true;
                buttonCancelModify.Enabled = true;
            }
        }

        private CustomFilterItem cfi;
        private bool modify;
        private object home;
        /// <summary>
        /// The existing condition being edited; null when adding.
        /// </summary>
        private CustomFilterItem CustomFilter;

        #region FROM OTHER

        /// <summary>
        /// Does nothing unless the panel holds a value editor. An invalid editor raises a warning
        /// and returns, leaving cfi as it was. Otherwise it works on the clone returned by Clone,
        /// not on the editor's own item.
        /// </summary>
        private void ConditionAddClick()
        {
            IFieldValueEditor data_source = null;

            if (pnlFilterValueEditor.Controls.Count > 0)
            {
                data_source = pnlFilterValueEditor.Controls[0] as IFieldValueEditor;

                if (data_source != null)
                {
                    if (!ctx.Validated)
                    {
                        Alert.Warning(this, "Некоторые поля содержат некорректные значения.");
                        return;
                    }

                    CustomFilterItem w_cfi = (CustomFilterItem)data_source.FilterItem.Clone();

                    if (current_wrapper != null)
                        w_cfi = (CustomFilterItem)current_wrapper.Wrap(w_cfi);

                    // Marks the condition as filled when the exact-value radio is checked;
                    // otherwise it is left for the template dialog to ask for at call time.
                    w_cfi.IsFilled = radioButtonFill.Checked;

                    this.cfi = w_cfi;
                }
            }

            // Also reached from the constructor in add mode, where the panel is still empty, so
            // only this reset takes effect.
            modify = false;
        }

        private void DModifyItem(int index)
        {
            // modify is set before the selection changes, so the button is labelled for saving
            // rather than adding.
            modify = true;
            ModifyCondition(index);
        }
        #endregion

        private void buttonCancelModify_Click(object sender, EventArgs e)
        {
        }

        private void SpecificatorIndexChanged(object sender, EventArgs e)
        {
            // The label is chosen before modify is set to true at the end. The first selection in
            // add mode therefore reads as adding, and every later selection reads as saving.
            buttonAddCondition.Text = (modify) ? "Сохранить изменения" : "Добавить условие";

            if (cmbConditionSpecificator.SelectedItem != null)
            {
                buttonAddCondition.Enabled = true;
                buttonCancelModify.Enabled = true;

                ConditionRemoveClick();

                NodeTag node_tag = (NodeTag)Tags[cmbConditionSpecificator.SelectedIndex];
                current_wrapper = null;

                IFieldValueEditor data_source = null;

                // A null tag (a bracketed entry) leaves the panel empty. OK then builds nothing,
                // and the dialog result becomes No.
                if (node_tag != null)
                {
                    current_wrapper = node_tag.wrapper;
                    data_source = node_tag.ItemSpec.CreateEditor(home);
                    ((IFieldValueEditor)data_source).FilterItemSpec = node_tag.ItemSpec;
                    ((IFieldValueEditor)data_source).FilterItem = node_tag.ItemSpec.CreateField();

                    if (data_source != null)
                    {
                        UserControl data_control = (UserControl)data_source;
                        data_control.Dock = DockStyle.Fill;
                        pnlFilterValueEditor.Controls.Add(data_control);

                        //
                        // Add Slave Data Changed handler for filter item editor
                        //
                        ((IFieldValueEditor)data_source).FilterChanged += new OnModify(SlaveDataChanged);

                        //
                        // Validation
                        //
                        ((IValidateable)data_source).InitializeValidation(new EventHandler(CheckChanged));
                        ValidateEditor();
                    }
                }

                modify = true;
            }
        }

        /// <summary>
        /// Any change in the editor triggers revalidation; the modified flag is not used.
        /// </summary>
        private void SlaveDataChanged(bool modified)
        {
            ValidateEditor();
        }
    }
}
