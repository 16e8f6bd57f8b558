/*
 * Reads the values of a 1C enumeration from metadata by identifier and returns them as EnumItem
 * objects, in 1C order, with description, identifier and presentation.
 */
using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.KmImport
{
    public class EnumImport1C
    {
        #region Methods 

        /// <summary>
        /// Импорт перечисления
        /// </summary>
        public static IEnumItem[] ImportEnum(string EnumIdentifier, IServer1C Server1C) {


            IMetadata metadata = Server1C.CreateMetadata();
            MetadataEnum menum = new MetadataEnum(Server1C);

            menum.Update(metadata.GetMetadataEnum(EnumIdentifier));

            // A count of zero yields an empty array and no loop passes.
            int item_count = (int)menum.Count();

            // 1C numbers the values from 1 to Count.
            IEnumItem[] enumItems = new IEnumItem[item_count];

            // One wrapper is reused, re-pointed at each value with Update.
            MetadataItemEnum menumitem = new MetadataItemEnum(Server1C);

            for (int i = 1; i <= item_count; i++)
            {

                menumitem.Update(menum.ItemList(i));

                EnumItem item = new EnumItem();
                item.Description = menumitem.Description();
                item.Identifier = menumitem.Identifier();
                item.Present = menumitem.Present();

                // Shifts 1C's 1-based index to the array's 0-based slot: value 1 goes to
                // enumItems[0].
                enumItems[i - 1] = item;

            }

            return enumItems;

        } // ImportEnum

        #endregion Methods
    }
}
