/*
 * Reads 1CClientBankExchange statements line by line, either from a file decoded as Windows-1251
 * or from text already in memory, and turns them into an account number or a list of
 * BankStatementRow entries. Each reader walks key=value lines and sets or clears a flag on section
 * start and end markers. Inside a payment section, AddItemInDic collects the pairs into a
 * dictionary, and at the section end SetAccountTransSaleItem maps them onto a new row. The account
 * code passed by the caller decides which side of each payment belongs to the account, and that
 * choice drives the direction, contact and date fields. Failures are rethrown wrapped in a general
 * Exception with a Russian message, and the parse methods also report the line count.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using App.Contacts;

namespace AccountActions
{
    /// <summary>
    /// Парсер для файлов выписок в формате <i>1CClientBankExchange</i>.
    /// </summary>
    internal class BankStatementParser
    {
        /// <summary>
        /// Line prefix that opens a payment section; the start line is also stored in the
        /// dictionary, so its value ends up in DocumentSection.
        /// </summary>
        private const string sectionDocument = "СекцияДокумент"; //начало секции платежа
        private const string sectionDocumentEnd = "КонецДокумента"; //конец секции платежа
        /// <summary>
        /// Field names from here on are looked up as exact dictionary keys after each line is split
        /// at its first '=', so "Дата" never matches "ДатаПоступило" and "Плательщик" stays apart
        /// from "Плательщик1"; only the section markers are matched with StartsWith.
        /// </summary>
        private const string sectionDocumentNumber = "Номер"; //номер платежа
        private const string sectionDocumentSum = "Сумма"; //сумма по платежу
        private const string sectionPayer = "Плательщик";
        private const string sectionPayer1 = "Плательщик1";
        private const string sectionPayerINN = "ПлательщикИНН";
        private const string sectionPayerKPP = "ПлательщикКПП";
        private const string sectionRecipient = "Получатель";
        private const string sectionRecipient1 = "Получатель1";
        private const string sectionRecipientINN = "ПолучательИНН";
        private const string sectionRecipientKPP = "ПолучательКПП";
        private const string sectionPaymentPurpose = "НазначениеПлатежа";
        private const string sectionPayerAccount = "ПлательщикСчет";
        private const string sectionRecipientAccount = "ПолучательСчет";
        private const string sectionDateReceived = "ДатаПоступило";
        private const string sectionDateWritten = "ДатаСписано";
        private const string sectionDate = "Дата";
        private const string sectionRS = "СекцияРасчСчет"; //начало секции счета
        private const string sectionRSEnd = "КонецРасчСчет"; //конец секции счета
        /// <summary>
        /// The prefix includes the '=' so only the assignment line matches and what remains after
        /// Replace is the bare account number.
        /// </summary>
        private const string sectionAccountCode = "РасчСчет="; //код счета

        /// <summary>
        /// Scans only the account section: lines before СекцияРасчСчет are ignored, the first
        /// КонецРасчСчет ends the scan, and if several РасчСчет= lines appear inside the section
        /// the last one wins. Returns an empty string when no such line is found, including for a
        /// file without an account section.
        /// </summary>
        public string ReadAccountNumberFromFile(string fileName)
        {
            string result = string.Empty;
            bool isAccountSection = false;

            // Code page 1251 is the Windows Cyrillic encoding; on .NET Core and later,
            // GetEncoding(1251) needs CodePagesEncodingProvider to be registered first.
            using (StreamReader sr = new StreamReader(fileName, Encoding.GetEncoding(1251)))
            {
                try
                {
                    while (!sr.EndOfStream)
                    {
                        string str = sr.ReadLine();
                        if (str.StartsWith(sectionRS))
                        {
                            isAccountSection = true;
                        }
                        else if (str.StartsWith(sectionRSEnd))
                        {
                            isAccountSection = false;
                            break;
                        }
                        else if (isAccountSection && str.StartsWith(sectionAccountCode))
                        {
                            // Replace strips the prefix and Trim removes padding, so "РасчСчет=
                            // 12345 " yields "12345".
                            result = str.Replace(sectionAccountCode, "").Trim();
                        }
                    }
                    return result;
                }
                catch (Exception e)
                {
                    throw new Exception("Ошибка при распознавании банковской выписки", e);
                }
                finally
                {
                    sr.Close();
                }
            }
        }

        /// <summary>
        /// Same account-section scan as ReadAccountNumberFromFile, over a string already in memory;
        /// StringReader.ReadLine returns null at the end of the text, which ends the loop.
        /// </summary>
        public string ReadAccountNumberFromText(string textOfFile)
        {
            string result = string.Empty;
            bool isAccountSection = false;
            using (StringReader sr = new StringReader(textOfFile))
            {
                try
                {
                    var line = sr.ReadLine();
                    while (line != null)
                    {
                        if (line.StartsWith(sectionRS))
                        {
                            isAccountSection = true;
                        }
                        else if (line.StartsWith(sectionRSEnd))
                        {
                            isAccountSection = false;
                            break;
                        }
                        else if (isAccountSection && line.StartsWith(sectionAccountCode))
                        {
                            result = line.Replace(sectionAccountCode, "").Trim();
                        }

                        line = sr.ReadLine();
                    }

                    return result;
                }
                catch (Exception e)
                {
                    throw new Exception("Ошибка при распознавании банковской выписки", e);
                }
                finally
                {
                    sr.Close();
                }
            }
        }

        /// <summary>
        /// Same scan over a reader owned by the caller, who also chose its encoding. The reader is
        /// not closed here and is left after the line that ended the section, or at the end of the
        /// stream.
        /// </summary>
        public string ReadAccountNumberFromStream(StreamReader sr)
        {
            string result = string.Empty;
            bool isAccountSection = false;
            try
            {
                while (!sr.EndOfStream)
                {
                    string str = sr.ReadLine();
                    if (str.StartsWith(sectionRS))
                    {
                        isAccountSection = true;
                    }
                    else if (str.StartsWith(sectionRSEnd))
                    {
                        isAccountSection = false;
                        break;
                    }
                    else if (isAccountSection && str.StartsWith(sectionAccountCode))
                    {
                        result = str.Replace(sectionAccountCode, "").Trim();
                    }
                }
                return result;
            }
            catch (Exception e)
            {
                throw new Exception("Ошибка при распознавании банковской выписки", e);
            }
        }

        /// <summary>
        /// Builds one BankStatementRow per СекцияДокумент…КонецДокумента pair, in file order; lines
        /// outside a section, including the header and the account section, are skipped.
        /// accountCode is compared with ПлательщикСчет and ПолучательСчет of each document to set
        /// its direction.
        /// </summary>
        public List<BankStatementRow> ParseEntriesFromFile(string fileName, string accountCode)
        {
            List<BankStatementRow> list = new List<BankStatementRow>();
            string accountCode1 = accountCode;
            using (StreamReader sr = new StreamReader(fileName, Encoding.GetEncoding(1251)))
            {
                // Counts lines read so far. It is incremented before the current line is handled,
                // so the error message gives the 1-based number of the line that failed.
                int colounmun = 0;
                bool isDocumentSection = false;
                try
                {
                    Dictionary<string, string> dic = new Dictionary<string, string>();
                    BankStatementRow AccountTransSale1 = null;
                    while (!sr.EndOfStream)
                    {
                        colounmun++;
                        string str = sr.ReadLine();
                        if (str.StartsWith(sectionDocument))
                        {
                            // A fresh row and dictionary for each section keep fields from one
                            // payment out of the next.
                            isDocumentSection = true;
                            AccountTransSale1 = new BankStatementRow();
                            dic = new Dictionary<string, string>();
                            AddItemInDic(dic, str);
                        }
                        else if (str.StartsWith(sectionDocumentEnd))
                        {
                            isDocumentSection = false;
                            // Mapping happens only at the end marker, so a section still open at
                            // the end of input produces no row.
                            SetAccountTransSaleItem(AccountTransSale1, accountCode1, dic);
                            list.Add(AccountTransSale1);
                        }
                        else if (isDocumentSection)
                        {
                            AddItemInDic(dic, str);
                        }
                    }
                    return list;
                }
                catch (Exception e)
                {
                    throw new Exception(String.Format("Ошибка при распознавании банковской выписки, в строке {0}.", colounmun), e);
                }
                finally
                {
                    sr.Close();
                }
            }
        }

        /// <summary>
        /// Text variant of ParseEntriesFromFile with the same section handling and line counting;
        /// the caller decides how the text was decoded.
        /// </summary>
        public List<BankStatementRow> ParseEntriesFromText(string textOfFile, string accountCode)
        {
            List<BankStatementRow> list = new List<BankStatementRow>();
            string accountCode1 = accountCode;
            using (StringReader sr = new StringReader(textOfFile))
            {
                int colounmun = 0;
                bool isDocumentSection = false;
                try
                {
                    Dictionary<string, string> dic = new Dictionary<string, string>();
                    BankStatementRow AccountTransSale1 = null;
                    string line = sr.ReadLine();
                    while (line != null)
                    {
                        colounmun++;
                        if (line.StartsWith(sectionDocument))
                        {
                            isDocumentSection = true;
                            AccountTransSale1 = new BankStatementRow();
                            dic = new Dictionary<string, string>();
                            AddItemInDic(dic, line);
                        }
                        else if (line.StartsWith(sectionDocumentEnd))
                        {
                            isDocumentSection = false;
                            SetAccountTransSaleItem(AccountTransSale1, accountCode1, dic);
                            list.Add(AccountTransSale1);
                        }
                        else if (isDocumentSection)
                        {
                            AddItemInDic(dic, line);
                        }

                        line = sr.ReadLine();
                    }

                    return list;
                }
                catch (Exception e)
                {
                    throw new Exception(String.Format("Ошибка при распознавании банковской выписки, в строке {0}.", colounmun), e);
                }
                finally
                {
                    sr.Close();
                }
            }
        }

        /// <summary>
        /// Trims the line and splits it at the first '=' only, so "НазначениеПлатежа=a=b" gives key
        /// "НазначениеПлатежа" and value "a=b", and a line with no '=' becomes a key with an empty
        /// value. Dictionary.Add throws when the same key appears twice in one section, and the
        /// parse methods rewrap that exception with the line number.
        /// </summary>
        private void AddItemInDic(Dictionary<string, string> dic, string line)
        {
            if(!string.IsNullOrEmpty(line))
                line = line.Trim();
            
            string[] lineResut = line.Split(new[] { '=' }, 2);
            string key = lineResut.Length > 0 ? lineResut[0] : string.Empty;
            string value = lineResut.Length > 1 ? lineResut[1] : string.Empty;
            dic.Add(key.Trim(), value.Trim());
        }

        /// <summary>
        /// Direction is set first because most later fields depend on it. If ПлательщикСчет equals
        /// accountCode the payment is outgoing (IsIncome false); otherwise, if ПолучательСчет
        /// equals it, the payment is incoming. When neither matches, IsIncome keeps the value the
        /// new BankStatementRow started with, and the side-dependent fields follow that value. Both
        /// comparisons are exact and case-sensitive on the trimmed values.
        /// </summary>
        private void SetAccountTransSaleItem(BankStatementRow item, string accountCode, Dictionary<string, string> dic)
        {
            if (dic.ContainsKey(sectionPayerAccount) && dic[sectionPayerAccount] == accountCode)
            {
                item.IsIncome = false;
            }
            else if (dic.ContainsKey(sectionRecipientAccount) && dic[sectionRecipientAccount] == accountCode)
            {
                item.IsIncome = true;
            }

            if (dic.ContainsKey(sectionDocument))
            {
                item.DocumentSection = dic[sectionDocument];
            }

            if (dic.ContainsKey(sectionDocumentNumber))
            {
                item.Number = dic[sectionDocumentNumber];
            }

            if (dic.ContainsKey(sectionDocumentSum))
            {
                item.Sum = GetSum(dic[sectionDocumentSum]);
            }

            if (dic.ContainsKey(sectionPaymentPurpose))
            {
                item.PaymentPurpose = dic[sectionPaymentPurpose];
            }

            // For an incoming payment the counterparty is the payer, with Плательщик preferred
            // over Плательщик1; for an outgoing one it is the recipient, with the same preference.
            // INN and KPP below are taken from the same side.
            if (dic.ContainsKey(sectionPayer) && item.IsIncome)
            {
                item.DocumentContactName = dic[sectionPayer];
            }
            else if (dic.ContainsKey(sectionPayer1) && item.IsIncome)
            {
                item.DocumentContactName = dic[sectionPayer1];
            }

            if (dic.ContainsKey(sectionRecipient) && !item.IsIncome)
            {
                item.DocumentContactName = dic[sectionRecipient];
            }
            else if (dic.ContainsKey(sectionRecipient1) && !item.IsIncome)
            {
                item.DocumentContactName = dic[sectionRecipient1];
            }

            if (dic.ContainsKey(sectionPayerINN) && item.IsIncome)
            {
                item.DocumentContactINN = dic[sectionPayerINN];
            }
            else if (dic.ContainsKey(sectionRecipientINN) && !item.IsIncome)
            {
                item.DocumentContactINN = dic[sectionRecipientINN];
            }

            if (dic.ContainsKey(sectionPayerKPP) && item.IsIncome)
            {
                item.KPP = dic[sectionPayerKPP];
            }
            else if (dic.ContainsKey(sectionRecipientKPP) && !item.IsIncome)
            {
                item.KPP = dic[sectionRecipientKPP];
            }

            // PaymentDate uses ДатаПоступило for incoming entries and ДатаСписано for outgoing
            // ones; an empty or unparsable value leaves PaymentDate untouched.
            if (dic.ContainsKey(sectionDateReceived) && item.IsIncome && IsDate(dic[sectionDateReceived]))
            {
                item.PaymentDate = GetDate(dic[sectionDateReceived]);
            }

            if (dic.ContainsKey(sectionDateWritten) && !item.IsIncome && IsDate(dic[sectionDateWritten]))
            {
                item.PaymentDate = GetDate(dic[sectionDateWritten]);
            }

            // DocDate is taken from Дата regardless of direction.
            if (dic.ContainsKey(sectionDate) && IsDate(dic[sectionDate]))
            {
                item.DocDate = GetDate(dic[sectionDate]);
            }
        }

        /// <summary>
        /// Parses the amount with invariant culture after turning a decimal comma into a point, so
        /// "1500,75" becomes 1500.75. If parsing fails, TryParse leaves sum at 0, and 0 is returned
        /// instead of an error.
        /// </summary>
        private decimal GetSum(string line)
        {
            string result = line.Replace(sectionDocumentSum, "").Trim().Replace(',', '.');
            decimal sum = 0;
            System.Globalization.NumberStyles numberStyles = System.Globalization.NumberStyles.Any;
            System.Globalization.CultureInfo invariantCulture = System.Globalization.CultureInfo.InvariantCulture;
            decimal.TryParse(result, numberStyles, invariantCulture, out sum);
            return sum;
        }

        /// <summary>
        /// DateTime.TryParse uses the current culture here, so whether a day.month.year value is
        /// accepted, and how its day and month are read, depends on the thread's culture settings.
        /// </summary>
        private bool IsDate(string line)
        {
            DateTime result = new DateTime();
            return !string.IsNullOrEmpty(line) && DateTime.TryParse(line, out result);
        }

        /// <summary>
        /// Callers check IsDate first; on failure TryParse would leave DateTime.MinValue here.
        /// </summary>
        private DateTime GetDate(string line)
        {
            DateTime result = DateTime.MinValue;
            DateTime.TryParse(line, out result);
            return result;
        }
    }
}
