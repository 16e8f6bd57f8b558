/*
 * Extends the select2 item with an arbitrary data payload, and adds a response type that lists
 * those extended items through the generic response's results list.
 */
using System.Collections.Generic;

namespace valvinia.bend.select2.extended
{
    public class Item : valvinia.bend.select2.Item
    {
        public object data;
        
        public Item() {}
        public Item(string id, string text, object data)
        {
            this.id=id; this.text=text; this.data=data;
        }
    }
    public class Response : GenericResponse<Item>
    {
        public Response() {}
        public Response(List<Item> r) : base(r) {}    
    }
}
