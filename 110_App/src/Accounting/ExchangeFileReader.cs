/*
 * Parses line-based text from a file path (decoded as Windows-1251), a string or an open
 * StreamReader, in two ways. The header readers scan for a section between the StringTable.CWc()
 * and StringTable.CWD() markers and return the last value line inside it. The payment readers
 * collect key=value lines between StringTable.CWe() and StringTable.CWF() markers into one
 * dictionary per document. At each closing marker FillTransaction maps that dictionary onto a new
 * Transaction2, using the caller's account number to set IsPaid first, because the later category,
 * summary and due-date choices depend on it. Failures are rethrown wrapped in a new Exception,
 * with the current line number for the payment readers.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Linq;
using App.Resources;
namespace Accounting
{
    class ExchangeFileReader
    {
        private const string DocumentSectionKey = @"СекцияДокумент";
        private const string NumberKey = @"Номер";
        private const string AmountKey = @"Сумма";
        private const string PayerKey = @"Плательщик";
        private const string Payer1Key = @"Плательщик1";
        private const string ReceiverKey = @"Получатель";
        private const string Receiver1Key = @"Получатель1";
        private const string PayerInnKey = @"ПлательщикИНН";
        private const string ReceiverInnKey = @"ПолучательИНН";
        private const string PurposeKey = @"НазначениеПлатежа";
        private const string DocumentEndKey = @"КонецДокумента";
        private const string PayerAccountKey = @"ПлательщикСчет";
        private const string ReceiverAccountKey = @"ПолучательСчет";
        private const string ReceivedDateKey = @"ДатаПоступило";
        private const string WrittenOffDateKey = @"ДатаСписано";
        private const string DateKey = @"Дата";
        private const string PayerKppKey = @"ПлательщикКПП";
        private const string ReceiverKppKey = @"ПолучательКПП";
        private const string AccountSectionKey = @"СекцияРасчСчет";
        private const string AccountSectionEndKey = @"КонецРасчСчет";
        private const string AccountNumberPrefix = @"РасчСчет=";
        /// <summary>
        /// Lines before the CWc() marker are ignored, and reading stops at the first CWD() line
        /// even if no section was opened, so a CWD() line ahead of CWc() gives an empty string.
        /// Inside the section each line starting with CWd() overwrites result, so the last one
        /// wins. StringTable.ao() replaces every occurrence of the CWd() text, not only the prefix,
        /// and the rest is trimmed. The marker check comes first, so a CWc() line is never read as
        /// a value line.
        /// </summary>
        public string ReadHeaderValueFromFile(string path)
        {
            string result = string.Empty;
            var inSection = false;
            // Code page 1251 is Windows-1251, so the file is decoded with it instead of the
            // StreamReader default.
            using (var reader = new StreamReader(path, Encoding.GetEncoding(1251)))
            {
                try
                {
                    while (!reader.EndOfStream)
                    {
                        var line = reader.ReadLine();
                        if (line.StartsWith(StringTable.CWc()))
                        {
                            inSection = true;
                        }
                        else
                        {
                            if (line.StartsWith(StringTable.CWD()))
                            {
                                inSection = false;
                                break;
                            }
                            if (inSection == true && line.StartsWith(StringTable.CWd()))
                            {
                                result = line.Replace(StringTable.CWd(), StringTable.ao()).Trim();
                            }
                        }
                    }
                    return result;
                }
                catch (Exception ex)
                {
                    // Any read or parse error comes out as a plain Exception with the
                    // StringTable.CWE() message and the original error as InnerException.
                    throw (new Exception(StringTable.CWE(), ex));
                }
                finally
                {
                    reader.Close();
                }
            }
        }
        /// <summary>
        /// Runs the same scan as ReadHeaderValueFromFile over an in-memory string, so no code page
        /// is involved, and the loop ends when ReadLine returns null.
        /// </summary>
        public string ReadHeaderValueFromText(string text)
        {
            string result = string.Empty;
            var inSection = false;
            using (var reader = new StringReader(text))
            {
                try
                {
                    string line = reader.ReadLine();
                    while (line != null)
                    {
                        if (line.StartsWith(StringTable.CWc()))
                        {
                            inSection = true;
                        }
                        else
                        {
                            if (line.StartsWith(StringTable.CWD()))
                            {
                                inSection = false;
                                break;
                            }
                            if (inSection == true && line.StartsWith(StringTable.CWd()))
                            {
                                result = line.Replace(StringTable.CWd(), StringTable.ao()).Trim();
                            }
                        }
                        line = reader.ReadLine();
                    }
                    return result;
                }
                catch (Exception ex)
                {
                    throw new Exception(StringTable.CWE(), ex);
                }
                finally
                {
                    reader.Close();
                }
            }
        }
        /// <summary>
        /// Runs the same scan over a reader the caller owns, which is not closed here. Because the
        /// loop breaks at the CWD() line, the next ReadLine on this reader returns the line after
        /// it.
        /// </summary>
        public string ReadHeaderValueFromStream(System.IO.StreamReader reader)
        {
            string result = string.Empty;
            var inSection = false;
            try
            {
                while (!reader.EndOfStream)
                {
                    var line = reader.ReadLine();
                    if (line.StartsWith(StringTable.CWc()))
                    {
                        inSection = true;
                    }
                    else
                    {
                        if (line.StartsWith(StringTable.CWD()))
                        {
                            inSection = false;
                            break;
                        }
                        if (inSection == true && line.StartsWith(StringTable.CWd()))
                        {
                            result = line.Replace(StringTable.CWd(), StringTable.ao()).Trim();
                        }
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                throw (new Exception(StringTable.CWE(), ex));
            }
        }

        #region Новый интерфейс
        /// <summary>
        /// Returns one Transaction2 per document, in file order. A line starting with
        /// StringTable.CWe() opens a document: it resets the field dictionary and is itself stored
        /// as a field. A line starting with StringTable.CWF() closes it, and there FillTransaction
        /// maps the collected fields using accountNumber. Lines outside a document are skipped. A
        /// document with no closing line before end of file is not returned, and an empty file
        /// gives an empty list.
        /// </summary>
        public List<Transaction2> ReadPaymentsFromFile(string path, string accountNumber)
        {
            List<Transaction2> documents = new List<Transaction2>();
            string account = accountNumber;
            using (StreamReader reader = new StreamReader(path, Encoding.GetEncoding(1251)))
            {
                // lineNumber counts from 1 and is incremented before each line is handled, so on
                // failure it names the line being processed; for example, an error on the third
                // line reports 3.
                int lineNumber = 0;
                bool inDocument = false;

                try
                {
                    Dictionary<string, string> fields = new Dictionary<string, string>();
                    Transaction2 document = null;

                    while (!reader.EndOfStream)
                    {
                        lineNumber++;

                        string line = reader.ReadLine();

                        if (line.StartsWith(StringTable.CWe()))
                        {
                            inDocument = true;
                            document = new Transaction2();
                            // A fresh dictionary for each document keeps keys from the previous
                            // document out. Within one document a repeated key makes
                            // Dictionary.Add throw, and the catch reports that with the current
                            // line number.
                            fields = new Dictionary<string, string>();
                            this.AddField(fields, line);
                        }
                        else if (line.StartsWith(StringTable.CWF()))
                        {
                            inDocument = false;
                            this.FillTransaction(document, account, fields);
                            documents.Add(document);
                        }
                        else if (inDocument)
                        {
                            this.AddField(fields, line);
                        }
                    }

                    return documents;
                }
                catch (Exception ex)
                {
                    // lineNumber is passed as the only format argument, so the message points at
                    // the line that failed.
                    throw new Exception(string.Format(StringTable.CWf(), lineNumber), ex);
                }
                finally
                {
                    reader.Close();
                }
            }
        }

        /// <summary>
        /// Uses the same document state machine as ReadPaymentsFromFile, reading from a string
        /// until ReadLine returns null.
        /// </summary>
        public List<Transaction2> ReadPaymentsFromText(string text, string accountNumber)
        {
            List<Transaction2> documents = new List<Transaction2>();
            string account = accountNumber;
            using (StringReader reader = new StringReader(text))
            {
                int lineNumber = 0;
                bool inDocument = false;

                try
                {
                    Dictionary<string, string> fields = new Dictionary<string, string>();
                    Transaction2 document = null;

                    string line = reader.ReadLine();
                    while (line != null)
                    {
                        lineNumber++;

                        if (line.StartsWith(StringTable.CWe()))
                        {
                            inDocument = true;
                            document = new Transaction2();
                            fields = new Dictionary<string, string>();
                            this.AddField(fields, line);
                        }
                        else if (line.StartsWith(StringTable.CWF()))
                        {
                            inDocument = false;
                            this.FillTransaction(document, account, fields);
                            documents.Add(document);
                        }
                        else if (inDocument)
                        {
                            this.AddField(fields, line);
                        }

                        line = reader.ReadLine();
                    }

                    return documents;
                }
                catch (Exception ex)
                {
                    throw new Exception(String.Format(StringTable.CWf(), lineNumber), ex);
                }
                finally
                {
                    reader.Close();
                }
            }
        }

        /// <summary>
        /// Splits the trimmed line at '=' into a key and a value, both trimmed. Only the first two
        /// pieces are used, so for a=b=c the value is b. A line without '=' becomes the key with an
        /// empty value, and an empty line gives an empty key. Split always returns at least one
        /// piece, so parts[0] exists.
        /// </summary>
        private void AddField(Dictionary<string, string> fields, string line)
        {
            if (!String.IsNullOrEmpty(line))
            {
                line = line.Trim();
            }

            string[] parts = line.Split('=');

            string key = parts.Length > 0 ? parts[0] : string.Empty;
            string value = parts.Length > 1 ? parts[1] : string.Empty;
            fields.Add(key.Trim(), value.Trim());
        }

        /// <summary>
        /// Only fields present in the dictionary are copied, and absent ones leave the property as
        /// it was. IsPaid is set first because the rest of the mapping reads it. With IsPaid true
        /// the keys CWh/CWI, CWj, CWk and CWl are used, otherwise CWi/CWJ, CWK, CWL and CWM. If
        /// neither CWG nor CWg equals account, IsPaid keeps whatever value the Transaction2 already
        /// had.
        /// </summary>
        private void FillTransaction(Transaction2 transaction, string account, Dictionary<string, string> fields)
        {
            // The match is an exact, case-sensitive string comparison. CWG is checked first, so
            // when both fields equal account, IsPaid ends up false.
            if (fields.ContainsKey(StringTable.CWG()) && fields[StringTable.CWG()] == account)
            {
                transaction.IsPaid = false;
            }
            else if (fields.ContainsKey(StringTable.CWg()) && fields[StringTable.CWg()] == account)
            {
                transaction.IsPaid = true;
            }

            if (fields.ContainsKey(StringTable.CWe()))
            {
                transaction.Reference = fields[StringTable.CWe()];
            }

            if (fields.ContainsKey(StringTable.BiM()))
            {
                transaction.Payee = fields[StringTable.BiM()];
            }

            if (fields.ContainsKey(StringTable.Bco()))
            {
                // ParseAmount returns 0 instead of throwing when the text is not a number.
                transaction.Amount = this.ParseAmount(fields[StringTable.Bco()]);
            }

            if (fields.ContainsKey(StringTable.CWH()))
            {
                transaction.Memo = fields[StringTable.CWH()];
            }

            // On each side the first key wins: CWh over CWI when paid, and below, CWi over CWJ
            // when not paid.
            if (fields.ContainsKey(StringTable.CWh()) && transaction.IsPaid)
            {
                transaction.Category = fields[StringTable.CWh()];
            }
            else if (fields.ContainsKey(StringTable.CWI()) && transaction.IsPaid)
            {
                transaction.Category = fields[StringTable.CWI()];
            }

            if (fields.ContainsKey(StringTable.CWi()) && !transaction.IsPaid)
            {
                transaction.Category = fields[StringTable.CWi()];
            }
            else if (fields.ContainsKey(StringTable.CWJ()) && !transaction.IsPaid)
            {
                transaction.Category = fields[StringTable.CWJ()];
            }

            if (fields.ContainsKey(StringTable.CWj()) && transaction.IsPaid)
            {
                transaction.Subcategory = fields[StringTable.CWj()];
            }

            if (fields.ContainsKey(StringTable.CWK()) && !transaction.IsPaid)
            {
                transaction.Subcategory = fields[StringTable.CWK()];
            }

            if (fields.ContainsKey(StringTable.CWk()) && transaction.IsPaid)
            {
                transaction.Summary = fields[StringTable.CWk()];
            }

            if (fields.ContainsKey(StringTable.CWL()) && !transaction.IsPaid)
            {
                transaction.Summary = fields[StringTable.CWL()];
            }

            // A due date is taken only when IsDate accepts the text, so an unparsable value leaves
            // DueDate unchanged instead of setting DateTime.MinValue.
            if (fields.ContainsKey(StringTable.CWl()) && transaction.IsPaid && this.IsDate(fields[StringTable.CWl()]))
            {
                transaction.DueDate = this.ParseDate(fields[StringTable.CWl()]);
            }

            if (fields.ContainsKey(StringTable.CWM()) && !transaction.IsPaid && this.IsDate(fields[StringTable.CWM()]))
            {
                transaction.DueDate = this.ParseDate(fields[StringTable.CWM()]);
            }

            // PostedDate is filled whatever IsPaid is.
            if (fields.ContainsKey(StringTable.BCS()) && this.IsDate(fields[StringTable.BCS()]))
            {
                transaction.PostedDate = this.ParseDate(fields[StringTable.BCS()]);
            }
        }

        /// <summary>
        /// Removes every occurrence of the StringTable.Bco() text, trims, turns commas into dots
        /// and parses with the invariant culture, whose decimal separator is the dot. For example,
        /// 1234,50 becomes 1234.50 and returns 1234.50m. If parsing fails, TryParse leaves 0 in
        /// amount, so 0 is returned.
        /// </summary>
        private decimal ParseAmount(string text)
        {
            string cleaned = text.Replace(StringTable.Bco(), StringTable.ao()).Trim();
            decimal amount = 0;
            string normalized = cleaned.Replace(',', '.');
            decimal.TryParse(normalized, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out amount);
            return amount;
        }

        /// <summary>
        /// DateTime.TryParse here uses the current culture, so which date formats are accepted
        /// depends on the thread's culture settings.
        /// </summary>
        private bool IsDate(string text)
        {
            DateTime date;
            return !string.IsNullOrEmpty(text) && DateTime.TryParse(text, out date);
        }

        /// <summary>
        /// Returns DateTime.MinValue when the text does not parse. FillTransaction calls this only
        /// after IsDate has accepted the same text.
        /// </summary>
        private DateTime ParseDate(string text)
        {
            DateTime date = DateTime.MinValue;
            DateTime.TryParse(text, out date);
            return date;
        }
        #endregion
    }
}
