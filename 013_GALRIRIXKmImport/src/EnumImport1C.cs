/*
 * Reads a metadata enumeration named by EnumIdentifier and copies each of its values into a new
 * IEnumItem array. One MetadataItemEnum wrapper is re-pointed at each index in turn, and its
 * Description, Identifier and Present are copied into a fresh EnumItem. An enum with Count 0
 * yields an empty array.
 */
using System;
using System.Linq;
using GALRIRIX.Interop;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;

namespace GALRIRIX.KmImport
{
    public class EnumImport1C
    {
        public static IEnumItem[] ImportEnum(string EnumIdentifier, IServer1C Server1C)
        {
            IMetadata Metadata = Server1C.CreateMetadata();
            MetadataEnum Enum = new MetadataEnum(Server1C);
            MetadataItemEnum EnumItem = new MetadataItemEnum(Server1C);

            Enum.Update(Metadata.GetMetadataEnum(EnumIdentifier));
            // Item indexes are one-based: for Count = 4, items 1 to 4 fill indexes 0 to 3.
            int Count = (int)Enum.Count();

            IEnumItem[] EnumArr = new IEnumItem[Count];

            for (int i = 1; i <= Count; i++)
            {
                EnumItem.Update(Enum.ItemList(i));

                // A new EnumItem is needed for each index, because the EnumItem wrapper is reused
                // and is overwritten on the next pass.
                Import1C.EnumItem NewItem = new Import1C.EnumItem();
                NewItem.Description = EnumItem.Description();
                NewItem.Identifier = EnumItem.Identifier();
                NewItem.Present = EnumItem.Present();
                EnumArr[i - 1] = NewItem;
            }

            return EnumArr;
        }
    }
}
