/*
 * Abstract set of database connection settings (file path, server, port, user, database name,
 * password and an SSL flag) that concrete subclasses supply.
 */
namespace SELRERA.BLL
{
    public abstract class ConnectionInfoModel
    {
        public abstract string DbPath { get; set; }

        public abstract string DbServer { get; set; }

        public abstract string DbPort { get; set; }

        public abstract string DbUser { get; set; }

        public abstract string DbName { get; set; }

        public abstract string DbPassword { get; set; }

        public abstract bool Ssl { get; set; }
    }
}
