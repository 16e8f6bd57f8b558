/*
 * Checks one postal delivery record field by field and turns the result into readable Russian
 * messages. ValidateDeliveryDetails records every failing field as a bit in a
 * DeliveryDetailsNoValidFields flag set. For tax and insurance numbers it uses the checksum and
 * pattern checks IsValidINN, IsValidSnils and IsValidKPP. GetErrorsList runs that validation and
 * maps each set flag to a message prefixed with the caller's record index. Its length messages
 * come from helpers that pick the Russian plural ending for the limit, and no state is kept
 * between calls.
 */
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using iTextSharp.text.pdf;

namespace MIRENOR.API.Service
{
    /// <summary>
    /// Static holder of the record rules; ValidateService forwards its own single-record check
    /// here.
    /// </summary>
    static class ValidateExcelService
    {
        /// <summary>
        /// Валидация одной записи почтового отправления.
        /// </summary>
        /// <param name="deliveryDetails">Запись почтового отправления DeliveryDetails.</param>
        /// <returns>Перечисление с валидными ошибками DeliveryDetailsNoValidFields.</returns>
        public static DeliveryDetailsNoValidFields ValidateDeliveryDetails(DeliveryDetails deliveryDetails)
        {
            var recipientDetails = deliveryDetails;
            // Starts from None and ORs in one bit per failing field, so every check runs and a
            // record with several problems reports all of them rather than only the first.
            var validationResult = DeliveryDetailsNoValidFields.None;
            // Required text fields count as missing when null, empty or only whitespace; the
            // length limit is read only after that test, so a null value never reaches .Length.
            if (string.IsNullOrWhiteSpace(recipientDetails.FILE_NAME) || recipientDetails.FILE_NAME.Length > 50) validationResult = validationResult | DeliveryDetailsNoValidFields.FILE_NAME;

            if (string.IsNullOrWhiteSpace(recipientDetails.ADDRESSLINE_TO)) validationResult = validationResult | DeliveryDetailsNoValidFields.ADDRESSLINE_TO;

            // Enum.IsDefined rejects any number cast into the enum that has no named member, for
            // example a stray 5 read from a cell.
            if ((!Enum.IsDefined(typeof(RecipientType), recipientDetails.RECIPIENT_TYPE))) validationResult = validationResult | DeliveryDetailsNoValidFields.RECIPIENT_TYPE;

            if (string.IsNullOrWhiteSpace(recipientDetails.RECIPIENT) || recipientDetails.RECIPIENT.Length > 147) validationResult = validationResult | DeliveryDetailsNoValidFields.RECIPIENT;

            if (string.IsNullOrWhiteSpace(recipientDetails.LETTER_REG_NUMBER) || recipientDetails.LETTER_REG_NUMBER.Length > 30) validationResult = validationResult | DeliveryDetailsNoValidFields.LETTER_REG_NUMBER;

            if (!Enum.IsDefined(typeof(MailCategory), recipientDetails.MAILCATEGORY)) validationResult = validationResult | DeliveryDetailsNoValidFields.MAILCATEGORY;

            if (string.IsNullOrWhiteSpace(recipientDetails.ADDRESSLINE_RETURN)) validationResult = validationResult | DeliveryDetailsNoValidFields.ADDRESSLINE_RETURN;

            // INN is mandatory only for a registered mail sent to a legal entity; in every other
            // case an empty INN passes, and a filled INN is checked below whatever the mail
            // category.
            if (recipientDetails.MAILCATEGORY == MailCategory.Registered &&
            recipientDetails.RECIPIENT_TYPE == RecipientType.LegalEntity &&
            string.IsNullOrWhiteSpace(recipientDetails.INN))
            {
                validationResult = validationResult | DeliveryDetailsNoValidFields.INN;
            }
            else if (!string.IsNullOrWhiteSpace(recipientDetails.INN))
            {
                // A filled INN must pass the checksum, and its length must fit the recipient type:
                // 12 digits for an individual, 10 for a legal entity. When the first line sets the
                // flag the second is skipped; when the type is neither value, only the checksum
                // applies.
                if (((recipientDetails.RECIPIENT_TYPE == RecipientType.Individual) && recipientDetails.INN.Length != 12) || !IsValidINN(recipientDetails.INN)) validationResult = validationResult | DeliveryDetailsNoValidFields.INN;
                else if (((recipientDetails.RECIPIENT_TYPE == RecipientType.LegalEntity) && recipientDetails.INN.Length != 10) || !IsValidINN(recipientDetails.INN)) validationResult = validationResult | DeliveryDetailsNoValidFields.INN;
            }

            // SNILS is optional and checked only for individuals; for a legal entity any SNILS
            // value is ignored here.
            if (recipientDetails.RECIPIENT_TYPE == RecipientType.Individual && !string.IsNullOrWhiteSpace(recipientDetails.SNILS) && !IsValidSnils(recipientDetails.SNILS)) validationResult = validationResult | DeliveryDetailsNoValidFields.SNILS;

            // KPP is checked only for legal entities; a KPP filled in for an individual is not
            // flagged here and is reported separately by GetErrorsList.
            if (recipientDetails.RECIPIENT_TYPE == RecipientType.LegalEntity && !string.IsNullOrWhiteSpace(recipientDetails.KPP) && !IsValidKPP(recipientDetails.KPP)) validationResult = validationResult | DeliveryDetailsNoValidFields.KPP;

            // The optional fields from here on are flagged only when filled and over their limit,
            // so null or blank always passes.
            if (!string.IsNullOrWhiteSpace(recipientDetails.LETTER_TITLE) && recipientDetails.LETTER_TITLE.Length > 200) validationResult = validationResult | DeliveryDetailsNoValidFields.LETTER_TITLE;

            if (!string.IsNullOrWhiteSpace(recipientDetails.ADDITIONAL_INFO) && recipientDetails.ADDITIONAL_INFO.Length > 30) validationResult = validationResult | DeliveryDetailsNoValidFields.ADDITIONAL_INFO;

            if (!string.IsNullOrWhiteSpace(recipientDetails.LETTER_COMMENT) && recipientDetails.LETTER_COMMENT.Length > 200) validationResult = validationResult | DeliveryDetailsNoValidFields.LETTER_COMMENT;

            // This test uses IsNullOrEmpty, so a single space is not treated as empty and fails
            // the comparison with "E"; the comparison is case-sensitive, so "e" fails too.
            if (!string.IsNullOrEmpty(recipientDetails.NOTIFICATIONTYPE) && recipientDetails.NOTIFICATIONTYPE != "E") validationResult = validationResult | DeliveryDetailsNoValidFields.NOTIFICATIONTYPE;

            if (!string.IsNullOrWhiteSpace(recipientDetails.SENDERCOMMENT) && recipientDetails.SENDERCOMMENT.Length > 30) validationResult = validationResult | DeliveryDetailsNoValidFields.SENDERCOMMENT;

            if (!string.IsNullOrWhiteSpace(recipientDetails.M4D_REFERENCE) && recipientDetails.M4D_REFERENCE.Length > 500) validationResult = validationResult | DeliveryDetailsNoValidFields.M4D_REFERENCE;

            if (!string.IsNullOrWhiteSpace(recipientDetails.M4D_INFO) && recipientDetails.M4D_INFO.Length > 500) validationResult = validationResult | DeliveryDetailsNoValidFields.M4D_INFO;

            return validationResult;
        }
        /// <summary>
        /// Проверка корректности СНИЛС
        /// </summary>
        /// <param name="snils"></param>
        /// <returns></returns>
        public static bool IsValidSnils(string snils)
        {
            bool result = false;
            // Accepts exactly 11 characters, all ASCII digits: the regex finds any non-digit, so a
            // match means rejection, and a value written with dashes or spaces fails.
            if (!string.IsNullOrWhiteSpace(snils) && 
                !Regex.IsMatch(snils, "[^0-9]") &&
                snils.Length == 11)
            {
                int n = 0;
                // Weights the first nine digits from 9 down to 1. Example "12345678964":
                // 1*9+2*8+3*7+4*6+5*5+6*4+7*3+8*2+9*1 = 165.
                for (var i = 0; i < 9; i++)
                {
                    n += int.Parse(snils[i].ToString()) * (9 - i);
                }
                int contrSum = 0;
                // A sum below 100 is the control number as it stands; a sum of exactly 100 or 101
                // matches neither branch and keeps control number 0; larger sums are reduced
                // modulo 101, with a remainder of 100 again turned into 0. For 165: 165 % 101 =
                // 64.
                if (n < 100)
                {
                    contrSum = n;
                }
                else if (n > 101)
                {
                    contrSum = n % 101;
                    if (contrSum == 100)
                    {
                        contrSum = 0;
                    }
                }
                // The last two digits are compared as a number, so a trailing "64" matches 64 and
                // a trailing "00" matches 0.
                if (contrSum == int.Parse(snils.Substring(snils.Length - 2, 2)))
                {
                    result = true;
                }
            }

            return result;
        }

