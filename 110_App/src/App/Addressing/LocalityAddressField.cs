/*
 * Writes one text value as the Title of every item that OptionsForm.BuildOptionList returns for
 * the target, under the registry key 'a'.
 */
using App.Import2;
using App.Resources;

namespace App.Addressing
{
    public class LocalityAddressField : global::App.Import2.ITextDocument
    {
        /// <summary>[Примитивная нода] Адрес в населённом пункте</summary>
        public const string LocalityAddressLabel = "Адрес в населённом пункте";

        #region Параметры, формируемые инструентом

        public char GetProcessedCount()
        {
            return 'a';
        }


        public string Finish()
        {
            return (StringTable.BYf());
        }
        public void SetValue(string value)
        {
        }
        public string ReadLastSequence()
        {
            return (StringTable.BxL());
        }

        public void Apply(string res, global::App.Import2.ITypeProvider target)
        {
            // This cast runs before the text check, so the target must be a y even when the text
            // would be skipped; otherwise it throws InvalidCastException.
            global::App.Forms3.y ssp = (global::App.Forms3.y)target;
            if (res != StringTable.ao())
            {
                // The list is built once per Apply call, and each item must implement INameFields
                // for the Title write.
                foreach (var hh in global::App.Lists.OptionsForm.BuildOptionList(ssp))
                {
                    ((global::App.Grid.INameFields)hh).Title(res);
                }
            }
        }
        #endregion

        public static LocalityAddressField Instance = new LocalityAddressField();
    }
}
