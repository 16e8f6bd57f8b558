/*
 * Opens the bank statement form modally, handing the base method a factory that builds a Методы
 * per connection from the caller's arguments and the static exception callback.
 */
using valvinia.mod.rmyf.bind_ama;
using log4net;
using System;
using System.Windows.Forms;

namespace valvinia.mod.rmyf.binded
{
    public class Module : valvinia.mod.rmyf.Module
    {
        /// <summary>
        /// Read each time the factory runs, so a value assigned before that moment reaches the new
        /// instance.
        /// </summary>
        public static Action<string, string, string> m_Зарегистрировать_Exception;

        public static void Открыть_форму_работы_с_банковскими_выписками_модально(
            Form owner,
            string connection_string,
            Guid current_user_id,
            Guid current_manproc_id,
            GARTARO.Data.CS.ImportBankStatement.Model.IBankStatementBridge bs_bridge)
        {
            Открыть_форму_работы_с_банковскими_выписками_модально(
                connection_string,
                (connection) => new Методы(owner, connection, current_user_id, current_manproc_id, bs_bridge)
                    {
                        m_Зарегистрировать_Exception = m_Зарегистрировать_Exception
                    });
        }
    }
}
