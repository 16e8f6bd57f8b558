/*
 * Desktop-side implementation of the rmyf method base. It maps statistics events to Datamart
 * sections and sends them, reads proxy settings from the shared Settings singleton, and runs the
 * bank-statement form. Work that touches the UI, the bank-statement dialog and exception reports,
 * is marshalled onto the owner form's thread with Invoke, so those methods may be called from
 * another thread. Generated-document accounting is delegated to a document generator whose owner
 * form and user id are set in the constructor.
 */
using valvinia.db;
using System;
using System.IO;
using System.Windows.Forms;

namespace valvinia.mod.rmyf.bind_ama
{
    public class Методы : valvinia.mod.rmyf.bind_gartaro.Tested_over_gartaro_db
    {
        /// <summary>
        /// Handed to the bank-statement form each time it is opened.
        /// </summary>
        private GARTARO.Data.CS.ImportBankStatement.Model.IBankStatementBridge m_bs_bridge;

        /// <summary>
        /// Target of Invoke and parent of the modal dialog, so it must remain alive while these
        /// methods run.
        /// </summary>
        private System.Windows.Forms.Form m_owner;

        /// <summary>
        /// Optional callback for exception reports; when it is null, reports are dropped.
        /// </summary>
        public System.Action<string, string, string> m_Зарегистрировать_Exception;

        /// <summary>
        /// Cache folder under the roaming AppData folder of the current user.
        /// </summary>
        public override string userDataFolder_для_WebView2()
        {
            return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), @"EvvoTo\AMA\WebView2_Cache\");
        }

        /// <summary>
        /// Returns null for events that have no Datamart section, so зарегистрировать sends nothing
        /// for them.
        /// </summary>
        private static Interop.Datamart.DMStatisticSections? section_for(valvinia.mod.rmyf.Событие_для_статистического_учёта событие)
        {
            switch (событие)
            {
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Подготовка_торгов:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_BANKSTATEMENT_SETTLLOTS;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Одобрить_заявку_даже_при_нулевом_обеспечении:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_DECIDE_APPROVED;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Переторгнуть_проигравших_по_цене_ниже_минимальной:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_RETORG_DECIDE_LOWERMINPRICE;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Переторгнуть_проигравших_по_цене_ниже_минимальной_на_ОТП:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_RETORG_DECIDE_LOWERMINPRICE_OTP;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Скопировать_лот_по_номинальной_цене:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_LOTCOPIED_WITHNOMINALPRICE;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Скопировать_лот_по_начальной_цене:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_LOTCOPIED_WITHSTARTPRICE;
                case valvinia.mod.rmyf.Событие_для_статистического_учёта.Принять_заявку_с_обеспечением_ниже_минимального:
                    return Interop.Datamart.DMStatisticSections.DMS_MOD_RMYF_ACCEPTOC_LOWER_MINSUM;
                default:
                    return null;
            }
        }
        public override void зарегистрировать(valvinia.mod.rmyf.Событие_для_статистического_учёта событие)
        {
            var section = section_for(событие);
            if (section != null)
            {
                Interop.Datamart.DMStatisticSender.Instance.SendStatistic("", "", "", section.Value);
            }
        }
        /// <summary>
        /// Fills the ref parameters only when the proxy is enabled; when it returns false, they
        /// keep the values passed in.
        /// </summary>
        public override bool использовать_параметры_прокси(
            ref string proxy_host,
            ref int proxy_port,
            ref string proxy_login,
            ref string proxy_password)
        {
            OBVEVO.Common.Settings settings = OBVEVO.Common.Settings.Instance;
            if (!settings.AUseProxy)
            {
                return false;
            }
            proxy_host     = settings.AProxyServer;
            proxy_port     = settings.AProxyPort;
            proxy_login    = settings.AProxyLogin;
            proxy_password = settings.AProxyPassword;
            return true;
        }

        /// <summary>
        /// Created together with this object; the constructor sets its owner form and user id
        /// before any use.
        /// </summary>
        private valvinia.mod.bind_ama.Генератор_документов m_генератор_документов = new valvinia.mod.bind_ama.Генератор_документов();

