/*
 * Presents the reasons for extending a procedure as checkboxes and keeps them in sync with a
 * ContinueReasonKP flag set. The constructor builds two maps, one from each header checkbox to its
 * sub-reason checkboxes and one from every checkbox to its flag, then checks the boxes that match
 * the incoming flags. Each CheckedChanged event then adds or removes that box's flag in _reasons,
 * and the properties read _reasons and the custom text back out.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using GARTARO.Data.CS.ProcedureContinueReason.Formulation;
using GARTARO.Data.CS.ProcedureContinueReason.Internal;

using OBVEVO.UIBase;

namespace GARTARO.Data.CS.ProcedureContinueReason {
    internal partial class ContinueReasonKpForm:BaseProcedureContinueForm<ContinueReasonKP> {
        public override int SelectedReasonCount {
            get {
                // Counts checked boxes but skips the two header boxes, so a header plus two
                // checked sub-reasons counts as 2. The custom-reason box is counted.
                return _dicCheckboxReasons.Keys.Count(g => g != cbNotFinishedKMActivites && g != cbNotFinishedSaleProperty && g.Checked);
            }
        }

        public override string FormulationText {
            get {
                // Builds the statement text from the current flags and the custom text, joining
                // the parts with ", ".
                return ProcedureContinueReasonHelper.GetTextByContinueReason(Common.ManagerProcedureType.Keyed, _reasons, tbCustomReason.Text, ", ");
            }
        }

        public override string CustomText {
            get {
                return tbCustomReason.Text;
            }
        }

        /// <summary>
        /// Конструктор формы
        /// </summary>
        public ContinueReasonKpForm(ContinueReasonKP reason = ContinueReasonKP.None,string customReason = "") {
            InitializeComponent();

            _reasons = reason;

            _groupReasons = new Dictionary<CheckBox,CheckBox[]> {
                {cbNotFinishedKMActivites,new[] {cbCheckLocationProblem,cbSearchProperty}},
                {cbNotFinishedSaleProperty,new[] {cbNeedAuction,cbNeedRepeatAuction,cbNeedExtraTimeForAuction}}
            };


            // Must be filled before any Checked is set below, because setting Checked raises
            // CheckedChanged and the handlers look the sender up in this map.
            _dicCheckboxReasons = new Dictionary<CheckBox,ContinueReasonKP> {
                {cbCheckLocationProblem,ContinueReasonKP.CheckLocationProblem},
                {cbSearchProperty,ContinueReasonKP.SearchProperty},
                {cbNeedAuction,ContinueReasonKP.NeedAuction},
                {cbNeedRepeatAuction,ContinueReasonKP.NeedRepeatAuction},
                {cbNeedExtraTimeForAuction,ContinueReasonKP.NeedExtraTimeForAuction},
                {cbChallengingDeals,ContinueReasonKP.ChallengingDeals},
                {cbSubsidiaryConsider,ContinueReasonKP.SubsidiaryConsider},
                {cbNotPayCreditors,ContinueReasonKP.NotPayCreditors},
                {cbReleasePerformance,ContinueReasonKP.ReleasePerformance},
                {cbCustomReason,ContinueReasonKP.Custom},
                {cbNotFinishedKMActivites,ContinueReasonKP.NotFinishedKMActivites},
                {cbNotFinishedSaleProperty,ContinueReasonKP.NotFinishedSaleProperty}
            };


            // With None, every box keeps its unchecked designer state and customReason is ignored.
            if (_reasons != ContinueReasonKP.None) {
                foreach (var pair in _dicCheckboxReasons) 
                    pair.Key.Checked = _reasons.HasFlag(pair.Value);

                // The custom text is loaded only when the Custom flag is present, so a text passed
                // without that flag is dropped.
                if (_reasons.HasFlag(ContinueReasonKP.Custom))
                    tbCustomReason.Text = customReason;
            }

            pbQuestion.Image = IconList.GetImage("help_icon.png");
            // The tooltip tells the user where a custom reason is placed in the statement, and
            // that no final full stop should be typed.
            toolTip.SetToolTip(pbQuestion,"При указании своего варианта он будет размещен в тексте заявления после слов: «До настоящего времени" + Environment.NewLine +
                                          "не все мероприятия конкурсного производства, предусмотренные" + Environment.NewLine +
                                          "Федеральным законом от 26.10.2002 N 127-ФЗ «О несостоятельности (банкротстве)», завершены, а именно:»." + Environment.NewLine + Environment.NewLine +
                                          "В случае, если свой вариант причины продления будет указан Вами дополнительно к" + Environment.NewLine +
                                          "предложенным, то он будет размещен в тексте ходатайства в виде отдельного абзаца после слов:" + Environment.NewLine +
                                          "«Кроме того, необходимость продления срока конкурсного производства обусловлена тем, что»." + Environment.NewLine + Environment.NewLine +
                                          "При указании своего варианта точку в конце предложения ставить не нужно.");
        }

        protected override void ContinueReasonChanged(object sender,EventArgs e) {
            var cb = sender as CheckBox;

            // Clearing by XOR assumes the flag is already set. That holds when an uncheck follows
            // a check that ORed the flag in.
            if (cb.Checked)
                _reasons |= _dicCheckboxReasons[cb];
            else
                _reasons ^= _dicCheckboxReasons[cb];
        }

        protected override void GroupCheckedChanged(object sender,EventArgs e) => base.GroupCheckedChanged(sender, e);

        protected override void SubGroupCheckedChanged(object sender,EventArgs e) => base.SubGroupCheckedChanged(sender, e);

        /// <summary>
        /// Uses the same test as SelectedReasonCount: the box is checked and is not one of the two
        /// headers.
        /// </summary>
        private bool CheckNotClearGroup(CheckBox checkBox) => checkBox != cbNotFinishedKMActivites && checkBox != cbNotFinishedSaleProperty && checkBox.Checked;

        private void cbCustomReason_CheckedChanged(object sender, EventArgs e) {
            // The text box starts disabled in the designer and is editable only while the custom
            // reason is checked. Its flag is then recorded like any other reason.
            tbCustomReason.Enabled = cbCustomReason.Checked;
            ContinueReasonChanged(sender, e);
        }
    }
}
