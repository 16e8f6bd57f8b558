namespace DbRepair
{
    /// <summary>
    /// One row of the error table that the Jet compaction leaves in the database: the table and
    /// what went wrong.
    /// </summary>
    public class CompactError
    {
        public string Table { get; set; }

        public string Description { get; set; }
    }
}
