using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using System.Text.RegularExpressions;

namespace MIRENOR.App.Core.Certificates
{
    /// <summary>
    /// Класс для работы с сертификатами. 
    /// </summary>
    internal static class CertificatesWorker
    {
        /// <summary>
        /// Извлекает ИНН из сертификата.
        /// </summary>
        public static string GetInnFromCertificate(X509Certificate2 cert)
        {
            return GetInnFromCertificateSubject(cert.Subject);
        }

        /// <summary>
        /// Извлекает ИНН из строки Subject `а сертификата.
        /// </summary>
        public static string GetInnFromCertificateSubject(string subject)
        {
            return GetSubjectInn(GetCertSubjectKeyValues(subject));
        }

        /// <summary>
        /// Получает словарь с ключом-значением из строки Subject `а.
        /// </summary>
        /// <param name="subject">Содержимое Subject.</param>
        private static Dictionary<string, string> GetCertSubjectKeyValues(string subject)
        {
            var subject_dictionary = new Dictionary<string, string>();
            // A key is letters (Cyrillic or Latin), digits or dots followed by "=", at the start
            // or after ", "; the text between one match and the next is that key's value.
            string pattern = @"(^|, )[А-Яа-яЁёA-Za-z\d\.]+=";

            // строка содержимого Subject
            string str = subject;
            MatchCollection matchesInSubject = Regex.Matches(str, pattern);
            List<string> inSubjectList = new List<string>();

            for (int i = 0; i < matchesInSubject.Count; i++)
            {
                if (i + 1 < matchesInSubject.Count)
                {
                    // Each piece runs from one key to the start of the next; e.g. "CN=X, INN=123"
                    // splits into "CN=X" and ", INN=123".
                    inSubjectList.Add(str.Substring(matchesInSubject[i].Index,
                        matchesInSubject[i + 1].Index - matchesInSubject[i].Index));
                }
                else
                {
                    inSubjectList.Add(str.Substring(matchesInSubject[i].Index));
                }
            }

            foreach (var inSubject in inSubjectList)
            {
                // Only the text up to a second "=" is kept as the value, and a value that contains
                // ", word=" is cut at that point.
                var tails = (inSubject.StartsWith(", ") ? inSubject.Substring(2) : inSubject).Split('=');
                var key = tails.Length > 0 ? tails[0] : "";
                var value = tails.Length > 1 ? tails[1] : "";
                
                // With repeated keys the first occurrence wins.
                if (!string.IsNullOrEmpty(key) && !subject_dictionary.ContainsKey(key))
                    subject_dictionary.Add(key, value);
            }

            return subject_dictionary;
        }

        /// <summary>
        /// Получает ИНН из словаря с данными Subject `а.
        /// </summary>
        /// <param name="subjectKeyValues">Словарь с данными subject.</param>
        private static string GetSubjectInn(Dictionary<string, string> subjectKeyValues)
        {
            // Keys are checked in this order, numeric OID forms first, and the first match is
            // returned; null means no INN was found.
            string[] innKeys = new[] { "1.2.643.3.131.1.1", "1.2.643.100.4", "OID.1.2.643.3.131.1.1", "OID.1.2.643.100.4", "INN", "ИНН" };

            foreach (var innKey in innKeys)
            {
                if (subjectKeyValues.ContainsKey(innKey))
                {
                    return subjectKeyValues[innKey];
                }
            }

            return null;
        }

        /// <summary>
        /// Пытается получить первый сертификат из откреплённой ЭЦП.
        /// </summary>
        /// <param name="docFilePath">Путь до документа.</param>
        /// <param name="sigFilePath">Путь до открепленой ЭЦП.</param>
        public static X509Certificate2 TryGetSignerFirstCertificate(string docFilePath, string sigFilePath)
        {
            if (!File.Exists(docFilePath))
            {
                throw new FileNotFoundException("Файл документа по указанному пути не найден.");
            }

            if (!File.Exists(sigFilePath))
            {
                throw new FileNotFoundException("Файл откреплённой ЭЦП по указанному пути не найден.");
            }

            byte[] fileBytes = File.ReadAllBytes(docFilePath);
            byte[] sigFileBytes = File.ReadAllBytes(sigFilePath);

            return TryGetSignerFirstCertificate(fileBytes, sigFileBytes);
        }

        /// <summary>
        /// Пытается получить первый сертификат из откреплённой ЭЦП.
        /// </summary>
        /// <param name="fileBytes">Оригинальный документ.</param>
        /// <param name="sigFileBytes">Байты откреплённой ЭЦП.</param>
        public static X509Certificate2 TryGetSignerFirstCertificate(byte[] fileBytes, byte[] sigFileBytes)
        {
            try
            {
                // Only cryptographic failures turn into null; decode problems of other types and
                // null arguments still throw.
                return GetSignerFirstCertificate(fileBytes, sigFileBytes);
            }
            catch (CryptographicException)
            {
                // Не удалось проверить подпись
                return null;
            }
        }

        /// <summary>
        /// Получает первый сертификат из откреплённой ЭЦП.
        /// </summary>
        /// <param name="fileBytes">Оригинальный документ.</param>
        /// <param name="sigFileBytes">Байты откреплённой ЭЦП.</param>
        public static X509Certificate2 GetSignerFirstCertificate(byte[] fileBytes, byte[] sigFileBytes)
        {
            // detached = true указывает, что подпись отделена от документа
            var signedCms = new SignedCms(new ContentInfo(fileBytes), true);

            // Декодируем сигнатуру
            signedCms.Decode(sigFileBytes);

            // Проверяем подпись, если что-то не так бросит исключение System.Security.Cryptography.CryptographicException
            signedCms.CheckSignature(true);

            // Only the first signer is returned; any other signers are ignored.
            return signedCms.SignerInfos.Count > 0 ? signedCms.SignerInfos[0].Certificate : null;
        }
    }
}
