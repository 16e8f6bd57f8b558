using System.Reflection;
using System.Windows.Forms;

namespace App.Bridge
{
    /// <summary>
    /// Fills a combo box with the values of every public string field of a type, using reflection.
    /// </summary>
    internal static class ConstantComboFiller
    {
        public static void FillFromStaticStrings(System.Type type, ComboBox comboBox)
        {
            System.Type stringType = typeof(string);
            // GetMembers returns public members only, and their order is not guaranteed, so the
            // combo order may not match the declaration order.
            System.Reflection.MemberInfo[] members = type.GetMembers();
            foreach (System.Reflection.MemberInfo member in members)
            {
                System.Reflection.FieldInfo field = member as System.Reflection.FieldInfo;
                if (null != field && stringType == field.FieldType)
                {
                    // GetValue(null) works only for static fields; a public instance string field
                    // would throw here.
                    comboBox.Items.Add(field.GetValue(null));
                }
            }
        }
    }
}
