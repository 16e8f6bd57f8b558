/*
 * Carries a search request and its answer: Args takes the search term q from URL arguments, and
 * GenericResponse gathers id/text items into results.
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

        public override void fill_from(Dictionary<string, string> url_args)
        {
            // TryGetValue leaves q null when the URL has no q argument.
            url_args.TryGetValue("q", out q);
        }

        /// <summary>
        /// Lets a URL argument dictionary be used where Args is expected, building it through from,
        /// which calls fill_from.
        /// </summary>
        public static implicit operator Args(Dictionary<string, string> url_args)
        {
            return from<Args>(url_args);
        }
    }

    public class GenericResponse<TItem> where TItem:Item, new()
    {
        public List<TItem> results;

        public GenericResponse()
        {
        }

        public GenericResponse(List<TItem> r)
        {
            results = r;
        }

        public static GenericResponse<TItem> CreateToFill()
        {
            var r = new GenericResponse<TItem>();
            r.results = new List<TItem>();
            return r;
        }

        /// <summary>
        /// Needs results to be non-null, as CreateToFill or the list constructor give it; after the
        /// parameterless constructor results is null and Add throws.
        /// </summary>
        public void Add(string id, string text)
        {
            var o = new TItem();
            o.id = id;
            o.text = text;
            results.Add(o);
        }
    }

    public class Response: GenericResponse<Item>
    {
        public Response()
        {
        }

        public Response(List<Item> r)
        {
            results = r;
        }
    }
}
