/*
 * Copies, compares, serializes and formats postal addresses made of four text parts: zip code,
 * province, city and address line. Every method reaches those parts by casting the IAddress
 * argument to IAddressWithoutProvince (zip, city, line) and IAddressWithCustomProvince (province),
 * so the object passed must implement both or the cast throws InvalidCastException. The CopyFromTo
 * overloads form a chain: the notify-address overload copies its own field and calls the
 * default-address one, which calls the one that copies the post, legal and real addresses through
 * the four-field copy. WriteToXml and ReadFromXml use the same element names, so output written
 * under a tag can be read back by passing that tag. The text methods build comma-joined strings,
 * differing only in which parts they include and in what order.
 */
using System;
using System.Text;
using GALRIRIX.Economic.Subjects;
using GALRIRIX.Economic.Import;
using System.Xml;
using System.IO;
using OBVEVO.Common.CS.USettings;

namespace GALRIRIX.Economic.Subjects
{
    public class AddressUtil
    {
        /// <summary>
        /// Plain assignment of all four parts into the existing target object; both arguments must
        /// be non-null.
        /// </summary>
        public static void CopyFromTo(IAddress from, IAddress to)
        {
            ((IAddressWithoutProvince)to).AddressLine = ((IAddressWithoutProvince)from).AddressLine;
            ((IAddressWithoutProvince)to).City = ((IAddressWithoutProvince)from).City;
            ((IAddressWithCustomProvince)to).Province = ((IAddressWithCustomProvince)from).Province;
            ((IAddressWithoutProvince)to).ZipCode = ((IAddressWithoutProvince)from).ZipCode;
        }

        /// <summary>
        /// Uses string ==, which is ordinal and case-sensitive, so null and "" count as different
        /// values here.
        /// </summary>
        public static bool AreEqual(IAddress a1, IAddress a2)
        {
            return (((IAddressWithoutProvince)a1).AddressLine == ((IAddressWithoutProvince)a2).AddressLine
                && ((IAddressWithoutProvince)a1).City == ((IAddressWithoutProvince)a2).City
                && ((IAddressWithCustomProvince)a1).Province == ((IAddressWithCustomProvince)a2).Province
                && ((IAddressWithoutProvince)a1).ZipCode == ((IAddressWithoutProvince)a2).ZipCode);
        }
                
        /// <summary>
        /// Copies the notify address type first, then passes the same objects down the chain so the
        /// default type and all three addresses are copied as well.
        /// </summary>
        public static void CopyFromTo(IFullDefNotifyAddressed from, IFullDefNotifyAddressed to)
        {                        
            to.AddressTypeForNotify = from.AddressTypeForNotify;            
            CopyFromTo((IFullDefAddressed)from, (IFullDefAddressed)to);            
        }
        
        public static void CopyFromTo(IFullDefAddressed from, IFullDefAddressed to)
        {            
            // After the default type, the call below copies the three addresses.
            to.DefaultAddressType = from.DefaultAddressType;            
            CopyFromTo((IFullAddressed)from, (IFullAddressed)to);
        }

        public static void CopyFromTo(IFullAddressed from, IFullAddressed to)
        {
            // Each call writes into the address objects the target already holds rather than
            // replacing them, so all six address properties must be non-null.
            CopyFromTo(from.LegalAddress, to.LegalAddress);
            CopyFromTo(from.Address, to.Address);
            CopyFromTo(from.RealAddress, to.RealAddress);
        }

