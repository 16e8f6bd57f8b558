/*
 * Hosts one field-value editor inside a titled group box and turns the editor's input back into a
 * filter item. The constructor loads the item and shows its Title. ResizeControl must run before
 * GetModifiedFilterItem: ResizeControl, through PrepareBodyControl, asks the item's Specification
 * for an editor and stores it in _FieldValueEditor. That editor is hooked to OnChanged, so each
 * change re-runs Validate against the shared _ValidationContext, and ValidateControl reports that
 * context's Validated flag.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using GARTARO.Filters.Core;
using OBVEVO.Common.CS;
using System.ComponentModel;

namespace GARTARO.Filters.GUI
{
    /// <summary>
    /// Контрол, отвечающий за настройку значения поиска определенного фильтра. 
    /// </summary>
    public class FilterConditionControl : System.Windows.Forms.UserControl
    {
        public IFilterItem FilterItem { get { return _FilterItem; } set { _FilterItem = value; } }

        #region Html

        private System.Windows.Forms.GroupBox groupBoxFilterCondition;
        private System.ComponentModel.IContainer components;

        #endregion

        #region Конструкторы

        public FilterConditionControl(IFilterItem item, NodeTag nodetag, Object home)
        {
            InitializeComponent();
            _ValidationContext = new ValidationContext();
            _ValidationContext.Initialize();

            // DataLoad only touches FilterItem and the group box, so it can run before _NodeTag
            // and _Home are assigned.
            DataLoad(item);
            _NodeTag = nodetag;
            _Home = home;
        }
        #endregion

        /// <summary>
        /// Изменение размера контрола
        /// </summary>
        /// <param name="width"> Ширина родительского контрола</param>
        /// <returns> Высота контрола с расположенными в нем элементами</returns>
        public int ResizeControl(int width)
        {
            // Example: width 300 gives an editor 280 wide. With an editor height of 70, the group
            // box is 280×70 at (10,10) and the control is 300×90, which leaves a 10-pixel margin
            // on every side.
            int h = PrepareBodyControl(Point.Empty, width - 20);
            groupBoxFilterCondition.Location = new Point(10, 10);
            groupBoxFilterCondition.Size = new Size(width - 20, h);
            this.Size = new Size(width, h + 20);
            return this.Height;
        }

        #region Освобождение ресурсов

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

        /// <summary>
        /// Set only in PrepareBodyControl, so it stays null until ResizeControl has run.
        /// </summary>
        IFieldValueEditor _FieldValueEditor;
        GARTARO.Filters.Core.NodeTag _NodeTag;
        ValidationContext _ValidationContext;
        Object _Home;
        IFilterItem _FilterItem;


        public void DataLoad(IFilterItem filteritem)
        {
            FilterItem = filteritem;
            groupBoxFilterCondition.Text = FilterItem.Title;
        }

        /// <summary>
        /// Получение отредактированного фильтра
        /// </summary>
        /// <returns> Фильтр для произведения поиска</returns>
        public IFilterItem GetModifiedFilterItem()
        {
            // Clones the fresh item the editor builds from its current input, so the returned
            // filter does not follow later edits.
            FilterItem = (IFilterItem)_FieldValueEditor.FilterItem.Clone();

            // When the node tag carries a wrapper, the clone is wrapped, and the result must be a
            // CustomFilterItem or the cast throws.
            if (_NodeTag.wrapper != null)
                FilterItem = (CustomFilterItem)_NodeTag.wrapper.Wrap(FilterItem);

            return FilterItem;
        }

        /// <summary>
        /// Подготовка данных о дочернем элементе
        /// </summary>
        int PrepareBodyControl(Point location, int width)
        {
            _FieldValueEditor = FilterItem.Specification.CreateEditor(_Home);
            // The spec is assigned before FilterItem because an editor's FilterItem setter may
            // need it; EditEnumValue, for example, builds a default filter from the spec when
            // given null.
            _FieldValueEditor.FilterItemSpec = FilterItem.Specification;

            // A SubFilterItem is shown through its Original item, so the editor works on the
            // underlying filter rather than the sub-item.
            _FieldValueEditor.FilterItem = !(FilterItem is SubFilterItem) ? FilterItem : (FilterItem as SubFilterItem).Original;
            int result = 10;
            if (_FieldValueEditor != null)
            {
                UserControl u = _FieldValueEditor as UserControl;
                u.Dock = DockStyle.Fill;
                u.Location = location;
                u.Width = width;
                u.Height = _FieldValueEditor.ControlHeight;
                groupBoxFilterCondition.Controls.Add(u);
                result = _FieldValueEditor.ControlHeight;
                (_FieldValueEditor as IValidateable).InitializeValidation(new EventHandler(OnChanged));
            }
            return result;
        }

        /// <summary>
        /// Валидация данных фильтра
        /// </summary>
        /// <returns> Валидированы данные или нет</returns>
        public bool ValidateControl()
        {
            Validate();
            if (!_ValidationContext.Validated)
            {
                return false;
            }

            return true;
        }


        /// <summary>
        /// Hides Control.Validate and checks only the first control in the group box; if that
        /// control is not an IFieldValueEditor, nothing beyond StartValidation happens.
        /// </summary>
        new void Validate()
        {
            _ValidationContext.StartValidation();

            if (groupBoxFilterCondition.Controls.Count > 0)
            {
                IFieldValueEditor editor = groupBoxFilterCondition.Controls[0] as IFieldValueEditor;

                if (editor != null)
                    (editor as IValidateable).ValidateControls(_ValidationContext);
            }
        }

        void OnChanged(object sender, EventArgs e)
        {
            Validate();
        }

        #region Designer

        private void InitializeComponent()
        {
            this.groupBoxFilterCondition = new System.Windows.Forms.GroupBox();
            this.SuspendLayout();
            // 
            // groupBoxFilterCondition
            // 
            this.groupBoxFilterCondition.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.groupBoxFilterCondition.Location = new System.Drawing.Point(1, 1);
            this.groupBoxFilterCondition.Name = "groupBoxFilterCondition";
            this.groupBoxFilterCondition.Size = new System.Drawing.Size(488, 228);
            this.groupBoxFilterCondition.TabIndex = 0;
            this.groupBoxFilterCondition.TabStop = false;
            this.groupBoxFilterCondition.Text = "groupBox1";
            // 
            // FilterConditionControl
            // 
            this.Controls.Add(this.groupBoxFilterCondition);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
            ((byte)(204)));
            this.Name = "FilterConditionControl";
            this.Size = new System.Drawing.Size(490, 230);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