        /// <summary>
        /// Проверка корректности ИНН. Может принимать как 10-значный, так и 12-значный ИНН.
        /// </summary>
        /// <param name="inn">ИНН</param>
        /// <returns>true - ИНН корректный</returns>
        public static bool IsValidINN(string inn)
        {
            bool result = false;
            // Only all-digit strings of length 10 or 12 reach the checksum; anything else returns
            // false.
            if (!string.IsNullOrWhiteSpace(inn) && !Regex.IsMatch(inn, "[^0-9]") && (inn.Length == 10 || inn.Length == 12))
            {
                // Multiplies the first coefficients.Length digits of inn by the weights, then
                // takes the sum modulo 11 and then modulo 10, so a remainder of 10 becomes check
                // digit 0.
                Func<int[], int> checkSum = (int[] coefficients) =>
                {
                    int n = 0;
                    for (int i = 0; i < coefficients.Length; i++)
                        n += coefficients[i] * int.Parse(inn[i].ToString());
                    return n % 11 % 10;
                };

                switch (inn.Length)
                {
                    case 10:
                        // A 10-digit INN weights digits 1–9 and compares the result with digit 10.
                        // Example "1234567894": 2+8+30+12+25+54+28+48+72 = 279, 279 % 11 = 4, 4 %
                        // 10 = 4, which equals the last digit.
                        if (checkSum(new int[] { 2, 4, 10, 3, 5, 9, 4, 6, 8 }) == int.Parse(inn[9].ToString()))
                            result = true;

                        break;
                    case 12:
                        // A 12-digit INN carries two check digits. Ten weights over digits 1–10
                        // must give digit 11, and eleven weights over digits 1–11, including digit
                        // 11 itself, must give digit 12. Both must match.
                        var check11 = checkSum(new int[] { 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 });
                        var check12 = checkSum(new int[] { 3, 7, 2, 4, 10, 3, 5, 9, 4, 6, 8 });
                        if (check11 == int.Parse(inn[10].ToString()))
                        {
                            if (check12 == int.Parse(inn[11].ToString()))
                                result = true;
                        }
                        break;
                }
            }

            return result;
        }

