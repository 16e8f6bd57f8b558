/*
 * Checks delivery records before export and collects readable error messages rather than stopping
 * at the first problem. ValidateAll numbers the records and joins the errors from every record
 * into one result. ValidateOne applies the rules for required fields, enum values and the INN
 * needed for a legal-entity recipient.
 */
using MIRENOR.API.Enums;
using MIRENOR.API.Models;
using System;
using System.Collections.Generic;

namespace MIRENOR.API.Service
{
    public class ValidateService
    {
        /// <summary>
        /// Records are numbered from 1 in enumeration order. For example, a third record without
        /// RECIPIENT produces "[3] RECIPIENT ...".
        /// </summary>
        public static ValidationResult ValidateAll(IEnumerable<DeliveryDetails> deliveries)
        {
            var result = new ValidationResult();
            int index = 0;

            foreach (var delivery in deliveries)
            {
                index++;
                var errors = ValidateOne(delivery, index);
                result.Errors.AddRange(errors);
            }

            return result;
        }

        /// <summary>
        /// Every check runs, so a single record can add several messages.
        /// </summary>
        private static List<string> ValidateOne(DeliveryDetails d, int index)
        {
            var errors = new List<string>();

            // ===== Обязательные поля =====

            if (string.IsNullOrWhiteSpace(d.FILE_NAME))
                errors.Add($"[{index}] FILE_NAME обязательно для заполнения.");

            if (string.IsNullOrWhiteSpace(d.ADDRESSLINE_TO))
                errors.Add($"[{index}] ADDRESSLINE_TO обязательно для заполнения.");

            if (string.IsNullOrWhiteSpace(d.RECIPIENT))
                errors.Add($"[{index}] RECIPIENT обязателен для заполнения.");

            if (string.IsNullOrWhiteSpace(d.ADDRESSLINE_RETURN))
                errors.Add($"[{index}] ADDRESSLINE_RETURN обязателен для заполнения.");

            if (string.IsNullOrWhiteSpace(d.LETTER_REG_NUMBER))
                errors.Add($"[{index}] LETTER_REG_NUMBER обязателен для заполнения.");

            // Проверка на валидность значений (enum)
            if (!Enum.IsDefined(typeof(RecipientType), d.RECIPIENT_TYPE))
                errors.Add($"[{index}] RECIPIENT_TYPE обязателен и должен быть валидным.");

            if (!Enum.IsDefined(typeof(MailCategory), d.MAILCATEGORY))
                errors.Add($"[{index}] MAILCATEGORY обязателен и должен быть валидным.");

            // ЮЛ — требуется INN
            if (Enum.IsDefined(typeof(RecipientType), d.RECIPIENT_TYPE) && d.RECIPIENT_TYPE == RecipientType.LegalEntity)
            {
                if (string.IsNullOrWhiteSpace(d.INN))
                    errors.Add($"[{index}] INN обязательно для заполнения у ЮЛ.");
            }

            return errors;
        }
    }
}
