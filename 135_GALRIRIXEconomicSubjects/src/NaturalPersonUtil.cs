/*
 * Formats, copies and XML-serialises natural-person data. FIO and ShortFIO build display names
 * from the three name parts; CopyFromTo runs SubjectUtil first and then copies the names plus each
 * optional part (custom fields, performer flag, chief, birth, employment, passport, INN) only when
 * both objects implement the matching interface. WriteToXml wraps WriteFieldsToXml in a
 * NaturalPerson element, and ReadFromXml reads forward to that element's end tag, mapping child
 * element names onto properties, so the names on both sides must match. Dates travel as text
 * produced by ToString and parsed by TryParse.
 */
using System;
using System.Text;
using System.Xml;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects
{
    public class NaturalPersonUtil
    {
        /// <summary>
        /// Name of the wrapping element: WriteToXml opens it and ReadFromXml stops at its end tag.
        /// </summary>
        public const string XmlElementName = "NaturalPerson";

        #region Для ввода/вывода
        /// <summary>
        /// Получить ФИО.
        /// </summary>
        /// <param name="np"></param>
        /// <returns></returns>
        public static string FIO(INaturalPersonName np)
        {
            // Parts are joined by single spaces and null parts become empty strings, so a missing
            // part leaves extra spaces: LastName "Smith", FirstName "Anna", MiddleName null gives
            // "Smith Anna ".
            return string.Format("{0} {1} {2}", np.LastName, np.FirstName, np.MiddleName);
        }

        /// <summary>
        /// Получить наименование для списка.
        /// </summary>
        /// <param name="np"></param>
        /// <returns></returns>
        public static string NameForList(INaturalPerson np)
        {
            // The list name is the full FIO, with the same spacing for missing parts.
            return FIO(np);
        }
        #endregion

        #region Функции выдачи информации
        /// <summary>
        /// Вывод имени в следующем формате: Ф. И. О.
        /// </summary>
        public static string ShortFIO(INaturalPerson np)
        {
            // Always yields last name, a space, then an initial and a dot for each of first and
            // middle name, with the dots kept even when a name is missing: Smith/Anna/Maria gives
            // "Smith A.M.", and Smith with no first or middle name gives "Smith ..".
            StringBuilder sb = new StringBuilder();
            if (np.LastName != null) sb.Append(np.LastName);
            sb.Append(" ");
            if (np.FirstName != null && np.FirstName.Length > 0)
                sb.Append(np.FirstName[0]);
            sb.Append(".");
            if (np.MiddleName != null && np.MiddleName.Length > 0)
                sb.Append(np.MiddleName[0]);
            sb.Append(".");
            return sb.ToString();
        }

        #endregion

        public static void CopyFromTo(INaturalPerson from, INaturalPerson to)
        {
            // SubjectUtil runs first, so where both calls set the same property the target keeps
            // the value from the second call.
            SubjectUtil.CopyFromTo(from, to);
            // The casts select the INaturalPersonName overload; without them the call would
            // resolve back to this method and recurse.
            CopyFromTo((INaturalPersonName)from, (INaturalPersonName)to);
        }

        public static void CopyFromTo(INaturalPersonName from, INaturalPersonName to)
        {
            ICustomFields cfFrom = from as ICustomFields;
            ICustomFields cfTo = to as ICustomFields;
            if (cfFrom != null && cfTo != null)
            {
                // The target's custom-field list is cleared and refilled with the source's
                // entries.
                CustomFieldsUtil.CopyFromTo(cfFrom,  cfTo);
            }

            IPerformer perfFrom = from as IPerformer;
            IPerformer perfTo = to as IPerformer;
            if (perfTo != null && perfFrom != null)
            {
                perfTo.IsPerformer = perfFrom.IsPerformer;
            }

            IAdditionalDataNaturalPerson extFrom = from as IAdditionalDataNaturalPerson;
            IAdditionalDataNaturalPerson extTo = to as IAdditionalDataNaturalPerson;
            if (extFrom != null && extTo != null)
            {
                // Only DocumentBase and Position of the chief are copied, and both Chief objects
                // must be non-null whenever both objects implement this interface.
                extTo.Chief.DocumentBase = extFrom.Chief.DocumentBase;
                extTo.Chief.Position = extFrom.Chief.Position;
            }
            // The three name parts are copied unconditionally, null values included.
            to.FirstName = from.FirstName;
            to.LastName = from.LastName;
            to.MiddleName = from.MiddleName;

            IBorn npFrom = from as IBorn;
            IBorn npTo = to as IBorn;
            if (npFrom != null && npTo != null)
            {
                npTo.BirthDate = npFrom.BirthDate;
                npTo.BirthPlace = npFrom.BirthPlace;
            }

            IEmployee e4From = from as IEmployee;
            IEmployee e4To = to as IEmployee;
            if (e4From != null && e4To != null)
            {
                // This Position is the employment position, separate from the Chief.Position
                // copied above.
                e4To.Organization = e4From.Organization;
                e4To.Position = e4From.Position;
            }

            INaturalPersonPassported e1 = from as INaturalPersonPassported;
            INaturalPersonPassported e2 = to as INaturalPersonPassported;
            if (e1 != null && e2 != null)
            {
                INaturalPersonPassportInfo pFrom = e1.Passport;
                INaturalPersonPassportInfo pTo = e2.Passport;
                // Passport fields are copied only when both passport objects already exist; a
                // missing target passport is not created.
                if (pFrom != null && pTo != null) PassportInfoUtil.CopyFromTo(pFrom, pTo);
            }
            IRussianTaxInfo rtFrom = from as IRussianTaxInfo;
            IRussianTaxInfo rtTo = to as IRussianTaxInfo;
            // Only INN is copied for natural persons; the other codes that RussianTaxInfoUtil
            // handles keep their target values.
            if (rtFrom != null && rtTo != null) rtTo.INN = rtFrom.INN;
        }

        #region ReadFromXml
        /// <summary>
        /// Reads forward from the current position and returns on the first NaturalPerson end tag
        /// or at the end of input; properties with no matching element keep their current values.
        /// </summary>
        public static void ReadFromXml(XmlReader reader, INaturalPerson np)
        {
            // With full addresses, Address fills LegalAddress, AddressPost fills fap.Address and
            // AddressFact fills RealAddress; otherwise only Address is read, into np.Address.
            IFullAddressed fap = np as IFullAddressed;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        // Elements with no content are skipped, so null or empty values written by
                        // WriteFieldsToXml leave the property unchanged on reading.
                        if (reader.IsEmptyElement)
                            break;
                        // Each value branch advances one node and takes it only if it is a Text
                        // node; CDATA or a child element leaves the property unchanged.
                        if ("Note" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                np.Note = reader.Value;
                        }
                        else if ("FirstName" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                np.FirstName = reader.Value;
                        }
                        else if ("MiddleName" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                np.MiddleName = reader.Value;
                        }
                        else if ("LastName" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                np.LastName = reader.Value;
                        }
                        else if ("Address" == reader.Name)
                        {
                            AddressUtil.ReadFromXml(reader,
                                fap == null ? np.Address : fap.LegalAddress, "Address");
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
                                np.Email = reader.Value;
                        }
                        //Сведения о рождении
                        else if ("BirthPlace" == reader.Name)
                        {
                            // The birth, tax, passport and employment branches cast np directly to
                            // IAdditionalDataNaturalPerson, which throws InvalidCastException when
                            // np lacks it; the passport and Under branches also need Passport or
                            // Chief to be non-null.
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).BirthPlace = reader.Value;
                        }
                        else if ("BirthDate" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                DateTime dt;
                                // Text that does not parse is ignored and the previous date kept.
                                // TryParse uses the current culture, like the ToString in
                                // WriteFieldsToXml, so text written under another culture may not
                                // parse here.
                                if (DateTime.TryParse(reader.Value, out dt))
                                {
                                    ((IAdditionalDataNaturalPerson)np).BirthDate = dt;
                                }
                            }
                        }
                        //Паспорт
                        else if ("INN" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).INN = reader.Value;
                        }
                        else if ("PassportSeries" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Passport.Series = reader.Value;
                        }
                        else if ("PassportNumber" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Passport.Number = reader.Value;
                        }
                        else if ("PassportGiven" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Passport.WhoIssued = reader.Value;
                        }
                        else if ("PassportDate" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                DateTime dt;
                                if (DateTime.TryParse(reader.Value, out dt))
                                {
                                    ((IAdditionalDataNaturalPerson)np).Passport.DateOfIssuance = dt;
                                }
                            }
                        }
                        //Место работы
                        else if ("Organization" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Organization = reader.Value;
                        }
                        else if ("Position" == reader.Name)
                        {
                            // Position maps to the employment position; of the chief only
                            // DocumentBase is read from XML, through the Under element.
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Position = reader.Value;
                        }
                        else if ("Under" == reader.Name)
                        {
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                                ((IAdditionalDataNaturalPerson)np).Chief.DocumentBase = reader.Value;
                        }
                        else if ("Phone" == reader.Name)
                        {
                            // The direct cast to IPhoned throws when np lacks that interface,
                            // whereas WriteFieldsToXml writes Phone only for IPhoned objects.
                            if (reader.Read() && reader.NodeType == XmlNodeType.Text)
                            {
                                ((IPhoned)np).Phone = reader.Value;
                            }
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Only a closing NaturalPerson tag ends the read; end tags of child
                        // elements are passed over.
                        if (XmlElementName == reader.Name)
                            return;
                        break;
                }
            }
        }
        #endregion

        #region WriteToXml
        public static void WriteToXml(XmlWriter writer, INaturalPerson np)
        {
            writer.WriteStartElement(XmlElementName);
            // WriteFieldsToXml can also be called alone to place the same children inside another
            // element.
            WriteFieldsToXml(writer, np);
            writer.WriteEndElement();
        }
        public static void WriteFieldsToXml(XmlWriter writer, INaturalPerson np)
        {
            // Written in LastName, MiddleName, FirstName order; ReadFromXml matches by element
            // name, so the order does not matter when reading.
            writer.WriteElementString("LastName", np.LastName);
            writer.WriteElementString("MiddleName", np.MiddleName);
            writer.WriteElementString("FirstName", np.FirstName);
            ISubject subject = np as ISubject;
            if (subject != null)
            {
                SubjectUtil.WriteFieldsToXml(writer, subject);
            }
            IPhoned phoned = np as IPhoned;
            if (phoned != null)
            {
                writer.WriteElementString("Phone", phoned.Phone);
            }

            IAdditionalDataNaturalPerson ind = np as IAdditionalDataNaturalPerson;
            if (ind != null)
            {
                writer.WriteElementString("BirthPlace", ind.BirthPlace);
                // Dates are written with ToString under the current culture and read back with
                // TryParse.
                writer.WriteElementString("BirthDate", ind.BirthDate.ToString());
                writer.WriteElementString("INN", ind.INN);
                // Passport and Chief must be non-null whenever ind is, since their properties are
                // read without a check.
                writer.WriteElementString("PassportSeries", ind.Passport.Series);
                writer.WriteElementString("PassportNumber", ind.Passport.Number);
                writer.WriteElementString("PassportGiven", ind.Passport.WhoIssued);
                writer.WriteElementString("PassportDate", ind.Passport.DateOfIssuance.ToString());
                writer.WriteElementString("Organization", ind.Organization);
                writer.WriteElementString("Position", ind.Position);
                writer.WriteElementString("Under", ind.Chief.DocumentBase);
            }
        }
        #endregion
    }
}
