/*
 * A WPF control that shows three one-line summaries for the case identified by manprocId: how many
 * controlling persons were found, how many violations and their total sum, and how many people
 * were held liable and their total sum. Init stores the connection, id and bridge, builds one
 * business object per summary and fills the labels. Clicking one of the three links raises
 * SubsidiaryFormOpenning and opens a modal form on the matching tab, reusing the stored
 * connection, id and bridge. When that form closes, the control recalculates every label and
 * raises ContentUpdated.
 */
using System;
using System.Data;
using System.Globalization;
using System.Windows.Controls;
using System.Windows.Input;
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Forms.Models;
using OBVEVO.Common;

namespace GARTARO.Subsidiary
{
    /// <summary>
    /// Страница оценки субсидиарной ответственности - вкладка основной
    /// информации
    /// </summary>
    public partial class UCSubsidiaryTabPage : UserControl
    {
        /// <summary>
        /// Both events start with an empty delegate, so they can be raised without a null check
        /// even when nobody has subscribed.
        /// </summary>
        public event Action ContentUpdated = delegate { };
        public event Action SubsidiaryFormOpenning = delegate { };

        private const string CONTROL_PERSONS_NOT_FOUND = "Контролирующих должника лиц не выявлено";
        private const string VIOLATION_NOT_FOUND = "Нарушений не выявлено";
        private const string PROSECUTION_NOT_FOUND = "Нет лиц привлечённых к ответственности";

        private ControlPersonBO _controlPersonBO = null;
        private ViolationBO _violationBO = null;
        private ProsecutionBO _prosecutionBO = null;
        private IDbConnection _conn = null;
        private Guid _manprocId = Guid.Empty;
        private ISubsidiaryBridge _subsidiaryBridge = null;

        public UCSubsidiaryTabPage()
        {
            InitializeComponent();
            // The hint stays hidden until CalcProsecution finds old prosecutions.
            lblOldProsecutionHint.Visibility = System.Windows.Visibility.Hidden;
        }
        
        /// <summary>
        /// Call Init before the user can click a link, because the dialog needs the stored
        /// connection, id and bridge. Calling Init again replaces all three business objects and
        /// recalculates the labels.
        /// </summary>
        public void Init(IDbConnection conn, Guid manprocId, ISubsidiaryBridge subsidiaryBridge)
        {
            _controlPersonBO = new ControlPersonBO(conn, manprocId);
            _violationBO = new ViolationBO(conn, manprocId);
            _prosecutionBO = new ProsecutionBO(conn, manprocId);
            _conn = conn;
            _manprocId = manprocId;
            _subsidiaryBridge = subsidiaryBridge;
            CalcSubsidiaryInfo();
        }

        /// <summary>
        /// рассчитывает инфорфмацию по субсидиарному пк
        /// </summary>
        private void CalcSubsidiaryInfo()
        {
            CalcControlPerson();
            CalcViolation();
            CalcProsecution();
        }

        /// <summary>
        /// рассчитывает КДЛ
        /// </summary>
        private void CalcControlPerson()
        {
            // The "not found" text is written first, so it stays if Init has not run or the count
            // is zero. It also overwrites stale text when the labels are recalculated after the
            // dialog closes.
            lblControlPerson.Text = CONTROL_PERSONS_NOT_FOUND;
            if (_controlPersonBO != null)
            {
                var count = _controlPersonBO.GetControlPersonCount();

                if (count > 0)
                {
                    // StringUtils.GetWordEnding picks one of three endings by count, so the
                    // Russian noun and participle agree with the number shown.
                    lblControlPerson.Text = string.Format("Выявлено {0} лиц{1}, контролирующ{2} должника", 
                                                          count, 
                                                          StringUtils.GetWordEnding(count, "о", "", ""), 
                                                          StringUtils.GetWordEnding(count, "ее", "их", "их"));
                }
            }
        }

        /// <summary>
        /// рассчитывает нарушения
        /// </summary>
        private void CalcViolation()
        {
            lblViolation.Text = VIOLATION_NOT_FOUND;
            if (_violationBO != null)
            {
                // The result holds both Count and Sum. The label appears only when Count is above
                // zero, and Sum is formatted with FormatMoneyValue.
                var count = _violationBO.GetViolationTotals();
                
                if (count.Count > 0)
                {
                    lblViolation.Text = string.Format("Выявлено {0} нарушен{1} на сумму {2} руб.", 
                                                      count.Count, 
                                                      StringUtils.GetWordEnding(count.Count, "ие", "ия", "ий"),
                                                      FormatMoneyValue(count.Sum));
                }
            }
        }

        /// <summary>
        /// рассчитывает привлечения
        /// </summary>
        private void CalcProsecution()
        {
            lblProsecution.Text = PROSECUTION_NOT_FOUND;
            if (_prosecutionBO != null)
            {
                TotalInfo newProsec = _prosecutionBO.GetProsecutionTotals();
                TotalInfo oldProsec = _prosecutionBO.GetOldProsecutionTotals();
                // TotalInfo supports "+", so the label shows the combined count and sum of new and
                // old prosecutions.
                TotalInfo totalProsec = newProsec + oldProsec;
                if (totalProsec.Count > 0)
                {
                    lblProsecution.Text = string.Format("Привлечено {0} лиц{1} к ответственности в размере {2} руб.", 
                                                        totalProsec.Count,
                                                        StringUtils.GetWordEnding(totalProsec.Count, "о", "а", ""), 
                                                        FormatMoneyValue(totalProsec.Sum));
                }

                // The hint depends only on old prosecutions. Both branches set it, so a
                // recalculation can hide a hint that was shown before. If _prosecutionBO is null,
                // the hint is not changed.
                if (oldProsec.Count > 0)
                    lblOldProsecutionHint.Visibility = System.Windows.Visibility.Visible;
                else
                    lblOldProsecutionHint.Visibility = System.Windows.Visibility.Hidden;
            }
        }

        private string FormatMoneyValue(decimal value)
        {
            
            IFormatProvider formatProvider = CultureInfo.InvariantCulture;
            // Example: 1234567.5 becomes "1,234,567.50" in the invariant culture, then "1 234
            // 567.50", then "1 234 567,50". The replacements must run in this order; reversed,
            // every separator would end up as a space.
            return value.ToString("N2", formatProvider).Replace(",", " ").Replace(".", ",");
        }

        private void linkProsecution_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            ShowSubsidiaryMainForm(SubsidiaryTabs.Prosecution);  
        }

        private void linkViolation_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            ShowSubsidiaryMainForm(SubsidiaryTabs.Violation);  
        }

        private void linkControlPerson_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            ShowSubsidiaryMainForm(SubsidiaryTabs.ControlPerson);    
        }

        /// <summary>
        /// отображает основную форму 
        /// определенную вкладкой
        /// </summary>
        /// <param name="selectedTab"></param>
        private void ShowSubsidiaryMainForm(SubsidiaryTabs selectedTab)
        {
            // Subscribers are notified before the modal dialog blocks this thread.
            SubsidiaryFormOpenning();
            using (var form = new Forms.FormSubsidiaryMain(_conn, _manprocId, _subsidiaryBridge, selectedTab))
            {
                
                form.ShowDialog();
                // ShowDialog returns only after the form closes. Recalculating here shows any
                // changes made in the form before ContentUpdated is raised, and the using block
                // then disposes the form.
                CalcSubsidiaryInfo();
                ContentUpdated();
            }
        }
        
    }
}
