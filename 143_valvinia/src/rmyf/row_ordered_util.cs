/*
 * Extension methods that turn an account's order reply into a sync row. не_заказанный records the
 * account number and then either the error or the external id, with the error taking precedence.
 * по_заказу builds on it and adds the statement id, a short debtor name and the period dates from
 * the order.
 */
namespace valvinia.rmyf
{
    static class row_ordered_util
    {
        public static valvinia.rmyf.sync.row_ordered не_заказанный(this valvinia.brilevan.На_заказ_по_счёту ответ_по_счёту)
        {
            valvinia.rmyf.sync.row_ordered строка = new sync.row_ordered();
            строка.Номер_счёта = ответ_по_счёту.Номер;
            if (!string.IsNullOrEmpty(ответ_по_счёту.ошибка)) строка.Ошибка = ответ_по_счёту.ошибка;
            else строка.id_External = ответ_по_счёту.id;
            return строка;
        }
        public static valvinia.rmyf.sync.row_ordered по_заказу(this valvinia.brilevan.На_заказ_по_счёту ответ_по_счёту, valvinia.rmyf.Backend.to_order заказ_по_счёту)
        {
            valvinia.rmyf.sync.row_ordered строка = не_заказанный(ответ_по_счёту);
            // With Фамилия "Surname", Имя "Name" and a null Отчество, Должник becomes "Surname
            // N..".
            строка.id_BExtract = заказ_по_счёту.id_BExtract;
            // Initials take the first char of first and middle names; a null or empty name leaves
            // that initial empty.
            строка.Должник = $"{заказ_по_счёту.debtor_Фамилия} {(string.IsNullOrEmpty(заказ_по_счёту.debtor_Имя) ? "" : заказ_по_счёту.debtor_Имя.Substring(0, 1))}.{(string.IsNullOrEmpty(заказ_по_счёту.debtor_Отчество) ? "" : заказ_по_счёту.debtor_Отчество.Substring(0, 1))}.";
            строка.С_даты = заказ_по_счёту.DateStart.ToString();
            строка.По_дату = заказ_по_счёту.DateFinish.ToString();
            return строка;
        }
    }
}
