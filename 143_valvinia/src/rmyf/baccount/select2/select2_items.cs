namespace valvinia.rmyf.baccount.select2
{
    using System.Collections.Generic;

    /// <summary>
    /// Item ответа select2 с элементами
    /// </summary>
    public class Item : valvinia.bend.select2.Item
    {
        /// <summary>
        /// Flat setters fill the nested debtor item, which must already exist, hence the
        /// initializer below.
        /// </summary>
        public string debtor_id { set => debtor.id = value; }
        public string debtor_text { set => debtor.text = value; }

        public valvinia.bend.select2.Item debtor = new();
    }

    /// <summary>
    /// response value полного формата для ответа select2 с элементами
    /// </summary>
    public class Response : valvinia.bend.select2.GenericResponse<Item>
    {
        public Response() : base()
        {
        }

        public Response(List<Item> r) : base(r)
        {
        }
    }
}
