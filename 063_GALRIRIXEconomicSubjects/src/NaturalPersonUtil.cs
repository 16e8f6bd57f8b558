/*
 * Static helpers for natural-person records: they format names, copy fields between two records,
 * and read or write a NaturalPerson XML element. Copying runs SubjectUtil first. It then copies
 * each optional group (custom fields, performer flag, chief, birth, employment, passport, INN)
 * only when both records implement the matching interface. ReadFromXml dispatches on child element
 * names until the closing NaturalPerson tag, and WriteFieldsToXml emits the same names. Dates are
 * written with ToString() and read back with DateTime.TryParse.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
    public class NaturalPersonUtil
    {
        /// <summary>
        /// All shown members are static; the constructor does nothing.
        /// </summary>
        public NaturalPersonUtil()
        {
        }

        /// <summary>
        /// Joins last, first and middle name with single spaces, and String.Format turns a null
        /// part into an empty string. For example LastName "Lee", FirstName "Ann" and a null
        /// MiddleName give "Lee Ann " with a trailing space.
        /// </summary>
        public static string FIO(INaturalPersonName np)
        {
            return String.Format("{0} {1} {2}", np.LastName, np.FirstName, np.MiddleName);
        }

        /// <summary>
        /// List display uses the full three-part name.
        /// </summary>
        public static string NameForList(INaturalPerson np)
        {
            return FIO(np);
        }

        /// <summary>
        /// Builds a short name from initials: the space and both dots are always appended, and each
        /// initial only when its name is non-empty. Examples: "Lee", "Ann", "Marie" give "Lee
        /// A.M."; a missing first name gives "Lee .M."; all parts null give " ..".
        /// </summary>
        public static string ShortFIO(INaturalPerson np)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            if (np.LastName != null) sb.Append(np.LastName);
            sb.Append(" ");
            if (np.FirstName != null && np.FirstName.Length>0 )
                sb.Append(np.FirstName[0]);
            sb.Append(".");
            if (np.MiddleName != null && np.MiddleName.Length > 0)
                sb.Append(np.MiddleName[0]);
            sb.Append(".");
            return sb.ToString();
        }

        #region Копирование полей

        /// <summary>
        /// SubjectUtil copies the shared subject fields first; the name-level overload then handles
        /// the rest through as-casts.
        /// </summary>
        public static void CopyFromTo(INaturalPerson from, INaturalPerson to)
        {
            SubjectUtil.CopyFromTo(from, to);
            CopyFromTo(from as INaturalPersonName, to as INaturalPersonName); 
        }

        /// <summary>
        /// The three name parts are copied unconditionally, so both arguments must be non-null.
        /// Every other group is copied only when both sides implement its interface and is
        /// otherwise skipped silently.
        /// </summary>
        public static void CopyFromTo(INaturalPersonName from, INaturalPersonName to)
        {
            ICustomFields fromFields = from as ICustomFields;
            ICustomFields toFields = to as ICustomFields;
            if (fromFields != null && toFields != null)
            {
                CustomFieldsUtil.CopyFromTo(fromFields, toFields);
            }

            IPerformer fromPerformer = from as IPerformer;
            IPerformer toPerformer = to as IPerformer;
            if (toPerformer != null && fromPerformer != null)
            {
                toPerformer.IsPerformer = fromPerformer.IsPerformer;
            }

            IAdditionalDataNaturalPerson fromAddi = from as IAdditionalDataNaturalPerson;
            IAdditionalDataNaturalPerson toAddi = to as IAdditionalDataNaturalPerson;            
            // Only the chief's DocumentBase and Position are copied, and both Chief objects must
            // already exist.
            if (fromAddi != null && toAddi != null )
            {
                toAddi.Chief.DocumentBase = fromAddi.Chief.DocumentBase;
                toAddi.Chief.Position = fromAddi.Chief.Position;
            }

            to.FirstName = from.FirstName;
            to.LastName = from.LastName;
            to.MiddleName = from.MiddleName;

            IBorn fromBorn = from as IBorn;
            IBorn toBorn = to as IBorn;
            if (fromBorn != null && toBorn != null)
            {
                toBorn.BirthDate = fromBorn.BirthDate;
                toBorn.BirthPlace = fromBorn.BirthPlace;
            }

            IEmployee empFrom = from as IEmployee;
            IEmployee empTo = to as IEmployee;
            if (empFrom != null && empTo != null)
            {
                empTo.Organization = empFrom.Organization;
                empTo.Position = empFrom.Position;
            }

            INaturalPersonPassported pasFrom = from as INaturalPersonPassported;
            INaturalPersonPassported pasTo = to as INaturalPersonPassported;
            if (pasFrom != null && pasTo != null)
            {
                INaturalPersonPassportInfo paspFrom = pasFrom.Passport;
                INaturalPersonPassportInfo paspTo = pasTo.Passport;

                // Copies into the target's existing Passport object; if either passport is null,
                // nothing is created.
                if (paspFrom != null && paspTo != null)
                {
                    PassportUtil.CopyFromTo(paspFrom, paspTo);
                }
            }

            IRussianTaxInfo fromInn = from as IRussianTaxInfo;
            IRussianTaxInfo toInn = to as IRussianTaxInfo;

            // Only INN is copied here, not the OK classification codes that RussianTaxInfoUtil
            // also moves.
            if (fromInn != null && toInn != null)
            {
                toInn.INN = fromInn.INN;
            }
        }

        #endregion


        #region Serialization
        /// <summary>
        /// Root element name shared by WriteToXml and by the end-tag test in ReadFromXml.
        /// </summary>
        public const string XmlElementName = "NaturalPerson";
        /// <summary>
        /// Reads forward from the current position, sets np from each recognised child element, and
        /// returns after the NaturalPerson end tag or at the end of input. Empty elements are
        /// tested field by field here, so an empty text field leaves its property unchanged. An
        /// empty address element is still passed to AddressUtil.ReadFromXml.
        /// </summary>
        public static void ReadFromXml(System.Xml.XmlReader reader, INaturalPerson np)
        {
            IFullAddressed nowFull = np as IFullAddressed;
            while (reader.Read())
            {
                if (reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if ("Note" == reader.Name)
                    {
                        // Each text field steps once into the element and takes the value only if
                        // that node is plain Text.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            np.Note = reader.Value;
                        }
                    }
                    else
                    if ("FirstName" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            np.FirstName = reader.Value;
                        }
                    }
                    else
                    if ("MiddleName" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            np.MiddleName = reader.Value;
                        }
                    }
                    else
                    if ("LastName" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            np.LastName = reader.Value;
                        }
                    }
                    else
                    if ("Address" == reader.Name)
                    {
                        // An IFullAddressed subject stores Address as LegalAddress and takes its
                        // own Address from AddressPost; any other subject reads Address directly.
                        AddressUtil.ReadFromXml(reader, (nowFull == null) ? np.Address : nowFull.LegalAddress, "Address");
                    }
                    else
                    if (nowFull != null && "AddressPost" == reader.Name)
                    {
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
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            np.Email = reader.Value;
                        }
                    }
                    else
                    if ("BirthPlace" == reader.Name)
                    {
                        // From BirthPlace onward, the fields cast np straight to
                        // IAdditionalDataNaturalPerson, so np must implement it or the cast
                        // throws. The passport elements also need a non-null Passport, and Under
                        // needs a non-null Chief.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).BirthPlace = reader.Value;
                        }
                    }
                    else
                    if ("BirthDate" == reader.Name)
                    {
                        DateTime dt;
                        // TryParse uses the current culture, the same one used by the ToString()
                        // in WriteFieldsToXml. Text that does not parse leaves BirthDate
                        // unchanged.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text && DateTime.TryParse(reader.Value, out dt))
                        {
                            ((IAdditionalDataNaturalPerson)np).BirthDate = dt;
                        }
                    }
                    else
                    if ("INN" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).INN = reader.Value;
                        }
                    }
                    else
                    if ("PassportSeries" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Passport.Series = reader.Value;
                        }
                    }
                    else
                    if ("PassportNumber" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Passport.Number = reader.Value;
                        }
                    }
                    else
                    if ("PassportGiven" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Passport.WhoIssued = reader.Value;
                        }
                    }
                    else
                    if ("PassportDate" == reader.Name)
                    {
                        DateTime dt;
                        // Same parsing rule as BirthDate: unparsable text leaves DateOfIssuance as
                        // it was.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text && DateTime.TryParse(reader.Value, out dt))
                        {
                            ((IAdditionalDataNaturalPerson)np).Passport.DateOfIssuance = dt;
                        }
                    }
                    else
                    if ("Organization" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Organization = reader.Value;
                        }
                    }
                    else
                    if ("Position" == reader.Name)
                    {
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Position = reader.Value;
                        }
                    }
                    else
                    if ("Under" == reader.Name)
                    {
                        // Under carries the chief's DocumentBase, the counterpart of the element
                        // WriteFieldsToXml writes.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IAdditionalDataNaturalPerson)np).Chief.DocumentBase = reader.Value;
                        }
                    }
                    else
                    // если IPhoned, считываем поля Phone
                    if ("Phone" == reader.Name)
                    {
                        // Phone requires np to implement IPhoned, because of the direct cast.
                        if (!reader.IsEmptyElement && reader.Read() && reader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IPhoned)np).Phone = reader.Value;
                        }
                    }
                }
                else
                if (reader.NodeType == System.Xml.XmlNodeType.EndElement)
                {
                    // NaturalPerson
                    if (XmlElementName == reader.Name)
                    {
                        // Only the NaturalPerson end tag stops reading; end tags of child elements
                        // are ignored.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Wraps the fields in a NaturalPerson element.
        /// </summary>
        public static void WriteToXml(System.Xml.XmlWriter writer, INaturalPerson np)
        {
            writer.WriteStartElement(XmlElementName);
            WriteFieldsToXml(writer, np);
            writer.WriteEndElement(); // NaturalPerson
        }

        /// <summary>
        /// Writes the child elements without a wrapper. Their order does not matter to ReadFromXml,
        /// which dispatches on names, and null values come out as empty elements, which the reader
        /// skips.
        /// </summary>
        public static void WriteFieldsToXml(System.Xml.XmlWriter writer, INaturalPerson np)
        {
            writer.WriteElementString("LastName", np.LastName);
            writer.WriteElementString("MiddleName", np.MiddleName);
            writer.WriteElementString("FirstName", np.FirstName);

            ISubject subj = np as ISubject;
            if (subj != null) SubjectUtil.WriteFieldsToXml(writer, subj);

            // если IPhoned, записываем поля Phone
            IPhoned phoned = np as IPhoned;
            if (phoned != null)
            {
                writer.WriteElementString("Phone", phoned.Phone);
            }

            IAdditionalDataNaturalPerson and = np as IAdditionalDataNaturalPerson;
            // These fields are written whenever np is IAdditionalDataNaturalPerson, so Passport
            // and Chief must be non-null here.
            if (and != null)
            {
                writer.WriteElementString("BirthPlace", and.BirthPlace);
                // Dates go out through ToString() in the current culture, so ReadFromXml parses
                // them back only under a culture that reads the same format.
                writer.WriteElementString("BirthDate", and.BirthDate.ToString());
                writer.WriteElementString("INN", and.INN);
                writer.WriteElementString("PassportSeries", and.Passport.Series);
                writer.WriteElementString("PassportNumber", and.Passport.Number);
                writer.WriteElementString("PassportGiven", and.Passport.WhoIssued);
                writer.WriteElementString("PassportDate", and.Passport.DateOfIssuance.ToString());
                writer.WriteElementString("Organization", and.Organization);
                writer.WriteElementString("Position", and.Position);
                writer.WriteElementString("Under", and.Chief.DocumentBase);
            }
        }
        #endregion
    }
}
