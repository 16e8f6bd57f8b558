/*
 * Reply for updating one ordered statement: its state, text, error, received time, or why no
 * request was made.
 */
namespace valvinia.rmyf.sync.update
{
    public class Response : valvinia.rmyf.sync.Response
    {
        public string id_External; // id "опознавательной" выписки, по которой получили ответ

        public string Состояние;
        public string Выписка;
        public string Ошибка;
        public string Почему_не_запрашивали;
        public string TimeReceived;
        /// <summary>
        /// Builds an ok reply that carries only the reason.
        /// </summary>
        public static Response не_запрашивали(string причина) => new() { ok = true, Почему_не_запрашивали = причина };
    }

}
