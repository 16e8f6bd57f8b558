namespace GARTARO.DBHelpers
{
    /// <summary>
    /// Plain settings holder read by GetPGConnectionString.
    /// </summary>
    public class PostgresConnectionSettings
    {
        public string Hostname { get; set; }

        public int Port { get; set; }

        public string DbName { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public bool UseSsl { get; set; }

        public string ApplicationName { get; set; }

        /// <summary>
        /// Добавлять в пул подключений к PG или нет
        /// </summary>
        public bool Pooling { get; set; }

        /// <summary>
        /// Максимальный размер пула подключений к PG
        /// </summary>
        public int MaxPoolSize { get; set; }

        /// <summary>
        /// Минимальный размер пула подключений к PG
        /// </summary>
        public int MinPoolSize { get; set; }
    }
}