        /// <summary>
        /// Проверка корректности КПП
        /// </summary>
        /// <param name="kpp"></param>
        /// <returns></returns>
        public static bool IsValidKPP(string kpp)
        {
            checked
            {
                bool result = false;
                // Requires exactly nine characters: four digits, then two characters that are
                // digits or uppercase Latin letters, then three digits. "7701AB001" passes, while
                // lowercase "7701ab001" and null fail.
                if (kpp != null &&
                    kpp.Length == 9 &&
                    Regex.IsMatch(kpp, "^[0-9]{4}[0-9A-Z]{2}[0-9]{3}$"))
                    result = true;

                return result;
            }
        }

         /// <summary>
         /// Re-runs ValidateDeliveryDetails and translates its flags, in a fixed field order, into
         /// messages starting with "[index]"; an empty list means the record passed. The index is
         /// used only in the text, so the caller decides how records are numbered.
         /// </summary>
         public static List<string> GetErrorsList(DeliveryDetails deliveryDetails, int index)
         {
            var recipientDetails = deliveryDetails;
            var res = new List<string>();
            var validationResult = ValidateExcelService.ValidateDeliveryDetails(recipientDetails);

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.FILE_NAME))
                res.Add(FieldRequiredAndNoMore(index, nameof(DeliveryDetails.FILE_NAME), 50));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_TO))
                res.Add(FieldRequired(index, nameof(DeliveryDetails.ADDRESSLINE_TO)));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.RECIPIENT_TYPE))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.RECIPIENT_TYPE)} обязательно для заполнения и принимает только значения 0 или 1.");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.RECIPIENT))
                res.Add(FieldRequiredAndNoMore(index, nameof(DeliveryDetails.RECIPIENT), 147));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.LETTER_REG_NUMBER))
                res.Add(FieldRequiredAndNoMore(index, nameof(DeliveryDetails.LETTER_REG_NUMBER), 30));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.MAILCATEGORY))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.MAILCATEGORY)} обязательно для заполнения и принимает только значения 0 или 1.");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.ADDRESSLINE_RETURN))
                res.Add(FieldRequired(index, nameof(DeliveryDetails.ADDRESSLINE_RETURN)));

            // This check reads the record itself, not the flag. A legal entity with an empty INN
            // gets the "required" message only for a registered mail, matching
            // ValidateDeliveryDetails.
            if (recipientDetails.MAILCATEGORY == MailCategory.Registered &&
              recipientDetails.RECIPIENT_TYPE == RecipientType.LegalEntity &&
              string.IsNullOrWhiteSpace(recipientDetails.INN))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.INN)} обязательно для заполнения для юридического лица.");
            else if (validationResult.HasFlag(DeliveryDetailsNoValidFields.INN))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.INN)} должно содержать цифровой код состоящий из 10 цифр для юридического лица и из 12 цифр для физического лица, заполненный в соответствии с законодательством РФ.");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.SNILS))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.SNILS)} должно содержать цифровой код состоящий из 11 цифр, заполненный в соответствии с законодательством РФ.");

            // The message for a KPP given to an individual comes only from reading the record
            // here, because ValidateDeliveryDetails never checks KPP for individuals; so this list
            // can be non-empty while the flag result is None.
            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.KPP))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.KPP)} должно содержать цифровой код состоящий из 9 цифр, заполненный в соответствии с законодательством РФ.");
            else if (recipientDetails.RECIPIENT_TYPE == RecipientType.Individual && !string.IsNullOrWhiteSpace(recipientDetails.KPP))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.KPP)} не должно заполняться у физических лиц.");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.LETTER_TITLE))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.LETTER_TITLE), 200));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.WOMAILRANK))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.WOMAILRANK)} обязательно для заполнения и принимает только значения 0 или 1.");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.ADDITIONAL_INFO))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.ADDITIONAL_INFO), 30));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.LETTER_COMMENT))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.LETTER_COMMENT), 200));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.NOTIFICATIONTYPE))
                res.Add($"[{index}] поле {nameof(DeliveryDetails.NOTIFICATIONTYPE)} должно быть либо пустым, либо заполнено символом \"E\".");

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.SENDERCOMMENT))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.SENDERCOMMENT), 30));
            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.M4D_REFERENCE))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.M4D_REFERENCE), 500));

            if (validationResult.HasFlag(DeliveryDetailsNoValidFields.M4D_INFO))
                res.Add(FieldNoMore(index, nameof(DeliveryDetails.M4D_INFO), 500));

            return res;
        }

        private static string FieldRequired(int index, string fieldName)
        {
            return $"[{index}] поле {fieldName} обязательно для заполнения.";
        }
        /// <summary>
        /// Produces text such as "... не должно превышать 147 символов.", with the noun ending
        /// chosen by GetWordEnding.
        /// </summary>
        private static string FieldRequiredAndNoMore(int index, string fieldName, int maxLength)
        {
            var ending = GetWordEnding(maxLength, "", "а", "ов");
            return $"[{index}] поле {fieldName} обязательно для заполнения и не должно превышать {maxLength} символ{ending}.";
        }
        private static string FieldNoMore(int index, string fieldName, int maxLength)
        {
            var ending = GetWordEnding(maxLength, "", "а", "ов");
            return $"[{index}] поле {fieldName} не должно превышать {maxLength} символ{ending}.";
        }

        /// <summary>
        /// Chooses the Russian plural form for number. Last two digits 11–19 take many; otherwise a
        /// last digit of 1 takes one, 2–4 takes few and the rest take many. Examples: 147 gives
        /// "ов", 21 gives "", 23 gives "а", 112 gives "ов".
        /// </summary>
        private static string GetWordEnding(int number, string one, string few, string many)
        {
            // Tested before the last digit so that 11, 12 or 111 take the many form even though
            // they end in 1 or 2.
            int last = number % 100;

            if (last >= 11 && last <= 19)
            {
                return many;
            }

            last = number % 10;

            if (last == 1)
            {
                return one;
            }
            else if (last >= 2 && last <= 4)
            {
                return few;
            }

            return many;
        }
    }
}
