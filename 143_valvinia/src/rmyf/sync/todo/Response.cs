/*
 * Three row lists, each null until filled: rows to order, to update and to fetch.
 */
namespace valvinia.rmyf.sync.todo
{
    using System.Collections.Generic;

    public class Response
    {
        public List<row> to_order = null;
        public List<row> to_update = null;
        public List<row> to_got = null;
    }
}
