/*
 * Builds AJAX answers for dropdown lookups. Sender and procedure items from PAUData and debtor
 * details from the IMethod connection are wrapped in response models and serialized through
 * Ajax.AnswerSerializeOk. The bank lookup returns a prebuilt JSON string. Every call builds a
 * fresh response and no state is kept.
 */
using jalrotra;
using jalrotra.ext;
using valvinia.evrono.Models;
using valvinia.mod.evrono;

namespace valvinia.evrono.Classes.Services
{
    public class Select2
    {
        public static BrowserAjaxResult JSONSender(IMethod Связь_с_LORDATEC)
        {
            // The response holds a results list with exactly one element: the item PAUData returns
            // for this connection. JSONProcedure builds its answer the same way.
            var result = new JSONManager();
            var data = PAUData.GetSenderItem(Связь_с_LORDATEC);
            result.results.Add(data);
            return Ajax.AnswerSerializeOk(result, false);
        }

        public static BrowserAjaxResult JSONProcedure(IMethod Связь_с_LORDATEC)
        {
            var result = new JSONProcedure();
            var data = PAUData.GetProcedureItem(Связь_с_LORDATEC);
            result.results.Add(data);
            return Ajax.AnswerSerializeOk(result, false);
        }

        public static BrowserAjaxResult JSONDebtorProperty(IMethod Связь_с_LORDATEC)
        {
            // Here results is a single DebtorDetail rather than a list.
            var result = new JSONDebtor();
            result.results = new DebtorDetail();
            var debtor = Связь_с_LORDATEC.Должник();
            // Without a passport, each passport field takes its type's default, so the answer
            // still contains a паспорт object.
            result.results.паспорт = new JSONDebtorPassport()
            {
                серия = debtor.паспорт != null ? debtor.паспорт.серия : default,
                номер = debtor.паспорт != null ? debtor.паспорт.номер : default,
                дата = debtor.паспорт != null ? debtor.паспорт.дата : default,
                код = debtor.паспорт != null ? debtor.паспорт.код : default,
                выдан = debtor.паспорт != null ? debtor.паспорт.выдан : default
            };
            result.results.дата_рождения = debtor.дата_рождения;
            result.results.номер_дела = debtor.номер_дела;
            result.results.номер_сообщения_в_ефрсб = debtor.номер_сообщения_в_ефрсб;
            return Ajax.AnswerSerializeOk(result, false);
        }

        public static BrowserAjaxResult JSONFindBank(string q)
        {
            // The answer is a fixed JSON literal holding a results array of id, text and data
            // entries. It is sent as application/json without passing through the serializer.
            var answer = "{\"results\": [" +
                "{\"id\": 3,\"text\": \"банк ПАО Галактика\",\"data\": {\"тип\": \"банк\",\"ИНН\": \"1223423444\",\"наименование\": \"ПАО Галактика\"}}," +
                "{\"id\": 4,\"text\": \"банк ПАО Mock0 СКБ\",\"data\": {\"тип\": \"банк\",\"ИНН\": \"3633602488\",\"наименование\": \"ПАО Mock0 СКБ\"}}," +
                "{\"id\": 5,\"text\": \"банк ПАО Совкомбанк\",\"data\": {\"тип\": \"банк\",\"ИНН\": \"4401116480\",\"наименование\": \"ПАО Совкомбанк\"}}]}";
            return Ajax.AnswerOk(answer, "application/json");
        }
    }
}