        #region Методы_вызывают_функционал_AMA
        /// <summary>
        /// The base receives a delegate that reads the app settings from
        /// gartaro.ConfigurationManager each time it is invoked.
        /// </summary>
        public Методы(System.Windows.Forms.Form owner, 
            IConnection connection, 
            Guid current_user_id,
            Guid current_manproc_id, 
            GARTARO.Data.CS.ImportBankStatement.Model.IBankStatementBridge bs_bridge): 
            base(connection, current_user_id, current_manproc_id, () => global::gartaro.ConfigurationManager.AppSettings)
        {
            m_owner = owner;
            m_bs_bridge = bs_bridge;

            m_генератор_документов.m_owner_form = owner;
            m_генератор_документов.m_current_user_id = current_user_id;
        }

        /// <summary>
        /// Finds the open procedures of the account's debtor. Any count other than exactly one,
        /// such as zero or two, returns ok=false with the count in message and shows no form. With
        /// one match, the modal form runs through Invoke, which blocks until the dialog closes, so
        /// the flags set inside are already in ret_val when it is returned.
        /// </summary>
        public override valvinia.mod.rmyf.Результат_учёта_банковской_выписки запустить_модальный_учёт_банковской_выписки(
            valvinia.mod.rmyf.select2.baccount.Item счёт, string с_даты, string по_дату, string текст_банковской_выписки)
        {
            // is_false builds the dialect's test for both closed flags; the debtor id goes in as a
            // query parameter.
            var rows = m_connection.execute_query(
                @"select mp.manproc_id
                from Deptor as d
                inner join ManagerProcedure as mp on d.deptor_id=mp.deptor_id
                where " + m_connection.is_false("d.closed") + " and " + m_connection.is_false("mp.closed") + @" 
                and d.deptor_id=@deptor_id ;", new { deptor_id=счёт.должник.id });
            var ret_val = new valvinia.mod.rmyf.Результат_учёта_банковской_выписки();

            if (1 != rows.Count)
            {
                ret_val.ok = false;
                ret_val.message = string.Format("Найдено {0} процедур для должника {1}", rows.Count, счёт.должник.id);
            }
            else
            {
                ret_val.ok = true;
                dynamic manproc = rows[0];
                Guid manproc_id = (Guid)manproc.manproc_id;

                m_owner.Invoke((System.Windows.Forms.MethodInvoker)delegate () {

                    // The same connection serves both the form and the statistics call.
                    var cn = m_connection.dbconnection();
                    using (var f = new GARTARO.Data.CS.ImportBankStatement.Forms.FormLoadingBankStatement(m_current_user_id, manproc_id, cn, m_bs_bridge))
                    {
                        f.ProcessBExtract(текст_банковской_выписки);

                        f.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
                        DialogResult dr = f.ShowDialog(m_owner);

                        // Yes means go on to the next statement. The processed checkbox is read
                        // however the dialog was closed.
                        if (dr == DialogResult.Yes)
                        {
                            ret_val.Перейти_к_следующей_выписке = true;
                        }
                        ret_val.Отметить_как_учтённую = f.checkBoxProcessed.Checked;
                    }

                    // Statistics are sent only when moving on, with the section chosen by the
                    // processed flag.
                    if (ret_val.Перейти_к_следующей_выписке)
                    {
                        var section = ret_val.Отметить_как_учтённую
                            ? Interop.Datamart.DMStatisticSections.Rmyf_GoToNextBankOrderAndCheckAsHandled
                            : Interop.Datamart.DMStatisticSections.Rmyf_GoToNextBankOrder;
                        Interop.Datamart.DMStatisticSender.Instance.SendStatisticByManprocId(cn, manproc_id, section, null);
                    }
                });
            }

            return ret_val;
        }

        /// <summary>
        /// Runs the callback on the owner form's thread; if none is set, nothing happens.
        /// </summary>
        public override void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace)
        {
            if (m_Зарегистрировать_Exception != null)
            {
                m_owner.Invoke((System.Windows.Forms.MethodInvoker)delegate () {
                    m_Зарегистрировать_Exception(ClassName, Message, StackTrace);
                    });
            }
        }

        public override void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false)
        {
            m_генератор_документов.учесть_сгенерированный_документ(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_body_html, открыть_UI);
        }

        #endregion
    }
}
