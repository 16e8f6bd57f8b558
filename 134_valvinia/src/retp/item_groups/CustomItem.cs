/*
 * Extends a personal property sale with string ownership amount and quantity fields, and turns the
 * stored ownership type code into a Russian display label. The label getter compares the code with
 * each enum member's Description text, which GetDescriptionString reads by reflection.
 */
using System.ComponentModel;
using System.Reflection;
using System.Xml.Serialization;

namespace valvinia.retp.item_groups
{
    public class CustomItem : PersonalPropertySale
    {
        public string ownership_amount { get; set; }
        public string quantity { get; set; }

        public string GetOwnershipTypeText
        {
            get
            {
                // Plain string equality is used, so a code such as "00" or " 0" matches nothing
                // and gives an empty label.
                if (ownership_type == GetDescriptionString(PersonalItemOwnershipType.INDIVIDUAL))
                {
                    return "Индивидуальная";
                }
                else if (ownership_type == GetDescriptionString(PersonalItemOwnershipType.SHARE))
                {
                    return "Долевая";
                }
                else if (ownership_type == GetDescriptionString(PersonalItemOwnershipType.JOINT))
                {
                    return "Совместная";
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        public enum PersonalItemOwnershipType
        {
            /// <summary>
            /// EMPTY has no branch in the getter, so "-1" also yields an empty string.
            /// </summary>
            [Description("-1")] EMPTY = -1,
            [Description("0")] INDIVIDUAL = 0,
            [Description("1")] SHARE = 1,
            [Description("2")] JOINT = 2
        }

        public static string GetDescriptionString(PersonalItemOwnershipType val)
        {
            // Looks up the enum field named by the value and takes its first Description, so SHARE
            // gives "1".
            var attributes = (DescriptionAttribute[])val.GetType().GetField(val.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : string.Empty;
        }
    }
}
