/*
 * Extracts the value of one attribute from a certificate subject string.
 */
using System;
using System.Security.Cryptography.X509Certificates;

namespace GARTARO.Common.CS.DSign
{
    // Набор операций для сертификата
    public static class COperations
    {
        // Убрать префикс из строки описания сертификата Subject
        public static string CertificateInfoByPrefix(string subject, string prefix)
        {
            if (string.IsNullOrEmpty(subject) || string.IsNullOrEmpty(prefix))
                return string.Empty;
            // For subject "CN=Test, O=Org", prefix CN= leaves "Test, O=Org" after the prefix,
            // which is cut at the first comma to Test; prefix O= finds no separator and returns
            // Org.
            int begin = subject.IndexOf(prefix);
            if (-1 == begin)
                return string.Empty;

            string result = subject.Substring(begin + prefix.Length);
            int end = result.IndexOfAny(new char[] { ',', ';' });
            if (-1 != end)
                return result.Substring(0, end);
            return result;
        }
    }
}
