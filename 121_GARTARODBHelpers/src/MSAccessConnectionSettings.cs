/*
 * Settings for the OLE DB connection string: file path, password, compact mode and pooling flags.
 */
namespace GARTARO.DBHelpers
{
    public class MSAccessConnectionSettings
    {
        public string DbPath { get; set; }

        public string DbPassword { get; set; }

        public bool IsCompactMode { get; set; }

        public bool Pooling { get; set; }
    }
}
