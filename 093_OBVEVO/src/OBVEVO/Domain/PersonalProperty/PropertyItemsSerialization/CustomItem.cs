/*
 * Builds the report text for a general inventory item: its name, its description and a clause for
 * the ownership type. GetReportString joins these parts through SetStringBuilderAppendableItem,
 * which picks a separator or a leading prefix depending on whether text has already been written.
 * GetOwnershipTypeText maps OwnershipType to a short label by comparing it with the Description
 * attributes of PersonalItemOwnershipType.
 */
namespace OBVEVO.Domain.PersonalProperty.PropertyItemsSerialization
{
    using Newtonsoft.Json;
    using OBVEVO.Domain.PersonalProperty.PropertyItemInterface;
    using System.Text;
    public class CustomItem : PersonalPropertySale, IReportable
    {
        /// <summary>
        /// Доля собственности. Если это доля. Иначе ноль.
        /// </summary>
        [JsonProperty("ownership_amount")]
        public string OwnershipAmount { get; set; }

        /// <summary>
        /// Кол-во предметов .
        /// </summary>
        [JsonProperty("quantity")]
        public string Quantity { get; set; }

        /// <summary>
        /// Kept out of the JSON so the computed label is not saved with the item.
        /// </summary>
        [JsonIgnore]
        public string GetOwnershipTypeText
        {
            get
            {
                // The result depends on the Description text of each enum member, and an unmatched
                // value gives an empty label.
                if (this.OwnershipType == PersonalItemOwnershipType.INDIVIDUAL.GetDescriptionString())
                {
                    return "Индивидуальная";
                }

                if (this.OwnershipType == PersonalItemOwnershipType.SHARE.GetDescriptionString())
                {
                    return "Долевая";
                }

                if (this.OwnershipType == PersonalItemOwnershipType.JOINT.GetDescriptionString())
                {
                    return "Совместная";
                }

                return string.Empty;
            }
        }

        /// <summary>
        /// Получить строку EinsObjectPurpose для ЕИС
        /// </summary>
        /// <returns></returns>
        public string GetReportString()
        {
            StringBuilder sbRepString = new StringBuilder();
            this.SetStringBuilderAppendableItem(sbRepString, string.Empty, string.Empty, this.Name, string.Empty);
            this.SetStringBuilderAppendableItem(sbRepString, ", ", string.Empty, this.Description, string.Empty);
            // Unlike GetOwnershipTypeText, this switch uses the literal codes "0", "1" and "2",
            // and any other value adds no ownership clause.
            switch (this.OwnershipType)
            {
                case "0":
                    // force makes the clause appear even though its value is empty. If nothing was
                    // written before it, the capitalised form is used, giving "Вид собственности:
                    // индивидуальная.".
                    this.SetStringBuilderAppendableItem(sbRepString, ", вид собственности: индивидуальная.", "Вид собственности: индивидуальная.", string.Empty, string.Empty, true);
                    break;
                case "1":
                    // Example: Name "Car", Description empty and OwnershipAmount "1/2" give "Car,
                    // вид собственности: долевая, размер доли: 1/2". An empty amount still adds
                    // the prefix.
                    this.SetStringBuilderAppendableItem(sbRepString, ", вид собственности: долевая, размер доли: ", "Вид собственности: долевая, размер доли: ", this.OwnershipAmount, string.Empty, true);
                    break;
                case "2":
                    this.SetStringBuilderAppendableItem(sbRepString, ", вид собственности: совместная.", "Вид собственности: совместная.", string.Empty, string.Empty, true);
                    break;
            }

            return sbRepString.ToString();
        }

        /// <summary>
        /// Добавить значение в строку отчета с разделителем
        /// </summary>
        /// <param name="sb">Строка отчета</param>
        /// <param name="separator">Префикс, если строка уже не пустая</param>
        /// <param name="firstPrefix">Префикс, если строка пустая</param>
        /// <param name="value">Значение</param>
        /// <param name="suffix">Окончание</param>
        /// <param name="force">Добавлять даже при пустом значении</param>
        private void SetStringBuilderAppendableItem(StringBuilder sb, string separator, string firstPrefix, string value, string suffix = "", bool force = false)
        {
            // The non-short-circuit | always evaluates both operands. Either condition alone is
            // enough to append.
            if (!string.IsNullOrWhiteSpace(value) | force)
            {
                // The separator is used only when the builder already has text; otherwise
                // firstPrefix is used, so the output never starts with ", ".
                sb.Append(sb.Length > 0 ? separator : firstPrefix);
                sb.Append(value);
                if (!string.IsNullOrEmpty(suffix))
                {
                    sb.Append(suffix);
                }
            }
        }
    }
}
