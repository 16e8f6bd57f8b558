/*
 * Delivery data for one mail item: file name, addresses, recipient kind and identity numbers, mail
 * category and optional letter notes. The attributes on each property set the limits that
 * DataAnnotations validation checks.
 */
using System.ComponentModel.DataAnnotations;
using MIRENOR.API.Enums;

namespace MIRENOR.API.Models
{
    public class DeliveryDetails
    {
        [Required, MaxLength(50)]
        public string FILE_NAME { get; set; }

        [Required]
        public string ADDRESSLINE_TO { get; set; }

        [Required]
        public RecipientType RECIPIENT_TYPE { get; set; }

        [Required, MaxLength(147)]
        public string RECIPIENT { get; set; }

        /// <summary>
        /// Eleven digits, with optional hyphens after each group of three and an optional space
        /// before the last two. "12345678901" is 11 characters, the minimum, and "123-456-789 01"
        /// is 14, the maximum; null or empty passes because these attributes skip empty values.
        /// </summary>
        [StringLength(14, MinimumLength = 11)]
        [RegularExpression(@"^\d{3}-?\d{3}-?\d{3} ?\d{2}$", ErrorMessage = "Неверный формат СНИЛС")]
        public string SNILS { get; set; }

        /// <summary>
        /// Exactly 10 or 12 digits; with no Required attribute, null is accepted.
        /// </summary>
        [RegularExpression(@"^(\d{10}|\d{12})$", ErrorMessage = "ИНН должен содержать 10 или 12 цифр")]
        public string INN { get; set; }

        /// <summary>
        /// No separators are allowed, so the pattern and the length limit both require exactly 9
        /// digits.
        /// </summary>
        [StringLength(9, MinimumLength = 9)]
        [RegularExpression(@"^\d{9}$", ErrorMessage = "КПП должен содержать 9 цифр")]
        public string KPP { get; set; }

        [MaxLength(30)]
        public string LETTER_REG_NUMBER { get; set; }

        [MaxLength(200)]
        public string LETTER_TITLE { get; set; }

        [Required]
        public MailCategory MAILCATEGORY { get; set; }

        [Required]
        public string ADDRESSLINE_RETURN { get; set; }

        public bool? WOMAILRANK { get; set; }

        [MaxLength(40)]
        public string ADDITIONAL_INFO { get; set; }

        [MaxLength(200)]
        public string LETTER_COMMENT { get; set; }

        public string NOTIFICATIONTYPE { get; set; }

        [MaxLength(30)]
        public string SENDERCOMMENT { get; set; }

        public bool? NO_RETURN { get; set; }

        [MaxLength(500)]
        public string M4D_REFERENCE { get; set; }

        [MaxLength(500)]
        public string M4D_INFO { get; set; }
    }
}
