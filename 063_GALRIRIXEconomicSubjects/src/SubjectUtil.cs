/*
 * Copies, serializes and names subjects, choosing what to do from the optional interfaces a
 * subject implements and from its Type property. CopyFromTo first copies the shared fields through
 * CopyFromToEm, then copies name fields only when both sides are natural persons or both are legal
 * persons. Optional parts such as phone, sender flag, numbering settings and blocker are copied
 * only when both sides implement the matching interface. The XML, CSV and name methods pass the
 * subject to the legal or natural person helper by its Type, treating anything not legal as
 * natural.
 */
using System;

using GALRIRIX.Economic.Import;
using System.Xml;
using System.IO;

namespace GALRIRIX.Economic.Subjects
{
    public class SubjectUtil
    {
        internal static void CopyFromToEm(ISubject fromEm, ISubject toEm)
        {
            // Addresses are copied through the richest interface both sides share: notify/default
            // addressed, then full addressed with three addresses, otherwise only the single
            // Address.
            IFullDefNotifyAddressed fnaFrom = fromEm as IFullDefNotifyAddressed;
            IFullDefNotifyAddressed fnaTo = toEm as IFullDefNotifyAddressed;
            if (fnaFrom != null && fnaTo != null)
            {
                AddressUtil.CopyFromTo(fnaFrom, fnaTo);
            }
            else
            {
                IFullAddressed faFrom = fromEm as IFullAddressed;
                IFullAddressed faTo = toEm as IFullAddressed;
                if (faFrom != null && faTo != null)
                {
                    AddressUtil.CopyFromTo(faFrom, faTo);
                }
                else
                {
                    AddressUtil.CopyFromTo(fromEm.Address, toEm.Address);
                }
            }
            // Note and email are copied on every call, whatever interfaces the subjects implement.
            toEm.Note = fromEm.Note;
            toEm.Email = fromEm.Email;
            IPhoned phFrom = fromEm as IPhoned;
            IPhoned phTo = toEm as IPhoned;
            if (phFrom != null && phTo != null)
            {
                phTo.Phone = phFrom.Phone;
            }

            ISenderable sndFrom = fromEm as ISenderable;
            ISenderable sndTo = toEm as ISenderable;
            if (sndFrom != null && sndTo != null)
            {
                sndTo.IsSender = sndFrom.IsSender;
            }
            IFullNumberingSettings nsfFrom = fromEm as IFullNumberingSettings;
            IFullNumberingSettings nsfTo = toEm as IFullNumberingSettings;
            if (nsfFrom != null && nsfTo != null)
            {
                NumberingSettingsUtil.CopyFromTo(nsfFrom, nsfTo);
            }

            IBlocked blFrom = fromEm as IBlocked;
            IBlocked blTo = toEm as IBlocked;
            if (blFrom != null && blTo != null)
            {
                blTo.Blocker = blFrom.Blocker;
            }
        } //CopyFromToEm()

        public static void CopyFromTo(ISubject from, ISubject to)
        {
            CopyFromToEm(from, to);

            Type fromType = from.Type;
            Type toType = to.Type;

            Type naturalType = typeof(INaturalPerson);
            Type legalType = typeof(ILegalPerson);

            // When the two subjects are of different kinds, neither branch runs and only the
            // shared fields are copied.
            if (naturalType.IsAssignableFrom(fromType) && naturalType.IsAssignableFrom(toType))
            {
                NaturalPersonUtil.CopyFromTo(from as INaturalPersonName, to as INaturalPersonName);
            }
            else if (legalType.IsAssignableFrom(fromType) && legalType.IsAssignableFrom(toType))
            {
                LegalPersonUtil.CopyFromTo(from as ILegalPersonName, to as ILegalPersonName);
            }
        }
        
        public static void WriteFieldsToXml(XmlWriter writer, ISubject em)
        {
            // Note and Email are written on every call, even when empty.
            writer.WriteElementString("Note", em.Note);
            writer.WriteElementString("Email", em.Email);
            if (em is IFullAddressed)
            {
                IFullAddressed fa = (IFullAddressed)em;
                // For full-addressed subjects the post address goes under "AddressPost" and the
                // legal address under "Address", so "Address" holds the legal address here but the
                // only address in the other branch. Empty addresses are omitted.
                AddressUtil.WriteToXml(writer, fa.Address, "AddressPost");
                AddressUtil.WriteToXml(writer, fa.LegalAddress, "Address");
                AddressUtil.WriteToXml(writer, fa.RealAddress, "AddressFact");
            }
            else
            {
                AddressUtil.WriteToXml(writer, em.Address, "Address");
            }
            // The Blocker element appears only when the subject has a non-empty blocker.
            if (em is IBlocked && !String.IsNullOrEmpty(((IBlocked)em).Blocker))
            {
                writer.WriteElementString("Blocker", ((IBlocked)em).Blocker);
            }
        }
        
        public static void WriteToXml(XmlWriter writer, ISubject em)
        {
            // Anything whose Type is not a legal person is cast to INaturalPerson.
            if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
            {
                ILegalPerson lp = (ILegalPerson)em;
                LegalPersonUtil.WriteToXml(writer, lp);
            }
            else
            {
                INaturalPerson np = (INaturalPerson)em;
                NaturalPersonUtil.WriteToXml(writer, np);
            }
        }

        /// <summary>
        /// Writes one CSV line: name, splitter, zip, splitter, the rest of the address, splitter,
        /// then email and a line break. A null subject writes nothing, and only the single Address
        /// is used.
        /// </summary>
        public static void WriteToCsv(TextWriter writer, ISubject em, string csv_splitter)
        {
            if (em != null)
            {
                writer.Write(NameForList(em));
                writer.Write(csv_splitter);
                AddressUtil.WriteToCsv(writer, em.Address, csv_splitter);
                writer.WriteLine(em.Email);
            }
        }
        public static string NameForList(ISubject em)
        {
            if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
            {
                return LegalPersonUtil.NameForList((ILegalPerson)em);
            }
            else
            {
                // The natural person name is trimmed here but not in FullName, so the two can
                // differ by leading or trailing whitespace.
                return NaturalPersonUtil.NameForList((INaturalPerson)em).Trim();
            }

        }

        public static string FullName(ISubject em)
        {
            if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
            {
                return LegalPersonUtil.FullName((ILegalPerson)em);
            }
            else
            {
                return NaturalPersonUtil.NameForList((INaturalPerson)em);
            }

        }

        public static bool isFullAddressed = true;
    }
}
