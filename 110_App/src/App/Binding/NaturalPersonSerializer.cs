/*
 * Reads, writes, copies and formats natural-person records. This is the counterpart of
 * LegalPersonSerializer that PartyDispatcher uses when a party's type is not assignable to
 * ILegalPerson. Copying runs PartyDispatcher.CopyParty and then CopyPersonFields, which copies
 * each optional part only when both objects implement its interface. ReadNaturalPerson dispatches
 * XML elements by name until the closing natural-person element, and WriteNaturalPerson produces
 * that element through WriteNaturalPersonFields. The formatting methods build display text from
 * the Fax, Email and Phone values.
 */
using System;
using System.Linq;
using System.Xml;
using System.Text;

using App.Adapters2;
using App.Controls;
using App.Forms3;
using App.Import2;
using App.Resources;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными персоны</summary>
    public class NaturalPersonSerializer
    {
        /// <summary>
        /// Public kind identifier for natural persons, the counterpart of
        /// LegalPersonSerializer.LegalPersonKind.
        /// </summary>
        public const string NaturalPersonKind = "NaturalPerson";

        public static string FormatPerson(IContactDetails pPerson)
        {
            // The format from StringTable.CachedString710 receives Fax, Email and Phone as
            // arguments 0, 1 and 2, in that order.
            return string.Format(StringTable.CachedString710(), pPerson.Fax(), pPerson.Email(), pPerson.Phone());
        }

        public static string FormatNaturalPerson(INaturalPerson pPerson)
        {
            // PartyDispatcher.FormatParty returns this text as is, and FormatPartyTrimmed trims it
            // for sorting. The cast throws InvalidCastException if the person lacks
            // IContactDetails.
            return FormatPerson((IContactDetails)pPerson);
        }

        public static string BuildPersonText(INaturalPerson pPerson)
        {
            // Writes Fax in full, then NameSeparator, then the first character of Email and of
            // Phone, each followed by InitialSuffix. For example, Fax "Ab", Email "Cd" and Phone
            // "Ef" give "Ab" + separator + "C" + suffix + "E" + suffix. A null or empty part is
            // left out but its separator or suffix is still appended, so the punctuation is the
            // same for every input.
            StringBuilder strBld = new StringBuilder();
            if (pPerson.Fax() != null)
                strBld.Append(pPerson.Fax());

            strBld.Append(StringTable.NameSeparator());

            if (pPerson.Email() != null && pPerson.Email().Length > 0)
                strBld.Append(pPerson.Email()[0]);

            strBld.Append(StringTable.InitialSuffix());

            if (pPerson.Phone() != null && pPerson.Phone().Length > 0)
                strBld.Append(pPerson.Phone()[0]);

            strBld.Append(StringTable.InitialSuffix());

            return strBld.ToString();
        }

        /// <summary>Копирует атрибуты (поля) одной персоны в другую персону.</summary>
        /// <param name="pSrc">Исходная персона, из которой надо скопировать данные</param>
        /// <param name="pDest">Персона, в которую надо скопировать данные</param>
        public static void CopyNaturalPerson(INaturalPerson pSrc, INaturalPerson pDest)
        {
            // CopyParty handles data shared by all parties and CopyPersonFields adds the
            // person-specific fields. PartyDispatcher.CopyPartyDetails makes the same calls when
            // both types are natural persons.
            PartyDispatcher.CopyParty(pSrc, pDest);

            CopyPersonFields((IContactDetails)pSrc, (IContactDetails)pDest);
        }

        /// <summary>Копирует атрибуты (поля) одной персоны в другую персону.</summary>
        /// <param name="pSrc">Исходная персона, из которой надо скопировать данные</param>
        /// <param name="pDest">Персона, в которую надо скопировать данные</param>
        public static void CopyPersonFields(IContactDetails pSrc, IContactDetails pDest)
        {
            // As in LegalPersonSerializer.CopyLegalFields, each block casts both sides with as and
            // runs only if both casts succeed. ListCopier replaces the destination list's contents
            // with the source items in order.
            IListProvider pszSrc1, pszDest1;
            pszSrc1 = pSrc as IListProvider;
            pszDest1 = pDest as IListProvider;
            if ((pszSrc1 != null) && (pszDest1 != null)) { ListCopier.CopyList(pszSrc1, pszDest1); }

            IFlagHolder2 pSrc_1, pDest_1;
            pSrc_1 = pSrc as IFlagHolder2;
            pDest_1 = pDest as IFlagHolder2;
            // IsFlagged serves as both getter, with no argument, and setter, with one argument.
            if ((pDest_1 != null) && (pSrc_1 != null)) { pDest_1.IsFlagged(pSrc_1.IsFlagged()); }
            IPersonDetails pSrcDetails, pDestDetails;
            pSrcDetails = pSrc as IPersonDetails;
            pDestDetails = pDest as IPersonDetails;
            if ((pSrcDetails != null) && (pDestDetails != null))
            {
                // Only the two alias names are copied here. GetAlias goes to SetContact and
                // GetEntityName goes to SetAlias, the pairing NameCopier uses; the alias's email,
                // fax and phone stay as they were. Both Alias() calls must return objects.
                pDestDetails.Alias().SetContact(pSrcDetails.Alias().GetAlias());
                pDestDetails.Alias().SetAlias(pSrcDetails.Alias().GetEntityName());
            }

            // The three contact fields are copied for every pair, null values included.
            pDest.Email(pSrc.Email());
            pDest.Fax(pSrc.Fax());
            pDest.Phone(pSrc.Phone());

            IMeetingInfo pSrc_2, pDest_2;
            pSrc_2 = pSrc as IMeetingInfo;
            pDest_2 = pDest as IMeetingInfo;

            if ((pDest_2 != null) && (pSrc_2 != null))
            {
                // Deadline and caption are copied only when both objects implement IMeetingInfo.
                pDest_2.Deadline(pSrc_2.Deadline());
                pDest_2.Caption(pSrc_2.Caption());
            }

            ILabeledValue pSrc_3, pDest_3;
            pSrc_3 = pSrc as ILabeledValue;
            pDest_3 = pDest as ILabeledValue;
            if ((pDest_3 != null) && (pSrc_3 != null))
            {
                pDest_3.SetLabel(pSrc_3.GetLabel());
                pDest_3.Comment(pSrc_3.Comment());
            }

            IProfileSource pSrc_4, pDest_4;
            pSrc_4 = pSrc as IProfileSource;
            pDest_4 = pDest as IProfileSource;

            IPersonRecord pszSrc_4, pszDest_4;
            if ((pDest_4 != null) && (pSrc_4 != null))
            {
                pszSrc_4 = pSrc_4.Profile();
                pszDest_4 = pDest_4.Profile();
                // Both profiles must exist. ContactCopier then copies surname, given name, birth
                // date and middle name into the destination's existing profile object rather than
                // replacing it.
                if ((pszSrc_4 != null) && (pszDest_4 != null)) { ContactCopier.CopyContact(pszSrc_4, pszDest_4); }
            }

            ITextFields pSrc_5, pDest_5;
            pSrc_5 = pSrc as ITextFields;
            pDest_5 = pDest as ITextFields;
            if ((pDest_5 != null) && (pSrc_5 != null))
            {
                // Only Header is copied from ITextFields here, whereas LegalPersonSerializer
                // copies the full text set through DetailCopier.
                pDest_5.Header(pSrc_5.Header());
            }
        }

        ///<summary>Загружает объект типа INaturalPerson из XmlReader</summary>
        /// <param name="pReader">XmlReader, из которого надо загрузить объект</param>
        /// <param name="pObject">Объект, который необходимо загрузить из XmlReader</param>
        public static void ReadNaturalPerson(System.Xml.XmlReader pReader, INaturalPerson pObject)
        {
            IAddressed pIndividual;
            // This is null when the object does not expose three addresses, and it decides which
            // address object the address elements fill.
            pIndividual = pObject as IAddressed;

            // The loop has the same shape as ReadLegalPerson. Each element is dispatched by name,
            // its value is taken from the next node when that node is text, and the loop ends at
            // the closing natural-person element.
            while (pReader.Read())
            {
                if (pReader.NodeType == XmlNodeType.Element)
                {
                    if (StringTable.NameElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((INameHolder)pObject).Name4(pReader.Value);
                        }
                    }
                    else if (StringTable.EmailElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IContactDetails)pObject).Email(pReader.Value);
                        }
                    }
                    else if (StringTable.PhoneElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IContactDetails)pObject).Phone(pReader.Value);
                        }
                    }
                    else if (StringTable.FaxElement() == pReader.Name)
                    {
                        // IsEmptyElement is checked first so that a self-closing fax element does
                        // not make Read step onto the following node.
                        if (!pReader.IsEmptyElement && pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IContactDetails)pObject).Fax(pReader.Value);
                        }
                    }
                    else if (StringTable.AddressElement() == pReader.Name)
                    {
                        // An IAddressed object gets the element in MainAddress, and any other
                        // object gets it in GetSection. ReadXmlFields consumes the children up to
                        // the element's own closing tag.
                        PartyHelper.ReadXmlFields(pReader, pIndividual == null ? pObject.GetSection() : pIndividual.MainAddress(), StringTable.AddressElement());
                    }
                    else if (pIndividual != null && StringTable.PostalAddressElement() == pReader.Name)
                    {
                        PartyHelper.ReadXmlFields(pReader, pIndividual.PostalAddress(), StringTable.PostalAddressElement());
                    }
                    else if (pIndividual != null && StringTable.ActualAddressElement() == pReader.Name)
                    {
                        PartyHelper.ReadXmlFields(pReader, pIndividual.ActualAddress(), StringTable.ActualAddressElement());
                    }
                    else if (StringTable.ReferenceElement() == pReader.Name)
                    {
                        if (pReader.Read() && (pReader.NodeType == XmlNodeType.Text))
                        {
                            pObject.SetReference(pReader.Value);
                        }
                    }
                    else if (StringTable.CaptionElement() == pReader.Name)
                    {
                        // The IPersonDetails casts in this and the later branches throw
                        // InvalidCastException when the object lacks that interface.
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Caption(pReader.Value);
                        }
                    }
                    else if (StringTable.DeadlineElement() == pReader.Name)
                    {
                        DateTime dtDeadline;
                        // TryParse uses the current culture, and text it cannot parse leaves the
                        // deadline unchanged instead of throwing. The writer formats the value
                        // with DateTime.ToString(), which also depends on culture, so a file reads
                        // back as written only under a compatible date format.
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text && DateTime.TryParse(pReader.Value, out dtDeadline))
                        {
                            ((IPersonDetails)pObject).Deadline(dtDeadline);
                        }
                    }
                    else if (StringTable.HeaderElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Header(pReader.Value);
                        }
                    }
                    else if (StringTable.ProfileSurnameElement() == pReader.Name)
                    {
                        // Profile() must already return an object. Each profile element sets one
                        // field on it and does not create a profile.
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Profile().Surname(pReader.Value);
                        }
                    }
                    else if (StringTable.ProfileGivenNameElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Profile().GivenName(pReader.Value);
                        }
                    }
                    else if (StringTable.ProfileMiddleNameElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Profile().MiddleName(pReader.Value);
                        }
                    }
                    else if (StringTable.ProfileBirthDateElement() == pReader.Name)
                    {
                        DateTime dtBirth;
                        // Same parsing rule as the deadline: the current culture applies, and
                        // unparsable text leaves the birth date as it was.
                        if (pReader.Read() && pReader.NodeType == XmlNodeType.Text && DateTime.TryParse(pReader.Value, out dtBirth))
                        {
                            ((IPersonDetails)pObject).Profile().BirthDate(dtBirth);
                        }
                    }
                    else if (StringTable.LabelElement() == pReader.Name)
                    {
                        // The label is set through ILabeledValue after the IPersonDetails cast;
                        // the writer reads it back with GetLabel.
                        if (pReader.Read() && (pReader.NodeType == XmlNodeType.Text))
                        {
                            ((ILabeledValue)(IPersonDetails)pObject).SetLabel(pReader.Value);
                        }
                    }
                    else if (StringTable.CommentElement() == pReader.Name)
                    {
                        if (pReader.Read() && (pReader.NodeType == XmlNodeType.Text))
                        {
                            ((IPersonDetails)pObject).Comment(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactElement() == pReader.Name)
                    {
                        // The contact element feeds SetContact, matching the writer, which fills
                        // this element from GetAlias.
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IPersonDetails)pObject).Alias().SetContact(pReader.Value);
                        }
                    }
                    else if (StringTable.MarkerElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IMarkable)pObject).Marker(pReader.Value);
                        }
                    }
                }
                else if (pReader.NodeType == XmlNodeType.EndElement)
                {
                    // Ends only at the closing natural-person tag and leaves the reader on it for
                    // the caller.
                    if (StringTable.NaturalPersonElement() == pReader.Name)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>Записывает объект типа INaturalPerson в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteNaturalPerson(System.Xml.XmlWriter pWriter, INaturalPerson pObject)
        {
            // Wraps the fields in one natural-person element; its closing tag is the stop marker
            // for ReadNaturalPerson.
            pWriter.WriteStartElement(StringTable.NaturalPersonElement());

            WriteNaturalPersonFields(pWriter, pObject);

            pWriter.WriteEndElement();
        }



        /// <summary>Записывает поля объекта типа INaturalPerson в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteNaturalPersonFields(System.Xml.XmlWriter pWriter, INaturalPerson pObject)
        {
            // The write order is fax, phone, email, party elements, marker, then the details
            // block. The reader accepts these elements in any order.
            pWriter.WriteElementString(StringTable.FaxElement(), pObject.Fax());
            pWriter.WriteElementString(StringTable.PhoneElement(), pObject.Phone());
            pWriter.WriteElementString(StringTable.EmailElement(), pObject.Email());

            IReportable2 pPerson;
            pPerson = pObject;

            if (pPerson != null)
            {
                PartyDispatcher.WritePartyElements(pWriter, pPerson);
            }

            if (pObject is IMarkable)
            {
                // Written from Description; the reader restores it through Marker.
                pWriter.WriteElementString(StringTable.MarkerElement(), ((IMarkable)pObject).Description());
            }

            IPersonDetails pDetails;
            pDetails = pObject as IPersonDetails;

            if (pDetails != null)
            {
                // The caption is taken through an IMeetingInfo cast. The deadline is written with
                // ToString(), which the reader parses with TryParse.
                pWriter.WriteElementString(StringTable.CaptionElement(), ((IMeetingInfo)pDetails).Caption());
                pWriter.WriteElementString(StringTable.DeadlineElement(), pDetails.Deadline().ToString());
                pWriter.WriteElementString(StringTable.HeaderElement(), pDetails.Header());
                // The profile elements are skipped when there is no profile, so a file written
                // this way never triggers the reader's profile branches.
                if (pDetails.Profile() != null)
                {
                    pWriter.WriteElementString(StringTable.ProfileSurnameElement(), pDetails.Profile().Surname());
                    pWriter.WriteElementString(StringTable.ProfileGivenNameElement(), pDetails.Profile().GivenName());
                    pWriter.WriteElementString(StringTable.ProfileMiddleNameElement(), pDetails.Profile().MiddleName());
                    pWriter.WriteElementString(StringTable.ProfileBirthDateElement(), pDetails.Profile().BirthDate().ToString());
                }
                pWriter.WriteElementString(StringTable.LabelElement(), pDetails.GetLabel());
                pWriter.WriteElementString(StringTable.CommentElement(), pDetails.Comment());
                // Only GetAlias is written, under the contact element, and the reader passes it to
                // SetContact.
                pWriter.WriteElementString(StringTable.ContactElement(), pDetails.Alias().GetAlias());
            }
        }
    }
}
