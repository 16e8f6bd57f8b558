/*
 * Builds help-page links from an instruction number and the optional version, edition and token
 * kept in shared static properties. Both public GetUrl overloads read those properties at call
 * time and pass them to the private builder, so they should be set before a link is requested.
 */
using System;
using System.Text;

namespace Interop.Instruction
{
    public class InstructionUrlHelper
    {
        private const string BASE_INSTRUCTION_URL = "https://help.docs.example";

        /// <summary>
        /// Версия
        /// </summary>
        public static string Version { get; set; }
        /// <summary>
        /// Выпуск
        /// </summary>
        public static string Edition { get; set; }
        /// <summary>
        /// Токен
        /// </summary>
        public static string Token { get; set; }
        /// <summary>
        /// Получение ссылки на инструкцию
        /// </summary>
        /// <param name="instructionId">Идентификатор инструкции</param>
        /// <returns></returns>
        public static string GetUrl(InstructionUrlIds instructionId)
        {
            // The enum value is cast to its number, so alias names in the enum give the same link
            // as the names they repeat.
            return GetUrl((int)instructionId, Version, Edition, Token);
        }

        /// <summary>
        /// Получение ссылки на инструкцию
        /// </summary>
        /// <param name="instructionId">Идентификатор инструкции</param>
        /// <returns></returns>
        public static string GetUrl(int instructionId)
        {
            return GetUrl(instructionId, Version, Edition, Token);
        }

        private static string GetUrl(int instructionId, string version, string edition, string token)
        {
            StringBuilder builder = new StringBuilder();

            // Each value is inserted as given. Id 7 with version "3.1", edition "Pro" and no token
            // yields "…/ama.php?id=7&version=3.1&edition=pro".
            builder.AppendFormat("{0}/ama.php?id={1}", BASE_INSTRUCTION_URL, instructionId);
            // A null or empty value leaves its parameter out entirely.
            if (!string.IsNullOrEmpty(version))
            {
                builder.AppendFormat("&version={0}", version);
            }

            if (!string.IsNullOrEmpty(edition))
            {
                // Only the edition is lowercased.
                builder.AppendFormat("&edition={0}", edition.ToLower());
            }

            if (!string.IsNullOrEmpty(token))
            {
                builder.AppendFormat("&token={0}", token);
            }

            return builder.ToString();
        }

    }
}
