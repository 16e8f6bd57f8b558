using System;

namespace CAdES
{
    /// <summary>
    /// Конфигурация CADES SDK - константы и настройки
    /// </summary>
    public static class CadesConfiguration
    {
        // User-Agent для HTTP запросов
        public const string UserAgent = "CAdES-Signer/1.0";

        // Лимиты для CRL размера
        public const int CrlSizeLimit = 256 * 1024; // 256 КБ лимит на размер CRL

        // Таймауты для различных операций
        public static class Timeouts
        {
            /// <summary>
            /// All network timeouts are 15 s.
            /// </summary>
            public static readonly TimeSpan Ocsp = TimeSpan.FromSeconds(15);
            public static readonly TimeSpan Tsp = TimeSpan.FromSeconds(15);
            public static readonly TimeSpan Crl = TimeSpan.FromSeconds(15);
            public static readonly TimeSpan Default = TimeSpan.FromSeconds(15);
        }

        // Форматы данных
        public static class ContentTypes
        {
            /// <summary>
            /// Standard media types for OCSP, timestamp and CRL exchanges.
            /// </summary>
            public const string OcspRequest = "application/ocsp-request";
            public const string TspRequest = "application/timestamp-query";
            public const string CrlRequest = "application/pkix-crl";
        }
    }
}
