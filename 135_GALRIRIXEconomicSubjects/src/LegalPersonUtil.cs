/*
 * Copies, displays and XML-serialises legal-person data, with small helper classes that copy
 * passport, bank-account, tax and chief details field by field. Copying runs SubjectUtil first,
 * then the name-level overload, which copies each optional part (custom fields, tax codes, chief,
 * bank accounts) only when both source and target implement the matching interface. WriteToXml
 * wraps WriteFieldsToXml in a LegalPerson element, and ReadFromXml walks the reader up to that
 * element's end tag, mapping each child element name onto a property, so the names used on both
 * sides must stay in step. Only the first bank account takes part in XML exchange.
 */
using System.Xml;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects
{
    public class LegalPersonUtil
    {
        /// <summary>
        /// Name of the wrapping element: WriteToXml opens it and ReadFromXml stops at its end tag,
        /// so changing it affects both directions at once.
        /// </summary>
        public const string XmlElementName = "LegalPerson";

        #region Для ввода/вывода
        /// <summary>
        /// Получить наименование для списка.
        /// Если есть сокращённое наименование, то показываем его, иначе полное
        /// </summary>
        /// <param name="lp"></param>
        /// <returns></returns>
        public static string NameForList(ILegalPerson lp)
        {
            // Prefers ShortName unless it is null or empty; e.g. ShortName "" and Name "N" gives
            // "N". When both are empty the result is Name as it stands, which may be null.
            return string.IsNullOrEmpty(lp.ShortName) ? lp.Name : lp.ShortName;
        }

        public static string FullName(ILegalPerson lp)
        {
            // Mirror of NameForList: Name first, falling back to ShortName when Name is null or
            // empty.
            return string.IsNullOrEmpty(lp.Name) ? lp.ShortName : lp.Name;
        }
        #endregion

        public static void CopyFromTo(ILegalPerson from, ILegalPerson to)
        {
            // SubjectUtil runs before the name-level copy, so where both calls set the same
            // property the target keeps the value from the second call.
            SubjectUtil.CopyFromTo(from, to);
            // The casts select the ILegalPersonName overload; without them the call would resolve
            // back to this method and recurse.
            CopyFromTo((ILegalPersonName)from, (ILegalPersonName)to);
        }

        /// <summary>
        /// Each optional block tests both objects with as and does nothing when either lacks the
        /// interface, so copying between different implementations copies only the parts they
        /// share.
        /// </summary>
        public static void CopyFromTo(ILegalPersonName from, ILegalPersonName to)
        {
            ICustomFields cfFrom = from as ICustomFields;
            ICustomFields cfTo = to as ICustomFields;
            if (cfFrom != null && cfTo != null)
            {
                // The target's custom-field list is cleared and refilled with the source's
                // entries, so fields the target had before are lost.
                CustomFieldsUtil.CopyFromTo(cfFrom, cfTo);
            }

            // These three are copied unconditionally, null values included.
            to.Name = from.Name;
            to.ShortName = from.ShortName;
            to.NameTo = from.NameTo;

            IRussianTaxInfoLegalPerson rtFrom = from as IRussianTaxInfoLegalPerson;
            IRussianTaxInfoLegalPerson rtTo = to as IRussianTaxInfoLegalPerson;
            if (rtFrom != null && rtTo != null)
            {
                // KPP and OGRN belong to the legal-person tax interface; the remaining codes (INN,
                // OKFS, OKOPF, OKPO, OKVED) are copied by RussianTaxInfoUtil.
                rtTo.KPP = rtFrom.KPP;
                rtTo.OGRN = rtFrom.OGRN;
                RussianTaxInfoUtil.CopyFromTo(rtFrom, rtTo);
            }

            IManaged m1 = from as IManaged;
            IManaged m2 = to as IManaged;
            if (m1 != null && m2 != null)
            {
                // Chief details are copied only when both chief objects already exist; a null
                // target chief is not created, so in that case nothing about the chief is copied.
                if (m1.Chief != null && m2.Chief != null) ChiefInfoUtil.CopyFromTo(m1.Chief, m2.Chief);
            }

            IBankAccounted ba1 = from as IBankAccounted;
            IBankAccounted ba2 = to as IBankAccounted;
            if (ba1 != null && ba2 != null)
            {
                // Replaces the target's accounts with newly built account objects; see
                // BankAccountedUtil.
                BankAccountedUtil.CopyFromTo(ba1, ba2);
            }
        }

        #region ReadFromXml
        /// <summary>
        /// Reads forward from the current position and returns on the first LegalPerson end tag, or
        /// when the input runs out. Properties with no matching element keep their current values,
        /// and elements matching no branch are passed over while their children are still visited
        /// by the same loop.
        /// </summary>
        public static void ReadFromXml(XmlReader reader, ILegalPerson lp)
        {
            // When lp has full addresses, Address fills LegalAddress, AddressPost fills
            // fap.Address and AddressFact fills RealAddress; otherwise only Address is read, into
            // lp.Address, and the other two match no branch.
            IFullAddressed fap = lp as IFullAddressed;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        // Elements with no content such as <Name/> are skipped, leaving the
                        // property unchanged; WriteFieldsToXml emits such elements for null or
                        // empty values, so those read back as no change.
                        if (reader.IsEmptyElement)
                            break;
                        // Each value branch advances one node and takes it only if it is a Text
                        // node; CDATA or a child element leaves the property unchanged. After this
                        // branch reads the text node, reader.Name is empty, so the if/else chain
                        // below matches nothing for the same element.
                        if ("NameTo" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                lp.NameTo = reader.Value;
                        }
                        if ("Note" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                lp.Note = reader.Value;
                        }
                        else if ("Name" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                lp.Name = reader.Value;
                        }
                        else if ("ShortName" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                lp.ShortName = reader.Value;
                        }
                        else if ("Address" == reader.Name)
                        {
                            AddressUtil.ReadFromXml(reader, 
                                fap == null ? lp.Address : fap.LegalAddress, "Address");
                        }
                        else if (fap != null && "AddressPost" == reader.Name)
                        {
                            AddressUtil.ReadFromXml(reader, fap.Address, "AddressPost");
                        }
                        else if (fap != null && "AddressFact" == reader.Name)
                        {
                            AddressUtil.ReadFromXml(reader, fap.RealAddress, "AddressFact");
                        }
                        else if ("Email" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                lp.Email = reader.Value;
                        }
                        else if ("LastNameChief" == reader.Name)
                        {
                            // The chief and tax branches cast lp directly to
                            // IAdditionalDataLegalPerson, which throws InvalidCastException when
                            // lp lacks that interface; the chief branches also need Chief to be
                            // non-null.
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).Chief.LastName = reader.Value;
                        }
                        else if ("FirstNameChief" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).Chief.FirstName = reader.Value;
                        }
                        else if ("MiddleNameChief" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).Chief.MiddleName = reader.Value;
                        }
                        else if ("PositionChief" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).Chief.Position = reader.Value;
                        }
                        else if ("Under" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).Chief.DocumentBase = reader.Value;
                        }
                        else if ("INN" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).INN = reader.Value;
                        }
                        else if ("KPP" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).KPP = reader.Value;
                        }
                        else if ("OGRN" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).OGRN = reader.Value;
                        }
                        else if ("OKPO" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).OKPO = reader.Value;
                        }
                        else if ("OKVED" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).OKVED = reader.Value;
                        }
                        else if ("OKOPF" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).OKOPF = reader.Value;
                        }
                        else if ("OKFS" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataLegalPerson)lp).OKFS = reader.Value;
                        }
                        else if ("BIK" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                // All bank elements write to the first account: an empty list gets
                                // one account built with a new LegalPerson as its constructor
                                // argument, and a missing Bank is created, so BIK, KS, NameBank,
                                // RS and RKC in any order land on the same account. Since pnl
                                // comes from as, lp must implement the interface or the next line
                                // throws NullReferenceException.
                                IAdditionalDataLegalPerson pnl = lp as IAdditionalDataLegalPerson;
                                if (pnl.BankAccounts.Count == 0)
                                    pnl.BankAccounts.Add(new BankAccount(new LegalPerson()));
                                IBankAccount ba = pnl.BankAccounts[0] as IBankAccount;
                                if (ba.Bank == null) ba.Bank = new Bank();
                                ba.Bank.BankInfo.BIK = reader.Value;
                            }
                        }
                        else if ("KS" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                IAdditionalDataLegalPerson pnl = lp as IAdditionalDataLegalPerson;
                                if (pnl.BankAccounts.Count == 0)
                                    pnl.BankAccounts.Add(new BankAccount(new LegalPerson()));
                                IBankAccount ba = pnl.BankAccounts[0] as IBankAccount;
                                if (ba.Bank == null) ba.Bank = new Bank();
                                ba.Bank.BankInfo.KS = reader.Value;
                            }
                        }
                        else if ("NameBank" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                IAdditionalDataLegalPerson pnl = lp as IAdditionalDataLegalPerson;
                                if (pnl.BankAccounts.Count == 0)
                                    pnl.BankAccounts.Add(new BankAccount(new LegalPerson()));
                                IBankAccount ba = pnl.BankAccounts[0] as IBankAccount;
                                if (ba.Bank == null) ba.Bank = new Bank();
                                ba.Bank.Name = reader.Value;
                            }
                        }
                        else if ("RS" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                IAdditionalDataLegalPerson pnl = lp as IAdditionalDataLegalPerson;
                                if (pnl.BankAccounts.Count == 0)
                                    pnl.BankAccounts.Add(new BankAccount(new LegalPerson()));
                                IBankAccount ba = pnl.BankAccounts[0] as IBankAccount;
                                if (ba.Bank == null) ba.Bank = new Bank();
                                // RS is stored on the account itself, not on its bank.
                                ba.RS = reader.Value;
                            }
                        }
                        else if ("RKC" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                IAdditionalDataLegalPerson pnl = lp as IAdditionalDataLegalPerson;
                                if (pnl.BankAccounts.Count == 0)
                                    pnl.BankAccounts.Add(new BankAccount(new LegalPerson()));
                                IBankAccount ba = pnl.BankAccounts[0] as IBankAccount;
                                if (ba.Bank == null) ba.Bank = new Bank();
                                ba.Bank.BankInfo.RKC = reader.Value;
                            }
                        }
                        else if ("Phone" == reader.Name)
                        {
                            // The direct cast to IPhoned throws when lp lacks that interface,
                            // whereas WriteFieldsToXml writes Phone only for IPhoned objects.
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                ((IPhoned)lp).Phone = reader.Value;
                            }
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only a closing LegalPerson tag ends the read; end tags of child elements
                        // are passed over, and a nested element also named LegalPerson would end
                        // the read at its own end tag.
                        if (XmlElementName == reader.Name)
                            return;
                        break;
                }
            }
        }
        #endregion

        #region WriteToXml
        public static void WriteToXml(XmlWriter writer, ILegalPerson lp)
        {
            // WriteFieldsToXml can also be called on its own to place the same child elements
            // inside another element.
            writer.WriteStartElement(XmlElementName);
            WriteFieldsToXml(writer, lp);
            writer.WriteEndElement();
        }
        public static void WriteFieldsToXml(XmlWriter writer, ILegalPerson lp)
        {
            // Written unconditionally; XmlWriter writes a null or empty value as an element with
            // no content, which ReadFromXml skips.
            writer.WriteElementString("Name", lp.Name);
            writer.WriteElementString("ShortName", lp.ShortName);
            writer.WriteElementString("NameTo", lp.NameTo);
            ISubject subject = lp as ISubject;
            if (subject != null)
            {
                // Subject-level fields come from SubjectUtil, between the name fields and Phone.
                SubjectUtil.WriteFieldsToXml(writer, subject);
            }
            IPhoned phoned = lp as IPhoned;
            if (phoned != null)
            {
                writer.WriteElementString("Phone", phoned.Phone);
            }

            IAdditionalDataLegalPerson ilp = lp as IAdditionalDataLegalPerson;
            if (ilp != null)
            {
                // Chief must be non-null whenever ilp is, since its properties are read without a
                // check.
                writer.WriteElementString("LastNameChief", ilp.Chief.LastName);
                writer.WriteElementString("FirstNameChief", ilp.Chief.FirstName);
                writer.WriteElementString("MiddleNameChief", ilp.Chief.MiddleName);
                writer.WriteElementString("PositionChief", ilp.Chief.Position);
                writer.WriteElementString("Under", ilp.Chief.DocumentBase);
                writer.WriteElementString("INN", ilp.INN);
                writer.WriteElementString("KPP", ilp.KPP);
                writer.WriteElementString("OGRN", ilp.OGRN);
                writer.WriteElementString("OKPO", ilp.OKPO);
                writer.WriteElementString("OKVED", ilp.OKVED);
                writer.WriteElementString("OKOPF", ilp.OKOPF);
                writer.WriteElementString("OKFS", ilp.OKFS);
                // Only the first account is written, and only if it implements IBankAccount; RS is
                // written even without a bank, the four bank fields only when Bank is set. E.g. a
                // person with two accounts writes the first one's RS, BIK, KS, NameBank and RKC
                // and nothing of the second.
                if (ilp.BankAccounts.Count > 0)
                {
                    IBankAccount ba = ilp.BankAccounts[0] as IBankAccount;
                    if (ba != null)
                    {
                        writer.WriteElementString("RS", ba.RS);
                        if (ba.Bank != null)
                        {
                            writer.WriteElementString("BIK", ba.Bank.BankInfo.BIK);
                            writer.WriteElementString("KS", ba.Bank.BankInfo.KS);
                            writer.WriteElementString("NameBank", ba.Bank.Name);
                            writer.WriteElementString("RKC", ba.Bank.BankInfo.RKC);
                        }
                    }
                }
            }
        }
        #endregion
    }

    internal class PassportInfoUtil
    {
        /// <summary>
        /// Overwrites the four passport fields of an existing target passport; callers check both
        /// passports for null first.
        /// </summary>
        public static void CopyFromTo(INaturalPersonPassportInfo from, INaturalPersonPassportInfo to)
        {
            to.Series = from.Series;
            to.Number = from.Number;
            to.DateOfIssuance = from.DateOfIssuance;
            to.WhoIssued = from.WhoIssued;
        }
    }

    internal class BankAccountUtil
    {
        /// <summary>
        /// Sets Bank, Note and RS on the target; the subject given to the account's constructor is
        /// not touched here.
        /// </summary>
        public static void CopyFromTo(IBankAccount from, IBankAccount to)
        {
            to.Bank = from.Bank;
            to.Note = from.Note;
            to.RS = from.RS;
        }
    }

    internal class BankAccountedUtil
    {
        public static void CopyFromTo(IBankAccounted from, IBankAccounted to)
        {
            // The target list is cleared before the null check, so a null source list leaves the
            // target with no accounts. E.g. a source with two accounts gives the target two new
            // accounts, each constructed with the target as ISubject, or with null when the target
            // is not an ISubject.
            to.BankAccounts.Clear();
            if (from.BankAccounts != null)
            {
                foreach (IBankAccount account in from.BankAccounts)
                {
                    IBankAccount copy = new BankAccount(to as ISubject);
                    BankAccountUtil.CopyFromTo(account, copy);
                    to.BankAccounts.Add(copy);
                }
            }
        }
    }

    internal class RussianTaxInfoUtil
    {
        public static void CopyFromTo(IRussianTaxInfo from, IRussianTaxInfo to)
        {
            // KPP and OGRN are not handled here; LegalPersonUtil copies them separately for legal
            // persons.
            to.INN = from.INN;
            to.OKFS = from.OKFS;
            to.OKOPF = from.OKOPF;
            to.OKPO = from.OKPO;
            to.OKVED = from.OKVED;
        }
    }

    internal class ChiefInfoUtil
    {
        /// <summary>
        /// Overwrites all five chief fields on an existing target chief; callers check both objects
        /// for null first.
        /// </summary>
        public static void CopyFromTo(IChiefInfo from, IChiefInfo to)
        {
            to.FirstName = from.FirstName;
            to.LastName = from.LastName;
            to.MiddleName = from.MiddleName;
            to.Position = from.Position;
            to.DocumentBase = from.DocumentBase;
        }
    }
}
