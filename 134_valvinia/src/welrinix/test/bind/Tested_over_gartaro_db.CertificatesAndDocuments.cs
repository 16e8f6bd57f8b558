/*
 * Generates certificate and document data for Tested_over_gartaro_db. GetSigningCerts,
 * на_генерацию_документа and OpenLink each record a usage mark through _functionMarker before
 * doing their work. GetSigningCerts reads the certificate store and chain-checks each certificate.
 * на_генерацию_документа turns a debtor's open ManagerProcedure row into a Процедура and hands the
 * document to _documentGenerator, as учесть_сгенерированный_документ does for a procedure it
 * already has. OpenLink opens only absolute http or https URLs.
 */
namespace valvinia.welrinix.test.bind
{
    using System;
    using System.Collections.Generic;
    using valvinia.mod.welrinix.bind_gartaro;
    using bdl = valvinia.mod;
    using System.Security.Cryptography.X509Certificates;
    using System.Linq;
    using log4net;

    partial class Tested_over_gartaro_db
        : MarshalByRefObject
        , bdl.bind_gartaro.IГенератор_документов
    {
        /// <summary>
        /// One logger is shared by all instances and receives the warnings from GetFoundation and
        /// OpenLink and the errors caught in OpenLink.
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(Tested_over_gartaro_db));

        /// <summary>
        /// Null becomes an empty string, and any other value is returned unchanged.
        /// </summary>
        private static string NormalizeString(string str)
        {
            return str ?? string.Empty;
        }

        /// <summary>
        /// An absent date gives an empty string, not a formatted default value.
        /// </summary>
        private static string GetDateString(DateTime? date)
        {
            if (date.HasValue)
            {
                return date.Value.ToString(DateFormat);
            }

            return string.Empty;
        }

        /// <summary>
        /// Codes -1 through 2 map to court act names. Any other code logs a warning and returns an
        /// empty string instead of throwing.
        /// </summary>
        private static string GetFoundation(int foundationType)
        {
            switch (foundationType)
            {
                case -1:
                    return "Вышеупомянутое";
                case 0:
                    return "Решение";
                case 1:
                    return "Определение";
                case 2:
                    return "Постановление";
                default:
                    log.Warn(string.Format("Неизвестный тип для foundationType = {0} в {1}.", foundationType, "GetFoundation"));
                    return string.Empty;
            }
        }

        /// <summary>
        /// Every certificate is chain-checked even when ignoreValidation is true, so IsValid and
        /// Reason are always filled. The flag only decides whether invalid items stay in the list,
        /// and it is echoed back in the result.
        /// </summary>
        public torlavan.models.certificate.CertificateInfo GetSigningCerts(bool ignoreValidation)
        {
            _functionMarker.Mark(MarkType.GetCertificateList);

            using (var store = GetCertificateStore())
            {
                var certs = store.Certificates;
                var list = new List<torlavan.models.certificate.CertificateItem>();
                foreach (var cert in certs)
                {
                    var item = new torlavan.models.certificate.CertificateItem();
                    item.TimeTo = cert.NotAfter.ToString("yyyy-MM-ddTHH:mm:ss");
                    item.TimeFrom = cert.NotBefore.ToString("yyyy-MM-ddTHH:mm:ss");
                    item.Subject = cert.Subject;
                    item.Thumbprint = cert.Thumbprint;
                    item.Issuer = cert.Issuer;
                    item.SerialNumber = cert.SerialNumber;
                    if (cert.SignatureAlgorithm != null)
                    {
                        item.Algorithm = cert.SignatureAlgorithm.FriendlyName;
                        item.AlgorithmValue = cert.SignatureAlgorithm.Value;
                    }

                    var certValidationError = GetCertificateValidationError(cert);
                    bool isValid = certValidationError == null;
                    // A null error means the certificate is valid and gets an empty reason.
                    // Otherwise the trimmed chain status text becomes the reason.
                    string reason = isValid ? string.Empty : certValidationError.Trim();
                    item.IsValid = isValid;
                    item.Reason = reason;
                    
                    if (ignoreValidation || item.IsValid)
                    {
                        list.Add(item);
                    }
                }

                return new torlavan.models.certificate.CertificateInfo()
                {
                    certs = list,
                    ignore_validation = ignoreValidation,
                };
            }
        }

        /// <summary>
        /// Revocation is checked online for every chain element except the root, and an unknown
        /// revocation status on the end certificate is tolerated. Each download waits up to 15
        /// seconds. The method returns the first status message of a failed build and null on
        /// success. A failed build with an empty status list also returns null.
        /// </summary>
        private string GetCertificateValidationError(X509Certificate2 certificate)
        {
            var chain = new X509Chain();
            chain.ChainPolicy.RevocationMode = X509RevocationMode.Online;
            chain.ChainPolicy.RevocationFlag = X509RevocationFlag.ExcludeRoot;
            chain.ChainPolicy.VerificationFlags = X509VerificationFlags.IgnoreEndRevocationUnknown;
            chain.ChainPolicy.VerificationTime = DateTime.Now;
            chain.ChainPolicy.UrlRetrievalTimeout = TimeSpan.FromSeconds(15);

            bool isChainValid = chain.Build(certificate);
            string chainError = null;

            if (!isChainValid && chain.ChainStatus.Length > 0)
            {
                chainError = chain.ChainStatus[0].StatusInformation;
            }

            chain.Reset();

            return chainError;
        }

