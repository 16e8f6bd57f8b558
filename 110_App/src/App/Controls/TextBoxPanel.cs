/*
 * Hosts three text boxes and hands every data and read-only request to a TextBoxBinder built over
 * them. The designer sets each box's MaxLength to 100, and TextBoxBinder.ApplyLimits can override
 * it.
 */
using System.Windows.Forms;
using System.Drawing;
using App.Adapters2;
using App.Forms3;
using App.Lists;
using App.Resources;

namespace App.Controls
{
    /// <summary>
    /// Three text boxes filled from and written back to a record
    /// </summary>
    public class TextBoxPanel : System.Windows.Forms.UserControl, IUnitHandler
    {

        private System.Windows.Forms.TextBox bottomBox;
        private System.Windows.Forms.TextBox topBox;
        private System.Windows.Forms.TextBox middleBox;
        /// <summary>
        /// InitializeComponent never assigns this, so Dispose finds it null.
        /// </summary>
        private System.ComponentModel.Container components;
        /// <summary>
        /// Created with the empty constructor because the boxes do not exist yet. The constructor
        /// calls Setup once InitializeComponent has created them.
        /// </summary>
        public TextBoxBinder textBinder = new TextBoxBinder();

        public TextBoxPanel()
        {
            InitializeComponent();
            // Because of TextBoxBinder's crosswise parameters, middleBox holds Email, bottomBox
            // holds Phone and topBox holds Fax. Setup also attaches the Enter handlers.
            textBinder.Setup(middleBox, bottomBox, topBox);
        }

        /// <summary>
        /// Forward request to <see cref="TextBoxBinder.Bind"></see>
        /// </summary>
        /// <param name="param1">Record</param>
        public void Bind(DetailDescriptor param1)
        {
            // Unlike Dispatch, Bind always fills all three boxes from the record.
            textBinder.Bind(param1);
        }

        /// <summary>
        /// Forward request to <see cref="TextBoxBinder.Dispatch"></see>
        /// </summary>
        /// <param name="param1">Record</param>
        public void Dispatch(IReportable2 param1)
        {
            textBinder.Dispatch(param1);
        }

        /// <summary>
        /// Forward request to <see cref="TextBoxBinder.Push"></see>
        /// </summary>
        /// <param name="param1">Record</param>
        public void Push(DetailDescriptor param1)
        {
            textBinder.Push(param1);
        }

        /// <summary>
        /// Установить только чтение или запись
        /// </summary>
        public void SetReadOnly(bool value)
        {
            textBinder.SetReadOnly(value);
        }

        /// <summary>
        /// Освободить все ресурсы
        /// </summary>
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


        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.bottomBox = new System.Windows.Forms.TextBox();
            this.topBox = new System.Windows.Forms.TextBox();
            this.middleBox = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // bottomBox
            // 
            this.bottomBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.bottomBox.Location = new System.Drawing.Point(0, 48);
            this.bottomBox.MaxLength = 100;
            this.bottomBox.Name = StringTable.BottomBoxName();
            this.bottomBox.Size = new System.Drawing.Size(20, 20);
            this.bottomBox.TabIndex = 29;
            this.bottomBox.Text = StringTable.Empty();
            // 
            // topBox
            // 
            this.topBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.topBox.Location = new System.Drawing.Point(0, 0);
            this.topBox.MaxLength = 100;
            this.topBox.Name = StringTable.TopBoxName();
            this.topBox.Size = new System.Drawing.Size(20, 20);
            this.topBox.TabIndex = 27;
            this.topBox.Text = StringTable.Empty();
            // 
            // middleBox
            // 
            this.middleBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
                | System.Windows.Forms.AnchorStyles.Right)));
            this.middleBox.Location = new System.Drawing.Point(0, 24);
            this.middleBox.MaxLength = 100;
            this.middleBox.Name = StringTable.MiddleBoxName();
            this.middleBox.Size = new System.Drawing.Size(20, 20);
            this.middleBox.TabIndex = 28;
            this.middleBox.Text = StringTable.Empty();
            // 
            // TextBoxPanel
            // 
            this.AutoScroll = true;
            this.Controls.Add(this.bottomBox);
            this.Controls.Add(this.topBox);
            this.Controls.Add(this.middleBox);
            this.Name = StringTable.PanelName();
            this.Size = new System.Drawing.Size(24, 68);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
