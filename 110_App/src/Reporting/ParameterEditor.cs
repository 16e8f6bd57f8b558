/*
 * Wraps whichever editor control a criterion's column provides in a group box and reads the edited
 * criterion back. The constructor stores the criterion, binding and context. FitToWidth then
 * builds the editor from the criterion's section and lays it out. ReadValue and Validate need that
 * editor to exist, so FitToWidth must come first.
 */
namespace Reporting
{
    #region

    using System;
    using System.Drawing;
    using System.Windows.Forms;
    using global::App.Adapters;
    using global::App.Controls2;
    using global::App.Grid;
    using global::App.Resources;
    using global::App.Storage;

    #endregion

    public class ParameterEditor : UserControl
    {
        private GroupBox groupBox;

        private System.ComponentModel.IContainer components;

        private IStatement editor;

        private NodeBinding binding;

        private FormValidator validator;

        /// <summary>
        /// Passed unchanged to CreateBuilder so the column can shape its editor.
        /// </summary>
        private object context;

        private IReportBundle value;

        [System.Runtime.CompilerServices.SpecialName]
        public IReportBundle GetValue()
        {
            return this.value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetValue(IReportBundle bundle)
        {
            this.value = bundle;
        }

        public ParameterEditor(IReportBundle bundle, NodeBinding nodeBinding, object editorContext)
        {
            // InitializeComponent must run before LoadValue, which writes the group box caption.
            this.InitializeComponent();
            this.validator = new FormValidator();
            this.validator.Activate();
            this.LoadValue(bundle);
            this.binding = nodeBinding;
            this.context = editorContext;
        }

        public int FitToWidth(int width)
        {
            // The editor and group box are 20 pixels narrower than the control, and the control is
            // 20 taller than the editor. For example, width 400 with an EnumComboBox, whose
            // GetCount() is 70, gives an editor and box 380 wide, a box 70 high and a control of
            // 400 by 90.
            int height = this.CreateEditor(Point.Empty, width - 20);
            this.groupBox.Location = new Point(10, 10);
            this.groupBox.Size = new Size(width - 20, height);
            this.Size = new Size(width, height + 20);
            return this.Height;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        public void LoadValue(IReportBundle bundle)
        {
            this.SetValue(bundle);
            this.groupBox.Text = this.GetValue().Owner();
        }

        public IReportBundle ReadValue()
        {
            // The editor's entry is cloned so the stored value is a separate object from the one
            // the editor handed out.
            this.SetValue((IReportBundle) this.editor.GetEntry().Clone());
            if (this.binding.Scope != null)
            {
                // When the binding has a scope, the result of the scope's Apply replaces the value
                // and must be a BaseNode that is also an IReportBundle.
                this.SetValue((IReportBundle) ((BaseNode) this.binding.Scope.Apply(this.GetValue())));
            }

            return this.GetValue();
        }

        private int CreateEditor(Point location, int width)
        {
            this.editor = this.GetValue().GetSection().CreateBuilder(this.context);
            this.editor.SetDetails(this.GetValue().GetSection());
            // A WrappedCondition is not passed itself; its IsEnabled() result goes to the editor
            // instead.
            this.editor.SetEntry(!(this.GetValue() is WrappedCondition) ? this.GetValue() : (this.GetValue() as WrappedCondition).IsEnabled());
            int height = 10;
            if (this.editor != null)
            {
                UserControl control = this.editor as UserControl;
                control.Dock = DockStyle.Fill;
                control.Location = location;
                control.Width = width;
                // GetCount() serves as the editor's height, both for the control and for the value
                // returned.
                control.Height = this.editor.GetCount();
                this.groupBox.Controls.Add(control);
                height = this.editor.GetCount();
                (this.editor as IConfigurable).RegisterHandler(this.OnEditorChanged);
            }

            return height;
        }

        public bool Validate()
        {
            // Validation passes only when the validator holds nothing after the editor has bound
            // to it again.
            this.RevalidateEditor();
            if (!this.validator.IsEmpty())
            {
                return false;
            }

            return true;
        }

        private void RevalidateEditor()
        {
            this.validator.ClearAll();
            if (this.groupBox.Controls.Count > 0)
            {
                IStatement statement = this.groupBox.Controls[0] as IStatement;
                if (statement != null)
                {
                    (statement as IConfigurable).BindValidator(this.validator);
                }
            }
        }

        private void OnEditorChanged(object sender, EventArgs e)
        {
            this.RevalidateEditor();
        }

        private void InitializeComponent()
        {
            this.groupBox = new GroupBox();
            this.SuspendLayout();
            this.groupBox.FlatStyle = FlatStyle.System;
            this.groupBox.Location = new Point(1, 1);
            this.groupBox.Name = StringTable.GroupBoxName();
            this.groupBox.Size = new Size(488, 228);
            this.groupBox.TabIndex = 0;
            this.groupBox.TabStop = false;
            this.groupBox.Text = StringTable.GroupBoxText();
            this.Controls.Add(this.groupBox);
            this.Font = new Font(StringTable.FontName(), 8.25f, FontStyle.Regular, GraphicsUnit.Point, 204);
            this.Name = StringTable.EditorName();
            this.Size = new Size(490, 230);
            this.ResumeLayout(false);
        }
    }
}
