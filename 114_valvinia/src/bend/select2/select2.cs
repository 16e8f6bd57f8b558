/*
 * Shapes select2 queries and replies. Args reads the search term q from URL arguments.
 * GenericResponse holds the result list and builds items of any Item subtype through Add, which
 * needs results to be initialised first.
 */
using System.Collections.Generic;

namespace valvinia.bend.select2
{
    public class Item
    {
        public string id;
        public string text;
    }
    
    public class Args : valvinia.bend.Args
    {
        public string q;

        /// <summary>
        /// Only the string-valued overload is overridden, so q stays null when the arguments arrive
        /// as string arrays or the key is absent.
        /// </summary>
        public override void fill_from(Dictionary<string, string> url_args)
        {
            url_args.TryGetValue("q", out q);
        }

        /// <summary>
        /// Lets a Dictionary&lt;string, string&gt; be assigned directly where a select2 Args is
        /// expected, filling q on the way.
        /// </summary>
        public static implicit operator Args(Dictionary<string, string> url_args)
        { return valvinia.bend.Args.from<Args>(url_args); }
    }
    
    public class GenericResponse<TItem> where TItem : Item, new()
    {
        public List<TItem> results;
        
        public GenericResponse() {}
        public GenericResponse(List<TItem> r) { results = r; }
        
        /// <summary>
        /// Unlike the parameterless constructor, this initialises results to an empty list, which
        /// Add requires before it can append items.
        /// </summary>
        public static GenericResponse<TItem> CreateToFill()
        {
            GenericResponse<TItem> r = new GenericResponse<TItem>();
            r.results = new List<TItem>();
            return r;
        }
        
        public void Add( string id, string text )
        {
            var el = new TItem();
            el.id = id;
            el.text = text;
            results.Add( el );
        }
    }
    
    public class Response : GenericResponse<Item>
    {
        public Response() {}
        public Response(List<Item> r) : base(r) {}
        
        public static Response CreateEmpty()
            { return new Response( new List<Item>() ); }
    }
}
