namespace SELRERA.DB.Interfaces
{
    public interface IDbConnectionInfo
    {
        string DbPath { get; set; }

        string DbServer { get; set; }
        string DbPort { get; set; }
        string DbUser { get; set; }
        string DbName { get; set; }

        string DbPassword { get; set; }
        /// <summary>
        /// Включает шифрованное общение между клиентом и сервером
        /// </summary>
        bool Ssl { get; set; }
    }
}
