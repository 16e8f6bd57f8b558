/*
 * Base dialog for choosing continue reasons as enum flags. Derived forms fill the checkbox maps
 * and wire up the handlers. Each handler keeps a group checkbox and its sub-checkboxes consistent,
 * then calls ContinueReasonChanged. The chosen flags are exposed through ContinueReason.
 */
using GARTARO.Data.CS.ProcedureContinueReason.Interface;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.ProcedureContinueReason.Internal
{
    public partial class BaseProcedureContinueForm<TEnum> : Form, IContinueReasonFormInfo where TEnum : Enum
    {
        /// <summary>
        /// Maps each reason checkbox to the flag it stands for.
        /// </summary>
        protected Dictionary<CheckBox, TEnum> _dicCheckboxReasons;
        /// <summary>
        /// Current combination of selected flags, which ContinueReason returns.
        /// </summary>
        protected TEnum _reasons;
        /// <summary>
        /// Maps a group checkbox to the sub-checkboxes under it.
        /// </summary>
        protected Dictionary<CheckBox, CheckBox[]> _groupReasons = new Dictionary<CheckBox, CheckBox[]>();

        public BaseProcedureContinueForm() : base()
        {

        }

        public Enum ContinueReason => _reasons;

        /// <summary>
        /// Checking a group with no sub-item checked checks all of them, and unchecking a group
        /// clears any that are checked. Checking a group while some sub-items are already checked
        /// leaves that partial choice as it is.
        /// </summary>
        protected virtual void GroupCheckedChanged(object sender, EventArgs e)
        {
            CheckBox cbGroup = sender as CheckBox;
            if (_groupReasons.ContainsKey(cbGroup))
            {
                CheckBox[] groupReasonCheckBoxes = _groupReasons[cbGroup];
                if (groupReasonCheckBoxes.All(g => !g.Checked) && cbGroup.Checked)
                {
                    foreach (var item in groupReasonCheckBoxes)
                    {
                        item.Checked = true;
                    }
                }
                else if (groupReasonCheckBoxes.Any(g => g.Checked) && !cbGroup.Checked)
                {
                    foreach (var item in groupReasonCheckBoxes)
                    {
                        item.Checked = false;
                    }
                }

            }
            ContinueReasonChanged(sender, e);
        }
        /// <summary>
        /// Keeps the group box in line with its sub-items: the group is cleared when none remain
        /// checked, and set when a sub-item is checked while the group was off.
        /// </summary>
        protected virtual void SubGroupCheckedChanged(object sender, EventArgs e)
        {
            CheckBox cbGroup = sender as CheckBox;
            var mainGroup = _groupReasons.FirstOrDefault(g => g.Value.Contains(cbGroup));

            // FirstOrDefault returns a default pair when the sender belongs to no group, and in
            // that case the group is left alone.
            if (!mainGroup.Equals(new KeyValuePair<CheckBox, CheckBox[]>()))
            {
                if (mainGroup.Value.All(g => !g.Checked))
                {
                    //у главной группы все подэлементы не выбраны - снимаем выбор
                    mainGroup.Key.Checked = false;
                }
                else if (!mainGroup.Key.Checked && cbGroup.Checked)
                {
                    //выбор подэлемента в то время когда в главной группе этот выбор не активен, изменяем состояние главной группы
                    mainGroup.Key.Checked = true;
                }
            }

            ContinueReasonChanged(sender, e);
        }




        /// <summary>
        /// Explicit interface member that forwards to the form's own DialogResult.
        /// </summary>
        DialogResult IContinueReasonFormInfo.DialogResult { get => DialogResult; set => DialogResult = value; }
    }
}
