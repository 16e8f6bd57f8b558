/*
 * Serves debtor pickers in select2 form by forwarding to the host methods: a search by query
 * string, and the debtor of the current procedure. Only id and text are copied, and a null current
 * debtor is passed on as null.
 */
using System.Collections.Generic;

using b = valvinia.bend;



namespace valvinia.rmyf
{


    public partial class Backend
    {

        public b.select2.Response debtor_select2(b.select2.Args args)
        {
            var ответ_бэкенда = m_methods_from_ama.выбрать_должников_по_строке_запроса_select2(args.q);
            var results = new List<b.select2.Item>();
            foreach (var r in ответ_бэкенда.results)
            {
                results.Add(new b.select2.Item
                {
                    id = r.id
                    ,
                    text = r.text
                });
            }
            return new b.select2.Response(results);
        }

        public b.select2.Item debtor_selected() {
            var item= m_methods_from_ama.получить_должника_в_текущей_процедуре_для_select2();
            return null==item ? null : new b.select2.Item{
                id=item.id,
                text=item.text
            };
        }

    }
}
