/*
 * Order reply carrying rows for the accounts ordered and how many remain, zero by default.
 */
namespace valvinia.rmyf.sync.order
{
    using System.Collections.Generic;

    public class Response : valvinia.rmyf.sync.Response
    {
        public List<row_ordered> счета; // строки для заказанных счетов
        public int осталось_заказать = 0;
    }

}
