/*
 * Builds the mailing-service request that sends an arbitration manager's report to creditors.
 * MapToНа_отправку splits the manager's and debtor's full names into surname, first name and
 * patronymic. It builds a letter from the manager to every creditor and wraps the report document
 * into a zip holding one PDF. The result is tagged with a fixed type string and the given contract
 * number.
 */
using valvinia.mod;
using valvinia.mod.rsem;
using OBVEVO.Common;
using OBVEVO.Domain.MassReport.CreditorSent;
using OBVEVO.Domain.MassReport.PacketReport;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;

namespace gartaro.mod.modules.rsem
{
    internal static class CreditorSentMapping
    {
        internal static На_отправку MapToНа_отправку(this CreditorSentModel sentData, string contractNumber)
        {
            // Name order in FullName is taken as surname, first name, patronymic; see
            // SplitFullNameToArray for the accepted shapes.
            var arrayManagerFullName = SplitFullNameToArray(sentData.ManagerInfo.FullName);
            var set_ау = new АУ()
            {
                фамилия = arrayManagerFullName[0],
                имя = arrayManagerFullName[1],
                отчество = arrayManagerFullName[2],
                ИНН = sentData.ManagerInfo.INN,
            };

            var arrayDebtorFullName = SplitFullNameToArray(sentData.DebtorFullName);
            var set_Должник = new Должник()
            {
                фамилия = arrayDebtorFullName[0],
                имя = arrayDebtorFullName[1],
                отчество = arrayDebtorFullName[2],
                ИНН = sentData.DebtorINN,
            };

            var letter = new Letter
            {
                subject = sentData.Subject,
                body_txt = sentData.Message,
                from = MapManagerToCorrespondent(sentData.ManagerInfo),
                to = MapCreditorsToCorrespondent(sentData.Creditors),
                attachments = new Attachment[] {
                    new Attachment
                    {
                        // The attachment is named DocumentName + ".zip" while the entry inside is
                        // DocumentName + ".pdf"; for DocumentName "report" that gives report.zip
                        // holding report.pdf.
                        filename = sentData.DocumentName + ".zip",
                        content = PrepareDocumentInZip(sentData.Document, sentData.DocumentName)
                    }
                }
            };

            return new На_отправку()
            {
                тип = "отчёт АУ для кредитора",
                письмо = letter,
                номер_договора = contractNumber,
                АУ = set_ау,
                должник = set_Должник,
            };
        }

        private static Correspondent MapManagerToCorrespondent(SentManagerShortInfo manager)
        {
            var arrayManagerFullName = SplitFullNameToArray(manager.FullName);
            // ShortName receives first name, patronymic and surname in that order, the same order
            // used for the sender in EmailLetterMapper.
            var name = StringUtils.ShortName(arrayManagerFullName[1], arrayManagerFullName[2], arrayManagerFullName[0]);
            return new Correspondent
            {
                email = manager.Email,
                name = name
            };
        }

        private static Correspondent[] MapCreditorsToCorrespondent(List<SentReportCreditor> creditors)
        {
            // The array is sized from Count, so a null creditors list throws, and an empty list
            // gives a letter with no recipients.
            Correspondent[] from = new Correspondent[creditors.Count];

            var n = 0;
            foreach (SentReportCreditor creditor in creditors)
            {
                from[n] = new Correspondent
                {
                    email = creditor.Email,
                    name = creditor.CreditorName
                };
                n++;
            }

            return from;

        }

        private static byte[] PrepareDocumentInZip(byte[] documentContent, string reportName)
        {
            byte[] result;
            using (var memoryStream = new MemoryStream())
            {
                // leaveOpen is true so memoryStream stays usable after the archive is disposed;
                // the archive must be disposed before ToArray, since the zip directory is written
                // on disposal.
                using (var ziparchive = new ZipArchive(memoryStream, ZipArchiveMode.Create, true))
                {
                    var entry = ziparchive.CreateEntry($"{reportName}.pdf", CompressionLevel.Optimal);
                    using (var zipstream = entry.Open())
                    {
                        zipstream.Write(documentContent, 0, documentContent.Length);
                    }
                }
                result = memoryStream.ToArray();
            }
            return result;
        }

        /// <summary>
        /// Requires at least two space-separated parts after trimming, otherwise array[1] throws.
        /// "A B C" gives {A, B, C} and "A B" gives {A, B, null}; with four or more parts the
        /// patronymic is null and the extra parts are dropped. Two spaces in a row produce an empty
        /// part.
        /// </summary>
        private static string[] SplitFullNameToArray(string fullname)
        {
            var array = fullname.Trim().Split(' ');
            return new string[] { array[0], array[1], array.Length == 3 ? array[2] : null };
        }
    }
}
