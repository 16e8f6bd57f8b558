/*
 * Static helpers for legal-person records: they pick a display name, copy fields between two
 * records, and read or write a LegalPerson XML element. Copying runs SubjectUtil first. It then
 * walks the optional interfaces (custom fields, tax codes, chief, bank accounts) and copies each
 * group only when both records implement it, handing the work to the small per-group copiers.
 * ReadFromXml recognises the same child element names that WriteFieldsToXml emits and dispatches
 * on each name until the closing LegalPerson tag. Every bank-related element lands in the first
 * bank account, which is created when it is first needed.
 */
using System;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects
{
    public class LegalPersonUtil
    {

        /// <summary>
        /// Prefers ShortName for compact lists. A null or empty ShortName falls back to Name, which
        /// is returned even if it is null too; for example ShortName "" and Name "Alpha" give
        /// "Alpha".
        /// </summary>
        public static string NameForList(ILegalPerson lp)
        {
            if (!String.IsNullOrEmpty(lp.ShortName)) return lp.ShortName;
            return lp.Name;
        }

        /// <summary>
        /// Mirror of NameForList: Name wins, and ShortName is used only when Name is null or empty.
        /// </summary>
        public static string FullName(ILegalPerson lp)
        {
            if (!String.IsNullOrEmpty(lp.Name)) return lp.Name;
            return lp.ShortName;
        }

        #region Копирование полей


        /// <summary>
        /// Shared subject fields are copied by SubjectUtil before the legal-person groups; both
        /// arguments are then passed through as-casts to the name-level overload.
        /// </summary>
        public static void CopyFromTo(ILegalPerson from, ILegalPerson to)
        {
            SubjectUtil.CopyFromTo(from, to);
            CopyFromTo(from as ILegalPersonName, to as ILegalPersonName);
        }

        /// <summary>
        /// Name, ShortName and NameTo are copied unconditionally, so both arguments must be
        /// non-null. Every other group is guarded by an as-cast on both sides, so a group that
        /// either side lacks is skipped without error.
        /// </summary>
        public static void CopyFromTo(ILegalPersonName from, ILegalPersonName to)
        {
            ICustomFields fromFields = from as ICustomFields;
            ICustomFields toFields = to as ICustomFields;
            if (fromFields != null && toFields != null)
            {
                // The target's custom fields are replaced wholesale by the source's items.
                CustomFieldsUtil.CopyFromTo(fromFields, toFields);
            }

            to.Name = from.Name;
            to.ShortName = from.ShortName;
            to.NameTo = from.NameTo;

            // KPP and OGRN are set here, while INN and the OKFS, OKOPF, OKPO and OKVED codes are
            // moved by RussianTaxInfoUtil, which receives the same pair as IRussianTaxInfo.
            IRussianTaxInfoLegalPerson fromInn = from as IRussianTaxInfoLegalPerson;
            IRussianTaxInfoLegalPerson toInn = to as IRussianTaxInfoLegalPerson;
            if (fromInn != null && toInn != null)
            {
                toInn.KPP = fromInn.KPP;
                toInn.OGRN = fromInn.OGRN;
                RussianTaxInfoUtil.CopyFromTo(fromInn, toInn);
            }

            IManaged fromChief = from as IManaged;
            IManaged toChief = to as IManaged;
            // Chief data is copied only into an existing target Chief. If either Chief is null,
            // nothing is created and the target's chief stays as it was.
            if ( fromChief != null && toChief != null && fromChief.Chief != null && toChief.Chief != null )
            {
                ChiefInfoUtil.CopyFromTo(fromChief.Chief, toChief.Chief);
            }

            IBankAccounted fromBank = from as IBankAccounted;
            IBankAccounted toBank = to as IBankAccounted;
            if (fromBank != null && toBank != null)
            {
                // The target's account list is cleared and rebuilt from copies of the source
                // accounts.
                BankAccountedUtil.CopyFromTo(fromBank, toBank);
            }
        }

        #endregion



        #region Serialization
        /// <summary>
        /// Root element name: WriteToXml uses it to open the element, and ReadFromXml uses it to
        /// recognise the closing tag.
        /// </summary>
        public const string XmlElementName = "LegalPerson";
        /// <summary>
        /// Reads forward node by node from the reader's current position and fills lp from each
        /// recognised child element. It returns after the LegalPerson end tag, or when the reader
        /// runs out of nodes. Unknown elements are passed over, and a text field keeps only the
        /// node directly after its start tag.
        /// </summary>
        public static void ReadFromXml(System.Xml.XmlReader reader, ILegalPerson lp)
        {
            // если есть FullAddress
            IFullAddressed nowFull = lp as IFullAddressed;

            while (reader.Read())
            {
                if (reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Empty elements such as <Name /> carry no value and are skipped before any
                    // name test, so they leave the existing property untouched. This also skips
                    // empty address elements.
                    if (reader.IsEmptyElement) continue;
                    // 1С
                    if ("NameTo" == reader.Name)
                    {
                        // This test stands outside the else-if chain below. After this Read the
                        // reader sits on the text node, whose Name is empty, so none of the names
                        // tested below match it.
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                            lp.NameTo = reader.Value;
                    }

                    if ("Note" == reader.Name)
                    {
                        // Every simple field follows the same pattern: step once into the element
                        // and accept the value only if that node is plain Text. A CDATA section or
                        // a comment in that position leaves the property unchanged.
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            lp.Note = reader.Value;
                        }
                    }
                    else
                    if ("Name" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            lp.Name = reader.Value;
                        }
                    }
                    else
                    if ("ShortName" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            lp.ShortName = reader.Value;
                        }
                    }
                    else
                    if ("Address" == reader.Name)
                    {
                        // For an IFullAddressed subject, the plain Address element is read into
                        // LegalAddress and its Address property is filled from AddressPost. For
                        // any other subject, Address goes straight into lp.Address.
                        AddressUtil.ReadFromXml(reader, (nowFull == null)?lp.Address:nowFull.LegalAddress, "Address");
                    }
                    else
                    // Для FullAddress считываются почтовый и фактический адреса
                    if (nowFull != null && "AddressPost" == reader.Name)
                    {
                        // AddressPost and AddressFact are recognised only for IFullAddressed
                        // subjects; for others they fall through as unknown elements.
                        AddressUtil.ReadFromXml(reader, nowFull.Address, "AddressPost");
                    }
                    else
                    if (nowFull != null && "AddressFact" == reader.Name)
                    {
                        AddressUtil.ReadFromXml(reader, nowFull.RealAddress, "AddressFact");
                    }
                    else
                    if ("Email" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            lp.Email = reader.Value;
                        }
                    }
                    else
                    if ("LastNameChief" == reader.Name)
                    {
                        // The chief and tax elements cast lp directly, so whenever they appear lp
                        // must implement IAdditionalDataLegalPerson, and the chief elements also
                        // need a non-null Chief. Otherwise the cast throws InvalidCastException.
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).Chief.LastName = reader.Value;
                        }
                    }
                    else
                    if ("FirstNameChief" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).Chief.FirstName = reader.Value;
                        }
                    }
                    else
                    if ("MiddleNameChief" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).Chief.MiddleName = reader.Value;
                        }
                    }
                    else
                    if ("PositionChief" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).Chief.Position = reader.Value;
                        }
                    }
                    else
                    if ("Under" == reader.Name)
                    {
                        // Under carries the chief's DocumentBase, matching the element
                        // WriteFieldsToXml writes for it.
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).Chief.DocumentBase = reader.Value;
                        }
                    }
                    else
                    if ("INN" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).INN = reader.Value;
                        }
                    }
                    else
                    if ("KPP" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).KPP = reader.Value;
                        }
                    }
                    else
                    if ("OGRN" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).OGRN = reader.Value;
                        }
                    }
                    else
                    if ("OKPO" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).OKPO = reader.Value;
                        }
                    }
                    else
                    if ("OKVED" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).OKVED = reader.Value;
                        }
                    }
                    else
                    if ("OKOPF" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).OKOPF = reader.Value;
                        }
                    }
                    else
                    if ("OKFS" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataLegalPerson)lp).OKFS = reader.Value;
                        }
                    }
                    else
                    if ("BIK" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            // All bank elements target the first bank account. Whichever of BIK,
                            // KS, NameBank, RS or RKC arrives first creates the account and an
                            // empty Bank, and later ones reuse them, so element order does not
                            // matter. Example: if KS comes before BIK, KS creates the account and
                            // bank, and BIK then writes into the same BankInfo.
                            IAdditionalDataLegalPerson it = lp as IAdditionalDataLegalPerson;
                            if (it.BankAccounts.Count == 0)
                            {
                                // The new account's owner is a freshly constructed LegalPerson,
                                // not lp itself.
                                it.BankAccounts.Add(new BankAccount(new LegalPerson()));
                            }
                            IBankAccount bba = it.BankAccounts[0] as IBankAccount;
                            if (bba.Bank == null)
                            {
                                bba.Bank = new Bank();
                            }
                            // Relies on Bank.BankInfo being non-null, including on a Bank created
                            // just above.
                            bba.Bank.BankInfo.BIK = reader.Value;
                        }
                    }
                    else
                    if ("KS" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IAdditionalDataLegalPerson it = lp as IAdditionalDataLegalPerson;
                            if (it.BankAccounts.Count == 0)
                            {
                                it.BankAccounts.Add(new BankAccount(new LegalPerson()));
                            }
                            IBankAccount bba = it.BankAccounts[0] as IBankAccount;
                            if (bba.Bank == null)
                            {
                                bba.Bank = new Bank();
                            }
                            bba.Bank.BankInfo.KS = reader.Value;
                        }
                    }
                    else
                    if ("NameBank" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IAdditionalDataLegalPerson it = lp as IAdditionalDataLegalPerson;
                            if (it.BankAccounts.Count == 0)
                            {
                                it.BankAccounts.Add(new BankAccount(new LegalPerson()));
                            }
                            IBankAccount bba = it.BankAccounts[0] as IBankAccount;
                            if (bba.Bank == null)
                            {
                                bba.Bank = new Bank();
                            }
                            bba.Bank.Name = reader.Value;
                        }
                    }
                    else
                    if ("RS" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IAdditionalDataLegalPerson it = lp as IAdditionalDataLegalPerson;
                            if (it.BankAccounts.Count == 0)
                            {
                                it.BankAccounts.Add(new BankAccount(new LegalPerson()));
                            }
                            IBankAccount bba = it.BankAccounts[0] as IBankAccount;
                            if (bba.Bank == null)
                            {
                                bba.Bank = new Bank();
                            }
                            // RS belongs to the account itself, yet a Bank is still created on
                            // this path, so later bank elements find one in place.
                            bba.RS = reader.Value;
                        }
                    }
                    else if ("RKC" == reader.Name)
                    {
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            IAdditionalDataLegalPerson it = lp as IAdditionalDataLegalPerson;
                            if (it.BankAccounts.Count == 0)
                            {
                                it.BankAccounts.Add(new BankAccount(new LegalPerson()));
                            }
                            IBankAccount bba = it.BankAccounts[0] as IBankAccount;
                            if (bba.Bank == null)
                            {
                                bba.Bank = new Bank();
                            }
                            bba.Bank.BankInfo.RKC = reader.Value;
                        }
                    }
                    else
                    // если IPhoened, считываем поля Phone
                    if ("Phone" == reader.Name)
                    {
                        // Phone requires lp to implement IPhoned, because of the direct cast.
                        if (reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IPhoned)lp).Phone = reader.Value;
                        }
                    }
                }
                else if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
                {
                    // LegalPerson
                    if (XmlElementName == reader.Name)
                    {
                        // Only the LegalPerson end tag ends the loop, leaving the reader on that
                        // tag; end tags of child elements are ignored.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Writes a complete LegalPerson element around the fields.
        /// </summary>
        public static void WriteToXml(System.Xml.XmlWriter writer, ILegalPerson lp)
        {
            writer.WriteStartElement(XmlElementName);
            WriteFieldsToXml(writer, lp);
            writer.WriteEndElement(); // LegalPerson
        }

        /// <summary>
        /// Writes the child elements without a wrapper, so callers can embed them in an element of
        /// their own. XmlWriter.WriteElementString writes a null or empty value as an empty
        /// element. ReadFromXml skips empty elements, so such a field reads back as "leave
        /// unchanged" rather than as an empty string.
        /// </summary>
        public static void WriteFieldsToXml(System.Xml.XmlWriter writer, ILegalPerson lp)
        {
            writer.WriteElementString("Name", lp.Name);
            writer.WriteElementString("ShortName", lp.ShortName);
            writer.WriteElementString("NameTo", lp.NameTo);

            ISubject subj = lp as ISubject;
            // Subject-level fields are delegated to SubjectUtil.WriteFieldsToXml, and only when lp
            // is an ISubject.
            if (subj != null) SubjectUtil.WriteFieldsToXml(writer, subj);

            // если IPhoened, записываем поля Phone
            IPhoned phoned = lp as IPhoned;
            if (phoned != null)
            {
                writer.WriteElementString("Phone", phoned.Phone);
            }

            IAdditionalDataLegalPerson and = lp as IAdditionalDataLegalPerson;
            if (and != null)
            {
                // These fields are written whenever lp is IAdditionalDataLegalPerson, so Chief
                // must be non-null at this point.
                writer.WriteElementString("LastNameChief", and.Chief.LastName);
                writer.WriteElementString("FirstNameChief", and.Chief.FirstName);
                writer.WriteElementString("MiddleNameChief", and.Chief.MiddleName);
                writer.WriteElementString("PositionChief", and.Chief.Position);
                writer.WriteElementString("Under", and.Chief.DocumentBase);

                writer.WriteElementString("INN", and.INN);
                writer.WriteElementString("KPP", and.KPP);
                writer.WriteElementString("OGRN", and.OGRN);

                writer.WriteElementString("OKPO", and.OKPO);
                writer.WriteElementString("OKVED", and.OKVED);
                writer.WriteElementString("OKOPF", and.OKOPF);
                writer.WriteElementString("OKFS", and.OKFS);

                // Only the first bank account is written, mirroring ReadFromXml, which reads every
                // bank element into account zero. RS is written even without a Bank; the bank's
                // own fields are written only when Bank is set.
                if (and.BankAccounts.Count > 0 && and.BankAccounts[0] as IBankAccount != null)
                {
                    IBankAccount bba = (IBankAccount)and.BankAccounts[0];

                    writer.WriteElementString("RS", bba.RS);

                    if (bba.Bank != null)
                    {
                        writer.WriteElementString("BIK", bba.Bank.BankInfo.BIK);
                        writer.WriteElementString("KS", bba.Bank.BankInfo.KS);
                        writer.WriteElementString("NameBank", bba.Bank.Name);
                        writer.WriteElementString("RKC", bba.Bank.BankInfo.RKC);
                    }
                }
            }
        }
        #endregion
    }
}
