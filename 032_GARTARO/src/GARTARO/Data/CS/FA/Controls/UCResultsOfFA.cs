/*
 * A link label summarises the financial-analysis conclusions held in the control's own resValue.
 * LoadFrom fills resValue and refreshes the label, and SaveTo hands it back. Clicking the link
 * opens FormResultsOfFA with the procedure type and debtor name. On OK the dialog's data is
 * written back, the label is refreshed and OnChange is raised. The label shows four numbered
 * items, and its colour shows whether resValue passes Valid.
 */
namespace GARTARO.Data.CS.FA.Controls
{
    using GARTARO.Data.CS.FA.Forms;
    using OBVEVO.Common;
    using OBVEVO.Domain.FA;
    using System;
    using System.Drawing;
    using System.Text;
    using System.Windows.Forms;
    using GARTARO.Data.CS.FA.Helpers;
    using Interop.Datamart;

    public partial class UCResultsOfFA : UserControl
    {
        /// <summary>
        /// Set this before the user clicks the link, because it is read only when the dialog is
        /// built.
        /// </summary>
        public string Наименование_должника;

        public UCResultsOfFA()
        {
            InitializeComponent();
            // Replaces the designer's placeholder text with a summary of the still-empty resValue.
            UpdateObject();
        }

        public delegate void Change(Результаты fa_result);

        /// <summary>Событие изменения введенных данных из вне.
        /// Используется для того чтобы другой объект имел возможность взаимодействия с данным клиентом.</summary>
        public event Change OnChange;

        /// <summary>Объект содержащий данные по завершенному фин анализу</summary>
        Результаты resValue = new Результаты();

        /// <summary>Тип процедуры</summary>
        public Тип_процедуры тип_процедуры = Тип_процедуры.РД;
        
        public void LoadFrom(Результаты res)
        {
            // The label is refreshed right after, so it reflects the loaded values.
            Результаты.CopyFromTo(res, resValue);

            UpdateObject();
        }


        public void SaveTo(Результаты res)
        {
            // Callers collect edits here, since the control keeps them only in resValue.
            Результаты.CopyFromTo(resValue, res);
        }

        void UpdateObject()
        {
            linkLabelResults.Text = TextResults(resValue);

            // Valid results show in blue and invalid ones in firebrick.
            linkLabelResults.LinkColor = resValue.Valid() ? Color.Blue : Color.Firebrick;
        }

        private void resultsLinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            using (FormResultsOfFA frm = new FormResultsOfFA(this.тип_процедуры, this.Наименование_должника))
            {
                frm.LoadFrom(resValue);

                DialogResult dlgres = frm.ShowDialog(this);

                // resValue is written back only on OK, so Cancel leaves the control and label as
                // they were.
                if (DialogResult.OK == dlgres)
                {
                    frm.SaveTo(resValue);

                    UpdateObject();

                    // Subscribers run after the label is refreshed, and they get the control's own
                    // resValue instance.
                    if (OnChange != null)
                    {
                        OnChange(resValue);
                    }
                }

            }
        }

        private void UCResultsOfFA_Resize(object sender, EventArgs e)
        {
            var size = this.Size;
            // The label stays 30 pixels narrower than the control, so AutoSize wraps the long
            // text. A height of 0 leaves the height unlimited.
            linkLabelResults.MaximumSize = new Size(size.Width - 30, 0);
        }

        static string TextResults(Результаты res)
        {
            StringBuilder sb = new StringBuilder();
            string _1_4space = "       "; // 7 пробелов
            

            sb.AppendLine("1. Средств должника для покрытия судебных расходов и расходов на выплату вознаграждения АУ ");
            sb.AppendLine(_1_4space + FAResultsHelper.GetEnumDes(res.средств, FAResultsHelper.Варианты_средств, Тип_процедуры.Неопределено).ToUpper());
            sb.AppendLine();

            sb.AppendLine("2. Восстановить платёжеспособность должника ");
            sb.AppendLine(_1_4space + FAResultsHelper.GetEnumDes(res.восстановить, FAResultsHelper.Варианты_восстановить , Тип_процедуры.Неопределено).ToUpper());
            sb.AppendLine();

            sb.AppendLine("3. Целесообразно ходатайствовать перед арбитражным судом ");
            // Unlike the other items, this description depends on res.перейти_к, passed where the
            // others pass Неопределено.
            sb.AppendLine(_1_4space +  FAResultsHelper.GetEnumDes(res.ходатайствовать, FAResultsHelper.Варианты_ходатайствовать , res.перейти_к).ToUpper() );
            sb.AppendLine();

            sb.AppendLine("4. Источник покрытия судебных расходов ");
            // With Не_средства_должника the user's free text is shown instead of an option description.
            sb.AppendLine(_1_4space + (res.источник == Источник.Не_средства_должника ? res.другой_источник : FAResultsHelper.GetEnumDes(res.источник, FAResultsHelper.Варианты_источника,  Тип_процедуры.Неопределено)).ToUpper() ) ;

            return sb.ToString();
        }
    }
}
