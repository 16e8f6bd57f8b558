/*
 * Frames a TypeSelector in a group box and passes every selection, delegate, lock and bind call
 * straight to it, holding no state of its own.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using App.Adapters2;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Group box holding a <see cref="TypeSelector"></see>.
    /// </summary>
    public class TypeSelectorGroup : System.Windows.Forms.UserControl, IValueHolder
    {
        private System.Windows.Forms.GroupBox groupBox;
        private TypeSelector selector;
        private System.ComponentModel.Container components;

        /// <summary>
        /// InitializeComponent clears the inner delegate and selects DetailDescriptor, so the group
        /// starts with summaryRadio checked.
        /// </summary>
        public TypeSelectorGroup()
        {
            InitializeComponent();
        }

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        public Type GetSelectedType()
        {
            return selector.GetSelectedType();
        }

        public void SetSelectedType(Type value)
        {
            selector.SetSelectedType(value);
        }

        /// <summary>
        /// Returns the inner selector's delegate. Combining it with a handler and passing the
        /// result to SetSelectionChanged therefore adds to the same delegate that TypeSelector
        /// invokes.
        /// </summary>
        public System.EventHandler GetSelectionChanged()
        {
            return selector.GetSelectionChanged();
        }

        public void SetSelectionChanged(System.EventHandler value)
        {
            selector.SetSelectionChanged(value);
        }

        /// <summary>
        /// true locks the inner buttons to the checked one, and false enables both.
        /// </summary>
        public void SetValue(bool value)
        {
            selector.SetValue(value);
        }

        /// <summary>
        /// Selects the record's type and then locks it.
        /// </summary>
        public void Bind(IReportable2 record)
        {
            selector.Bind(record);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox = new System.Windows.Forms.GroupBox();
            this.selector = new TypeSelector();
            this.groupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox
            // 
            this.groupBox.Controls.Add(this.selector);
            this.groupBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBox.Font = new System.Drawing.Font(StringTable.GroupFontName(), 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(204)));
            this.groupBox.Location = new System.Drawing.Point(0, 0);
            this.groupBox.Name = StringTable.GroupBoxName();
            this.groupBox.Size = new System.Drawing.Size(288, 52);
            this.groupBox.TabIndex = 1;
            this.groupBox.TabStop = false;
            this.groupBox.Text = StringTable.GroupBoxText();
            // 
            // selector
            // 
            this.selector.SetSelectionChanged(null);
            this.selector.SetSelectedType(typeof(DetailDescriptor));
            this.selector.Dock = System.Windows.Forms.DockStyle.Top;
            this.selector.Location = new System.Drawing.Point(3, 19);
            this.selector.Name = StringTable.TypeSelectorName();
            this.selector.Size = new System.Drawing.Size(282, 24);
            this.selector.TabIndex = 0;
            // 
            // TypeSelectorGroup
            // 
            this.Controls.Add(this.groupBox);
            this.Name = StringTable.TypeSelectorGroupName();
            this.Size = new System.Drawing.Size(288, 52);
            this.groupBox.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