        public virtual void на_генерацию_документа(torlavan.models.documents.DocumentInfo document)
        {
            _functionMarker.Mark(MarkType.SaveToFileStorage);
            // тут мы просто обертка, которая вычисляет правильную процедуру
            // и ама, чтобы на их основе сделать обычный вызов старого интерфейса

            string l, r;
            // l and r are spliced in before the column list and after ORDER BY, and the call is
            // given the argument 1.
            d.top_limit(1, out l, out r);

            // A debtor matches on INN, OGRN or SNILS, any one being enough. Only procedures that
            // are not closed count, and the newest start date comes first.
            string q = @"
            select " + l + @"
                mp.manproc_id as manproc_id
            from
                ManagerProcedure mp 
                inner join Deptor d ON d.deptor_id = mp.deptor_id
             where
                mp.closed = False
                AND (d.inn = @deptor_inn OR d.ogrn = @deptor_ogrn OR d.snils = @deptor_snils)
            order by
                mp.procedure_start desc " + r + @"
            ;";

            var rows = c.execute_query(q, new {deptor_inn = document.debtor_inn, deptor_ogrn = document.debtor_ogrn, deptor_snils = document.debtor_snils});
            // Any count other than exactly one throws, for example 0 when no open procedure
            // matches. The message names the count and all three identifiers.
            if (rows.Count != 1)
            {
                throw new Exception(string.Format("found {0} ManagerProcedure rows for inn={1}, ogrn={2}, snils={3}", rows.Count, document.debtor_inn, document.debtor_ogrn, document.debtor_snils));
            }
                
            dynamic row = rows[0];
            // ama_id comes from the row's manproc_id. The manager and debtor identifiers come from
            // the incoming document, not from the database.
            var процедура = new bdl.Процедура()
            {
                ama_id = row.manproc_id.ToString(),
                АУ = new bdl.АУ()
                {
                    ИНН = document.manager_inn
                },
                должник = new bdl.Должник()
                {
                    ИНН = document.debtor_inn,
                    ОГРН = document.debtor_ogrn,
                    СНИЛС = document.debtor_snils
                },
            };
            // The filename arrives URL-escaped and is decoded first, so a%20b.docx becomes a
            // b.docx.
            var локальный_путь_к_файлу_в_файловом_хранилище_процедуры = Uri.UnescapeDataString(document.filename); // Filename документа, ну либо то, что мы советуем пользователю сохранить у себя
            _documentGenerator.на_генерацию_документа(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, document.file_body_html, document.file_body);
        }

        /// <summary>A document the module generated for a procedure it already knows goes to that procedure's file store as is.</summary>
        public virtual void учесть_сгенерированный_документ(bdl.IПроцедура процедура, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры, string file_body_html, bool открыть_UI = false)
        {
            // The fourth argument is null here, so only the HTML body is passed on, whereas
            // на_генерацию_документа also passes file_body.
            _documentGenerator.на_генерацию_документа(процедура, локальный_путь_к_файлу_в_файловом_хранилище_процедуры, file_body_html, null);
        }

        public void OpenLink(string url)
        {
            try
            {
                // This block only chooses which usage mark to record. A URL that UriBuilder
                // rejects is logged, and execution continues to the check below.
                var uri = new UriBuilder(url);

                // Slashes are trimmed from LocalPath, so /ui.php counts as ui.php. The query test
                // is a plain substring search, so "sitting" anywhere in the query matches.
                if ((uri.Uri.LocalPath.Trim('/') == "ui.php")
                    && uri.Query.Contains("sitting"))
                {
                    _functionMarker.Mark(MarkType.OpenParticipantAccount);
                }
                else
                {
                    _functionMarker.Mark(MarkType.OpenUnknownLink);
                }
            }
            catch (Exception e)
            {
                log.Error(e);
            }

            Uri link;
            // A relative URL or another scheme, such as file:, is logged as a warning and never
            // opened.
            if (!Uri.TryCreate(url, UriKind.Absolute, out link)
                || (link.Scheme != Uri.UriSchemeHttp && link.Scheme != Uri.UriSchemeHttps))
            {
                log.Warn(string.Format("Ссылка не открыта в браузере: {0} в {1}.", url, "OpenLink"));
                return;
            }

            // The URL is started with the system's default handler.
            System.Diagnostics.Process.Start(link.AbsoluteUri);
        }
    }
}
