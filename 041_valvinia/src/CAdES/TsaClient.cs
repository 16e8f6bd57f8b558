/*
 * Obtains an RFC 3161 timestamp token for a block of data. It hashes the data with the supplied
 * crypto provider, posts a timestamp request to the TSA, checks the reply's status and that it
 * matches the request, and stores the token in the context. Failure statuses are turned into a
 * readable message built from the PKIFailureInfo bits.
 */
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cmp;
using Org.BouncyCastle.Asn1.Tsp;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Tsp;
using System.Linq;


namespace CAdES
{
    internal static class TsaClient
    {
        public static TimeStampToken GetTimeStampToken(string tsaUrl, byte[] dataToTimestamp, ICryptoProvider crypto, CadesContext ctx)
        {
            byte[] digest = crypto.Hash(dataToTimestamp);
            var tspGen = new TimeStampRequestGenerator();
            // Asks the TSA to include its signing certificate in the token.
            tspGen.SetCertReq(true);
            // Ticks give a nonce that differs between requests made at different moments; Validate
            // later checks that the response echoes it.
            BigInteger nonce = BigInteger.ValueOf(DateTime.UtcNow.Ticks);
            TimeStampRequest request = tspGen.Generate(crypto.DigestAlgorithm.Algorithm, digest, nonce);
            byte[] encodedRequest = request.GetEncoded();

            byte[] encodedResponse = CadesHttpClient.Post(tsaUrl, encodedRequest, "application/timestamp-query", CadesConfiguration.Timeouts.Tsp);
            var response = new TimeStampResponse(encodedResponse);
            // RFC 3161 status 0 is granted and 1 is grantedWithMods; both carry a token, and every
            // other status is an error.
            if (response.Status != 0 && response.Status != 1)
            {
                string statusText = response.GetStatusString() ?? "unknown";
                string failInfoText = GetPkiFailureInfoText(response.GetFailInfo());
                throw new Exception(string.Format("TSP сервер вернул ошибку. Статус: {0} ({1}), Причина отказа: {2}",
                    response.Status, statusText, failInfoText));
            }
            // Throws if the token does not correspond to this request, for example when its
            // imprint or nonce differs.
            response.Validate(request);
            var token = response.TimeStampToken;
            ctx.TimeStampToken = token;
            return token;
        }
        private static string GetPkiFailureInfoText(PkiFailureInfo failInfo)
        {
            if (failInfo == null) return "не указана (NULL)";

            // Each named code is tested as the mask 1 << n; for example, a value of 37 sets the
            // masks for 0, 2 and 5 and yields those three entries.
            int bits = failInfo.IntValue;
            if (bits == 0) return "не указана";

            var sb = new List<string>();

            // Стандартные RFC 3161 коды (побитно)
            if ((bits & (1 << 0)) != 0) sb.Add("badAlg (0): неподдерживаемый алгоритм");
            if ((bits & (1 << 2)) != 0) sb.Add("badRequest (2): запрос не разрешен или не поддерживается");
            if ((bits & (1 << 5)) != 0) sb.Add("badDataFormat (5): неверный формат данных");
            if ((bits & (1 << 14)) != 0) sb.Add("timeNotAvailable (14): источник времени TSA недоступен");
            if ((bits & (1 << 15)) != 0) sb.Add("unacceptedPolicy (15): запрошенная политика TSA не поддерживается");
            if ((bits & (1 << 16)) != 0) sb.Add("unacceptedExtension (16): запрошенное расширение не поддерживается");
            if ((bits & (1 << 17)) != 0) sb.Add("addInfoNotAvailable (17): запрошенная доп.информация не доступна");
            if ((bits & (1 << 25)) != 0) sb.Add("systemFailure (25): системная ошибка TSA");

            // Если пришли неизвестные биты, добавим остаток числового кода
            for (int i = 0; i < 32; i++)
            {
                int mask = 1 << i;
                if ((bits & mask) != 0)
                {
                    // Any set bit outside the eight named ones, e.g. bit 3, is added as
                    // "unknown(3)" after the named entries.
                    if (i != 0 && i != 2 && i != 5 && i != 14 && i != 15 && i != 16 && i != 17 && i != 25)
                    {
                        sb.Add(string.Format("unknown({0})", i));
                    }
                }
            }

            return string.Join("; ", sb);
        }
    }
}
