/*
 * Reads, writes, copies and names legal-person records. Copying runs PartyDispatcher.CopyParty for
 * the data every party shares and then CopyLegalFields, which copies each optional part only when
 * source and destination both implement the interface that carries it. ReadLegalPerson walks an
 * XmlReader element by element, hands address elements to PartyHelper.ReadXmlFields and stops at
 * the closing legal-person element. WriteLegalPerson emits that element with the fields from
 * WriteLegalPersonFields, and PartyDispatcher.WriteParty picks this writer when the party's type
 * is assignable to ILegalPerson. The accountant elements always target the organization's first
 * child record, which the reader creates when needed.
 */
using System.Xml;

using AddressSheets;
using App.Access;
using App.Adapters2;
using App.Controls;
using App.Formats;
using App.Forms3;
using App.Import2;
using App.Resources;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными юр. лица</summary>
    public class LegalPersonSerializer
    {
        /// <summary>
        /// Public kind identifier for legal persons, the counterpart of
        /// NaturalPersonSerializer.NaturalPersonKind.
        /// </summary>
        public const string LegalPersonKind = "LegalPerson";

        /// <summary>Возвращает наименование юр. лица</summary>
        /// <param name="pPerson">Юридическое лицо, наименование которого необходимо получить</param>
        public static string FormatLegalPersonName(ILegalPerson pPerson)
        {
            // City wins whenever it has text and Street is the fallback. With City "A" and Street
            // "B" the result is "A"; with City null or "" it is "B", which may itself be null or
            // empty. PartyDispatcher.FormatPartyTrimmed uses this name for legal persons.
            if (!(string.IsNullOrEmpty(pPerson.City())))
                return pPerson.City();
            else
                return pPerson.Street();
        }

        /// <summary>Возвращает наименование юр. лица</summary>
        /// <param name="pPerson">Юридическое лицо, наименование которого необходимо получить</param>
        public static string FormatLegalDisplayName(ILegalPerson pPerson)
        {
            // Uses the same two fields as FormatLegalPersonName with the priority reversed. Street
            // "B" beats City "A", and City is returned only when Street is null or empty.
            // PartyDispatcher.FormatParty uses this one.
            if (!(string.IsNullOrEmpty(pPerson.Street())))
                return pPerson.Street();
            else
                return pPerson.City();
        }

        /// <summary>Копирует атрибуты (поля) одного юр. лица в другое юр. лицо</summary>
        /// <param name="pSrc">Исходное юридическое лицо, из которого надо скопировать данные</param>
        /// <param name="pDest">Юридическое лицо, в которое надо скопировать данные</param>
        public static void CopyLegalPerson(ILegalPerson pSrc, ILegalPerson pDest)
        {
            // Party-level data such as addresses, name, reference, marker and flags is copied
            // first, then the legal-person fields are copied on top.
            // PartyDispatcher.CopyPartyDetails makes the same two calls when both parties are
            // legal persons.
            PartyDispatcher.CopyParty(pSrc, pDest);

            // Both casts throw InvalidCastException if an ILegalPerson instance does not also
            // implement IAddressBook.
            CopyLegalFields((IAddressBook)pSrc, (IAddressBook)pDest);
        }

        /// <summary>Копирует атрибуты (поля) одного юр. лица в другое юр. лицо</summary>
        /// <param name="pSrc">Исходное юридическое лицо, из которого надо скопировать данные</param>
        /// <param name="pDest">Юридическое лицо, в которое надо скопировать данные</param>
        public static void CopyLegalFields(IAddressBook pSrc, IAddressBook pDest)
        {
            // Each optional block below follows one rule. Both sides are cast with as, and the
            // block runs only if both casts succeed, so a mismatch skips that block without error.
            // ListCopier clears the destination list and then adds every source item in order.
            IListProvider pszSrc_1, pszDest_1;
            pszSrc_1 = pSrc as IListProvider;
            pszDest_1 = pDest as IListProvider;
            if ((pszSrc_1 != null) && (pszDest_1 != null)) { ListCopier.CopyList(pszSrc_1, pszDest_1); }

            // The address-book fields are copied for every pair, null values included.
            pDest.Street(pSrc.Street());
            pDest.City(pSrc.City());
            pDest.Postcode(pSrc.Postcode());

            // Title and description are copied directly. DetailCopier then copies Header, Footer,
            // Subtitle, Remarks and Notes; that call takes ITextFields, so an IContactRecord
            // converts to it.
            IContactRecord pszSrc_2, pszDest_2;
            pszSrc_2 = pSrc as IContactRecord;
            pszDest_2 = pDest as IContactRecord;
            if ((pszSrc_2 != null) && (pszDest_2 != null))
            {
                pszDest_2.SetTitle(pszSrc_2.GetTitle());
                pszDest_2.SetDescription(pszSrc_2.GetDescription());
                DetailCopier.CopyDetail(pszSrc_2, pszDest_2);
            }

            // Both alias objects must already exist, because NameCopier writes into the
            // destination's alias rather than replacing it. NameCopier copies email, fax and
            // phone, passes the source's GetEntityName to SetAlias and passes GetAlias to
            // SetContact.
            IAliasSource pSrc_3, pDest_3;
            pSrc_3 = pSrc as IAliasSource;
            pDest_3 = pDest as IAliasSource;

            if (pSrc_3 != null && pDest_3 != null && (pSrc_3).Alias() != null && (pDest_3).Alias() != null)
            {
                NameCopier.CopyName(pSrc_3.Alias(), pDest_3.Alias());
            }

            // ItemListCopier clears the destination's children and rebuilds them as new ParentLink
            // entries bound to pDest. ItemCopier fills each entry with the matching source child's
            // Sheet, Title and Caption.
            ISettingsNode pSrc_5, pDest_5;
            pSrc_5 = pSrc as ISettingsNode;
            pDest_5 = pDest as ISettingsNode;
            if ((pDest_5 != null) && (pSrc_5 != null))
            {
                ItemListCopier.CopyItemList(pSrc_5, pDest_5);
            }
        }

        /// <summary>Загружает объект типа ILegalPerson из XmlReader</summary>
        /// <param name="pReader">XmlReader, из которого надо загрузить объект</param>
        /// <param name="pObject">Объект, который необходимо загрузить из XmlReader</param>
        public static void ReadLegalPerson(System.Xml.XmlReader pReader, ILegalPerson pObject)
        {
            // This is null when the object keeps a single section instead of main, postal and
            // actual addresses. The address branches below switch on it.
            IAddressed pIndividual;
            pIndividual = pObject as IAddressed;

            // Each pass advances one node, and elements are dispatched by name. A value is taken
            // by reading one more node, so it is stored only when that node is text. An element
            // with no text yields its end element instead, and the field keeps its old value.
            while (pReader.Read())
            {
                if (pReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // This test stands apart from the else-if chain that follows. After a postcode
                    // value is taken, the chain is still evaluated against the reader's current
                    // node.
                    if (StringTable.PostcodeElement() == pReader.Name)
                    {
                        if (pReader.Read() && (pReader.NodeType == System.Xml.XmlNodeType.Text))
                        {
                            pObject.Postcode(pReader.Value);
                        }
                    }

                    // The name goes through INameHolder.Name4, and the cast throws
                    // InvalidCastException if the object lacks that interface. The writer emits
                    // this element from Name3 in PartyDispatcher.WritePartyElements.
                    if (StringTable.NameElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((INameHolder)pObject).Name4(pReader.Value);
                        }
                    }
                    else if (StringTable.StreetElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAddressBook)pObject).Street(pReader.Value);
                        }
                    }
                    else if (StringTable.CityElement() == pReader.Name)
                    {
                        if (pReader.Read() && (pReader.NodeType == System.Xml.XmlNodeType.Text))
                        {
                            pObject.City(pReader.Value);
                        }
                    }
                    else if (StringTable.AddressElement() == pReader.Name)
                    {
                        // For an IAddressed object the address element fills MainAddress.
                        // Otherwise it fills the single section from IPayloadSource.GetSection.
                        // ReadXmlFields consumes the element's children up to its own closing tag,
                        // so code, content, category and title never reach this chain.
                        PartyHelper.ReadXmlFields(pReader, pIndividual == null ? ((IPayloadSource)pObject).GetSection() : pIndividual.MainAddress(), StringTable.AddressElement());
                    }
                    else if (pIndividual != null && StringTable.PostalAddressElement() == pReader.Name)
                    {
                        // The postal and actual address elements are recognised only for
                        // IAddressed objects; for any other object they fall through the chain.
                        PartyHelper.ReadXmlFields(pReader, pIndividual.PostalAddress(), StringTable.PostalAddressElement());
                    }
                    else if (pIndividual != null && StringTable.ActualAddressElement() == pReader.Name)
                    {
                        PartyHelper.ReadXmlFields(pReader, pIndividual.ActualAddress(), StringTable.ActualAddressElement());
                    }
                    else if (StringTable.ReferenceElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            // The reference text is stored as read, and WritePartyElements writes
                            // it back from GetReference.
                            pObject.SetReference(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactFaxElement() == pReader.Name)
                    {
                        // IsEmptyElement is tested first so that a self-closing fax element does
                        // not make Read step onto the node that follows it.
                        if (!pReader.IsEmptyElement && pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Alias().Fax(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactEmailElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Alias().Email(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactPhoneElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Alias().Phone(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactAliasElement() == pReader.Name)
                    {
                        // This pairs with the writer, which puts GetEntityName under the
                        // contact-alias element and GetAlias under the contact element. SetAlias
                        // here and SetContact below restore those values on a round trip, the same
                        // pairing NameCopier uses.
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Alias().SetAlias(pReader.Value);
                        }
                    }
                    else if (StringTable.ContactElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Alias().SetContact(pReader.Value);
                        }
                    }
                    else if (StringTable.HeaderElement() == pReader.Name)
                    {
                        // From here to the footer, each value goes to the organization through an
                        // IOrganization cast. These are the same text fields that CopyLegalFields
                        // copies via IContactRecord and DetailCopier.
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Header(pReader.Value);
                        }
                    }
                    else if (StringTable.RecordTitleElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).SetTitle(pReader.Value);
                        }
                    }
                    else if (StringTable.DescriptionElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).SetDescription(pReader.Value);
                        }
                    }
                    else if (StringTable.RemarksElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Remarks(pReader.Value);
                        }
                    }
                    else if (StringTable.NotesElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Notes(pReader.Value);
                        }
                    }
                    else if (StringTable.SubtitleElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Subtitle(pReader.Value);
                        }
                    }
                    else if (StringTable.FooterElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IOrganization)pObject).Footer(pReader.Value);
                        }
                    }
                    else if (StringTable.AccountantCodeElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            // All five accountant branches target the first entry of the
                            // organization's children. If the list is empty, a ParentLink around a
                            // new RecordBase is added; if that entry has no sheet, an
                            // ExtendedRecord is attached. Because of this on-demand setup the
                            // elements can come in any order: whichever comes first creates the
                            // record and the others reuse it.
                            IOrganization pOrganization = pObject as IOrganization;

                            if (pOrganization.Children().Count == 0)
                            {
                                pOrganization.Children().Add(new ParentLink(new RecordBase()));
                            }

                            IRecordView pszAccountant = pOrganization.Children()[0] as IRecordView;

                            if (pszAccountant.Sheet() == null)
                            {
                                pszAccountant.Sheet((IDetailsProvider)new ExtendedRecord());
                            }

                            // Code, title and category live on the sheet's Address() record. The
                            // street is set on the sheet itself through IAddressBook, and the
                            // caption on the accountant record. This matches where
                            // WriteLegalPersonFields reads each value.
                            pszAccountant.Sheet().Address().Code(pReader.Value);
                        }
                    }
                    else if (StringTable.AccountantTitleElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IOrganization pOrganization = pObject as IOrganization;

                            if (pOrganization.Children().Count == 0)
                            {
                                pOrganization.Children().Add(new ParentLink(new RecordBase()));
                            }

                            IRecordView pszAccountant = pOrganization.Children()[0] as IRecordView;

                            if (pszAccountant.Sheet() == null)
                            {
                                pszAccountant.Sheet((IDetailsProvider)new ExtendedRecord());
                            }

                            pszAccountant.Sheet().Address().Title(pReader.Value);
                        }
                    }
                    else if (StringTable.AccountantStreetElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IOrganization pOrganization = pObject as IOrganization;

                            if (pOrganization.Children().Count == 0)
                            {
                                pOrganization.Children().Add(new ParentLink(new RecordBase()));
                            }

                            IRecordView pszAccountant = pOrganization.Children()[0] as IRecordView;

                            if (pszAccountant.Sheet() == null)
                            {
                                pszAccountant.Sheet((IDetailsProvider)new ExtendedRecord());
                            }

                            ((IAddressBook)pszAccountant.Sheet()).Street(pReader.Value);
                        }
                    }
                    else if (StringTable.AccountantCaptionElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IOrganization pOrganization = pObject as IOrganization;

                            if (pOrganization.Children().Count == 0)
                            {
                                pOrganization.Children().Add(new ParentLink(new RecordBase()));
                            }

                            IRecordView pszAccountant = pOrganization.Children()[0] as IRecordView;

                            if (pszAccountant.Sheet() == null)
                            {
                                pszAccountant.Sheet((IDetailsProvider)new ExtendedRecord());
                            }

                            // A sheet is still ensured here although the caption is stored on the
                            // accountant record, so every accountant branch leaves the first child
                            // with a sheet.
                            pszAccountant.Caption(pReader.Value);
                        }
                    }
                    else if (StringTable.AccountantCategoryElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IOrganization pOrganization = pObject as IOrganization;

                            if (pOrganization.Children().Count == 0)
                            {
                                pOrganization.Children().Add(new ParentLink(new RecordBase()));
                            }

                            IRecordView pszAccountant = pOrganization.Children()[0] as IRecordView;

                            if (pszAccountant.Sheet() == null)
                            {
                                pszAccountant.Sheet((IDetailsProvider)new ExtendedRecord());
                            }

                            // Category is stored on the sheet's Address() record, where the
                            // writer's AccountantCategoryElement reads it from.
                            pszAccountant.Sheet().Address().Category(pReader.Value);
                        }
                    }
                    else if (StringTable.MarkerElement() == pReader.Name)
                    {
                        // The marker value is set through Marker, while the writer emits it from
                        // Description. CopyParty uses the same getter and setter pair.
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IMarkable)pObject).Marker(pReader.Value);
                        }
                    }
                }
                else if (pReader.NodeType == XmlNodeType.EndElement)
                {
                    // Only the legal-person closing tag ends the loop, and the reader is left on
                    // that end element for the caller. End elements of value elements and address
                    // elements pass through without effect.
                    if (StringTable.LegalPersonElement() == pReader.Name)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>Записывает объект типа ILegalPerson в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteLegalPerson(System.Xml.XmlWriter pWriter, ILegalPerson pObject)
        {
            // Wraps all fields in one legal-person element; its closing tag is the stop marker for
            // ReadLegalPerson.
            pWriter.WriteStartElement(StringTable.LegalPersonElement());

            WriteLegalPersonFields(pWriter, pObject);

            pWriter.WriteEndElement();
        }



        /// <summary>Записывает поля объекта типа ILegalPerson в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteLegalPersonFields(System.Xml.XmlWriter pWriter, ILegalPerson pObject)
        {
            // The write order is street, city, postcode, party elements, marker, organization
            // fields and the first accountant. The reader dispatches by name, so the order only
            // has to produce elements it recognises.
            pWriter.WriteElementString(StringTable.StreetElement(), pObject.Street());
            pWriter.WriteElementString(StringTable.CityElement(), pObject.City());
            pWriter.WriteElementString(StringTable.PostcodeElement(), pObject.Postcode());
            IReportable2 pPerson;
            // This is the same object typed as IReportable2, because ILegalPerson converts to it
            // implicitly. WritePartyElements adds name, reference, the address elements and, when
            // present, the holder title.
            pPerson = pObject;

            if (pPerson != null)
            {
                PartyDispatcher.WritePartyElements(pWriter, pPerson);
            }

            if (pObject is IMarkable)
            {
                // Written only for objects implementing IMarkable; ReadLegalPerson restores it
                // through Marker.
                pWriter.WriteElementString(StringTable.MarkerElement(), ((IMarkable)pObject).Description());
            }

            IOrganization pszIndividual;
            pszIndividual = pObject as IOrganization;

            // Every organization contact and text field is written, even when its value is null or
            // empty. Address records differ: PartyHelper.WriteXmlFields drops empty fields and
            // even whole elements.
            if (pszIndividual != null)
            {
                pWriter.WriteElementString(StringTable.ContactFaxElement(), pszIndividual.Alias().Fax());
                pWriter.WriteElementString(StringTable.ContactEmailElement(), pszIndividual.Alias().Email());
                pWriter.WriteElementString(StringTable.ContactPhoneElement(), pszIndividual.Alias().Phone());
                pWriter.WriteElementString(StringTable.ContactAliasElement(), pszIndividual.Alias().GetEntityName());
                pWriter.WriteElementString(StringTable.ContactElement(), pszIndividual.Alias().GetAlias());
                pWriter.WriteElementString(StringTable.HeaderElement(), pszIndividual.Header());
                pWriter.WriteElementString(StringTable.RecordTitleElement(), pszIndividual.GetTitle());
                pWriter.WriteElementString(StringTable.DescriptionElement(), pszIndividual.GetDescription());
                pWriter.WriteElementString(StringTable.RemarksElement(), pszIndividual.Remarks());
                pWriter.WriteElementString(StringTable.NotesElement(), pszIndividual.Notes());
                pWriter.WriteElementString(StringTable.SubtitleElement(), pszIndividual.Subtitle());
                pWriter.WriteElementString(StringTable.FooterElement(), pszIndividual.Footer());

                // Only the first child is written, which is the same child the reader fills. The
                // caption is written whenever that child is an IRecordView; code, title, street
                // and category are written only when it has a sheet.
                if (pszIndividual.Children().Count > 0)
                {
                    IRecordView pszAccountant = pszIndividual.Children()[0] as IRecordView;

                    if (pszAccountant != null)
                    {
                        pWriter.WriteElementString(StringTable.AccountantCaptionElement(), pszAccountant.Caption());

                        if (pszAccountant.Sheet() != null)
                        {
                            pWriter.WriteElementString(StringTable.AccountantCodeElement(), pszAccountant.Sheet().Address().Code());
                            pWriter.WriteElementString(StringTable.AccountantTitleElement(), pszAccountant.Sheet().Address().Title());
                            pWriter.WriteElementString(StringTable.AccountantStreetElement(), pszAccountant.Sheet().Street());
                            pWriter.WriteElementString(StringTable.AccountantCategoryElement(), pszAccountant.Sheet().Address().Category());
                        }
                    }
                }
            }
        }
    }
}
