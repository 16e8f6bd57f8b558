using App.Core2;

namespace App.Schema
{
    /// <summary>
    /// A table of the query builder's schema: each new table joins the registry's list, which
    /// NodeRegistry.Find walks by name.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class TableDefinition
    {
        internal TableDefinition Next;

        private readonly string name;

        public TableDefinition(NodeRegistry registry, TableDefinition parent, string name, string alias, string keyColumn)
        {
            this.name = name;
            Next = registry.Head;
            registry.Head = this;
        }

        public string GetName()
        {
            return name;
        }
    }
}