        /// <summary>
        /// Reads forward, filling the four parts from child elements, until it meets the end tag
        /// named by tag, so the reader should be positioned inside that element. Elements with
        /// other names are passed over, and if the end tag never comes the loop stops when Read
        /// returns false at the end of input.
        /// </summary>
        public static void ReadFromXml(XmlReader reader, IAddress adr, string tag)
        {
            while (reader.Read())
            {
                
                if (reader.NodeType == XmlNodeType.Element)
                {
                    string name = reader.Name;
                    if ("ZipCode" == name)
                    {
                        // A part is set only when the element is not self-closing and its first
                        // child node is Text; an empty element, or CDATA or whitespace as the
                        // first child, leaves the existing value unchanged.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == XmlNodeType.Text)
                        {
                            ((IAddressWithoutProvince)adr).ZipCode = reader.Value;
                        }
                    }
                    else if ("Province" == name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == XmlNodeType.Text)
                        {
                            ((IAddressWithCustomProvince)adr).Province = reader.Value;
                        }
                    }
                    else if ("City" == name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == XmlNodeType.Text)
                        {
                            ((IAddressWithoutProvince)adr).City = reader.Value;
                        }
                    }
                    else if ("AddressLine" == name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == XmlNodeType.Text)
                        {
                            ((IAddressWithoutProvince)adr).AddressLine = reader.Value;
                        }
                    }
                }
                else if (reader.NodeType == XmlNodeType.EndElement)
                {
                    // Stopping here leaves the reader on the matching end element, so the caller
                    // continues right after this address.
                    if (tag == reader.Name)
                        break;
                }
            }
        }

        public static void WriteToXml(XmlWriter writer, IAddress adr, string tag)
        {
            // A null address writes nothing at all.
            if (adr != null)
            {
                bool zipcode = (((IAddressWithoutProvince)adr).ZipCode != null && ((IAddressWithoutProvince)adr).ZipCode != "");
                bool province = (((IAddressWithCustomProvince)adr).Province != null && ((IAddressWithCustomProvince)adr).Province != "");
                bool city = (((IAddressWithoutProvince)adr).City != null && ((IAddressWithoutProvince)adr).City != "");
                bool addressline = (((IAddressWithoutProvince)adr).AddressLine != null && ((IAddressWithoutProvince)adr).AddressLine != "");


                // When all four parts are null or empty no element is written, so no empty tag
                // element appears in the output.
                if (zipcode || province || city || addressline)
                {
                    // Children follow in the fixed order ZipCode, Province, City, AddressLine, and
                    // each is written only when it is non-empty.
                    writer.WriteStartElement(tag);

                    if (zipcode)
                    {
                        writer.WriteElementString("ZipCode", ((IAddressWithoutProvince)adr).ZipCode);
                    }
                    if (province)
                    {
                        writer.WriteElementString("Province", ((IAddressWithCustomProvince)adr).Province);
                    }
                    if (city)
                    {
                        writer.WriteElementString("City", ((IAddressWithoutProvince)adr).City);
                    }
                    if (addressline)
                    {
                        writer.WriteElementString("AddressLine", ((IAddressWithoutProvince)adr).AddressLine);
                    }
                    writer.WriteEndElement();
                }
            }
        }

        /// <summary>
        /// Always writes two columns, each followed by the splitter: the zip code, then province,
        /// city and address line joined by ", ". A null address writes just the two splitters, so
        /// the column count stays the same.
        /// </summary>
        public static void WriteToCsv(TextWriter writer, IAddress a, string csv_splitter)
        {
            if (a == null)
            {
                writer.Write(csv_splitter);
                writer.Write(csv_splitter);
            }
            else
            {
                writer.Write(((IAddressWithoutProvince)a).ZipCode);
                writer.Write(csv_splitter);
                // Trim strips commas and spaces only at both ends: province "", city "C", line "L"
                // gives ", C, L" and then "C, L", but province "P", city "", line "L" keeps the
                // middle gap as "P, , L".
                writer.Write(String.Format("{0}, {1}, {2}", ((IAddressWithCustomProvince)a).Province, ((IAddressWithoutProvince)a).City, ((IAddressWithoutProvince)a).AddressLine).Trim(new char[] { ',', ' ' }));
                writer.Write(csv_splitter);
            }
        }

        //Установление Обратного порядка отображения компонентов адреса
        static void RevertStringBuilder(IAddress address, System.Text.StringBuilder stb)
        {
            // Appends city and then address line after whatever the builder already holds, adding
            // ", " only when the builder is non-empty; a part equal to "" is skipped.
            string city = ((IAddressWithoutProvince)address).City;
            if (city != "")
            {
                if (stb.Length != 0)
                {
                    stb.Append(", ");
                }
                stb.Append(city);
            }
            
            string addline = ((IAddressWithoutProvince)address).AddressLine;
            if (addline != "")
            {
                if (stb.Length != 0)
                {
                    stb.Append(", ");
                }
                stb.Append(addline);
            }
        }

        static void RevertStringBuilderModif(IAddress address, System.Text.StringBuilder stb)
        {            
            // Same as RevertStringBuilder but with the address line first and the city after it.
            string addline = ((IAddressWithoutProvince)address).AddressLine;
            if (addline != "")
            {
                if (stb.Length != 0)
                {
                    stb.Append(", ");
                }
                stb.Append(addline);
            }
            
            string city = ((IAddressWithoutProvince)address).City;
            if (city != "")
            {
                if (stb.Length != 0)
                {
                    stb.Append(", ");
                }
                stb.Append(city);
            }
        }

        /// <summary>
        /// Order is province, city, address line, with no zip code: province "P", city "", line "L"
        /// gives "P, L".
        /// </summary>
        public static string AddressText(IAddress address)
        {
            System.Text.StringBuilder addressTextBuilder = new System.Text.StringBuilder();

            string province = ((IAddressWithCustomProvince)address).Province;
            if (province != "")
            {
                addressTextBuilder.Append(province);
            }

            RevertStringBuilder(address, addressTextBuilder);
            return addressTextBuilder.ToString();
        }

        /// <summary>
        /// Order is zip, province, city, line: zip "123", province "", city "C", line "L" gives
        /// "123, C, L".
        /// </summary>
        public static string AddressTextWithZipCode(IAddress address)
        {
            System.Text.StringBuilder addressTextBuilder = new System.Text.StringBuilder();
            
            string index = ((IAddressWithoutProvince)address).ZipCode;
            if (index != "")
            {
                addressTextBuilder.Append(index);
            }

            string province = ((IAddressWithCustomProvince)address).Province;
            if (province != "")
            {
                if (addressTextBuilder.Length != 0)
                {
                    addressTextBuilder.Append(", ");
                }

                addressTextBuilder.Append(province);
            }

            RevertStringBuilder(address, addressTextBuilder);
            return addressTextBuilder.ToString();
        }

        /// <summary>
        /// Order is city, line, province, zip. Because it uses RevertStringBuilder, the city still
        /// comes before the line, so this is not an exact reversal of AddressTextWithZipCode.
        /// </summary>
        public static string AddressTextWithZipCodeRevert(IAddress address)
        {
            System.Text.StringBuilder addressTextBuilder = new System.Text.StringBuilder();
            RevertStringBuilder(address, addressTextBuilder);

            string province = ((IAddressWithCustomProvince)address).Province;
            if (province != "")
            {
                if (addressTextBuilder.Length != 0)
                {
                    addressTextBuilder.Append(", ");
                }

                addressTextBuilder.Append(province);
            }

            string index = ((IAddressWithoutProvince)address).ZipCode;
            if (index != "")
            {
                if (addressTextBuilder.Length != 0)
                {
                    addressTextBuilder.Append(", ");
                }
                addressTextBuilder.Append(index);
            }
            
            return addressTextBuilder.ToString();
        }

        /// <summary>
        /// Order is line, city, province, with no zip code, using RevertStringBuilderModif for the
        /// first two parts.
        /// </summary>
        public static string AddressTextRevert(IAddress address)
        {
            System.Text.StringBuilder addressTextBuilder = new System.Text.StringBuilder();
            RevertStringBuilderModif(address, addressTextBuilder);

            string province = ((IAddressWithCustomProvince)address).Province;
            if (province != "")
            {
                if (addressTextBuilder.Length != 0)
                {
                    addressTextBuilder.Append(", ");
                }

                addressTextBuilder.Append(province);
            }
            
            return addressTextBuilder.ToString();
        }
    }
}
