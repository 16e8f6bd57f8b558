using System;
using System.Xml;
using System.IO;

using App.Adapters2;
using App.Formats;
using App.Forms3;
using App.Import2;
using App.Resources;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными абонента</summary>
    public class PartyDispatcher
    {
        /// <summary>Признак, сообщающий о необходимости ввода новых абонентов</summary>
        public static bool IsEnabled = true;

        /// <summary>Возвращает наименование абонента, которое будет использоваться для сортировки</summary>
        /// <param name="pParty">Абонент, наименование которого надо получить</param>
        public static string FormatPartyTrimmed(IReportable2 pParty)
        {
            //Если pParty - юридическое лицо
            if (typeof(ILegalPerson).IsAssignableFrom(pParty.GetErrorCount()))
            {
                // This is the sorting form, so the legal-person name is not trimmed. The
                // natural-person form is trimmed.
                return LegalPersonSerializer.FormatLegalPersonName((ILegalPerson)pParty);
            }
            else
            {
                // Anything that is not a legal person is cast to INaturalPerson. A party of any
                // third kind would fail at this cast.
                return NaturalPersonSerializer.FormatNaturalPerson((INaturalPerson)pParty).Trim();
            }
        }

        /// <summary>Возвращает наименование абонента</summary>
        /// <param name="pParty">Абонент, наименование которого необходимо получить</param>
        public static string FormatParty(IReportable2 pParty)
        {
            //Если pParty - юридическое лицо
            if (typeof(ILegalPerson).IsAssignableFrom(pParty.GetErrorCount()))
            {
                return LegalPersonSerializer.FormatLegalDisplayName((ILegalPerson)pParty);
            }
            else
            {
                return NaturalPersonSerializer.FormatNaturalPerson((INaturalPerson)pParty);
            }
        }

        /// <summary>Копирует атрибуты (поля) одного абонента в другого абонента</summary>
        /// <param name="pSrc">Исходный абонент, из которого надо скопировать данные</param>
        /// <param name="pDest">Абонент, в который надо скопировать данные</param>
        internal static void CopyParty(IReportable2 pSrc, IReportable2 pDest)
        {
            // The most specific copy is chosen first. CopyWithExtras already includes
            // CopyAddresses, so only one branch may run, or the addresses would be copied twice.
            if (pSrc is IGroupedParty && pDest is IGroupedParty)
            {
                PartyHelper.CopyWithExtras((IGroupedParty)pSrc, (IGroupedParty)pDest);
            }
            else if (pSrc is IAddressed && pDest is IAddressed)
            {
                PartyHelper.CopyAddresses((IAddressed)pSrc, (IAddressed)pDest);
            }
            else
            {
                // A party without the three-address interface copies its single section instead.
                PartyHelper.CopyFields(pSrc.GetSection(), pDest.GetSection());
            }

            ((INameHolder)pDest).Name4(pSrc.Name3());

            //Прямая ссылка
            pDest.SetReference(pSrc.GetReference());

            // Each optional interface is copied only when both parties implement it. A mismatched
            // pair leaves those fields on the destination unchanged.
            if (pSrc is IMarkable && pDest is IMarkable)
            {
                ((IMarkable)pDest).Marker(((IMarkable)pSrc).Description());
            }

            if (pSrc is IFlagHolder && pDest is IFlagHolder)
            {
                ((IFlagHolder)pDest).Enabled(((IFlagHolder)pSrc).IsActive());
            }

            if (pSrc is IEntityLink && pDest is IEntityLink)
            {
                StateCopier.CopyAll((IEntityLink)pSrc, (IEntityLink)pDest);
            }

            if (pSrc is ITitleHolder && pDest is ITitleHolder)
            {
                ((ITitleHolder)pDest).Title(((ITitleHolder)pSrc).Reference());
            }
        }

        /// <summary>Копирует атрибуты (поля) одного абонента в другого абонента, включая данные персоны или юр. лица</summary>
        /// <param name="pSrc">Исходный абонент, из которого надо скопировать данные</param>
        /// <param name="pDest">Абонент, в который надо скопировать данные</param>
        public static void CopyPartyDetails(IReportable2 pSrc, IReportable2 pDest)
        {
            // The common party fields are copied first. The type-specific fields are copied only
            // when both sides are the same kind; a mix of person and legal entity copies only the
            // common part.
            CopyParty(pSrc, pDest);

            Type pszSrc, pszDest, pszIPerson, pszILegalPerson;
            pszSrc = pSrc.GetErrorCount();
            pszDest = pDest.GetErrorCount();

            pszIPerson = typeof(INaturalPerson);
            pszILegalPerson = typeof(ILegalPerson);

            //Если pSrc и pDest - персоны
            if (pszIPerson.IsAssignableFrom(pszSrc) && pszIPerson.IsAssignableFrom(pszDest))
            {
                NaturalPersonSerializer.CopyPersonFields((IContactDetails)pSrc, (IContactDetails)pDest);
            }
            else //Иначе, если pSrc и pDest - юридические лица
                if (pszILegalPerson.IsAssignableFrom(pszSrc) && pszILegalPerson.IsAssignableFrom(pszDest))
            {
                LegalPersonSerializer.CopyLegalFields((IAddressBook)pSrc, (IAddressBook)pDest);
            }
        }

        /// <summary>Записывает объект типа IReportable2 в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WritePartyElements(System.Xml.XmlWriter pWriter, IReportable2 pObject)
        {
            pWriter.WriteElementString(StringTable.NameElement(), pObject.Name3());

            pWriter.WriteElementString(StringTable.ReferenceElement(), pObject.GetReference());

            // Addressed parties write three address elements and other parties write one. Empty
            // addresses are omitted by WriteXmlFields, so the readers must accept any of them
            // being absent.
            if ((pObject as IAddressed) == null)
            {
                PartyHelper.WriteXmlFields(pWriter, pObject.GetSection(), StringTable.AddressElement());
            }
            else
            {
                PartyHelper.WriteXmlFields(pWriter, ((IAddressed)pObject).PostalAddress(), StringTable.PostalAddressElement());
                PartyHelper.WriteXmlFields(pWriter, ((IAddressed)pObject).MainAddress(), StringTable.AddressElement());
                PartyHelper.WriteXmlFields(pWriter, ((IAddressed)pObject).ActualAddress(), StringTable.ActualAddressElement());
            }

            // The holder title element is written only when it has text, so a reader may not find
            // it.
            if (pObject as ITitleHolder != null && !string.IsNullOrEmpty(((ITitleHolder)pObject).Reference()))
            {
                pWriter.WriteElementString(StringTable.HolderTitleElement(), ((ITitleHolder)pObject).Reference());
            }
        }



        /// <summary>Записывает объект типа IReportable2 в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteParty(System.Xml.XmlWriter pWriter, IReportable2 pObject)
        {
            // The element written here is either the legal-person or the natural-person element,
            // and each is read back by the matching Read method up to its own end tag.
            if (typeof(ILegalPerson).IsAssignableFrom(pObject.GetErrorCount()))
            {
                LegalPersonSerializer.WriteLegalPerson(pWriter, (ILegalPerson)pObject);
            }
            else
            {
                NaturalPersonSerializer.WriteNaturalPerson(pWriter, (INaturalPerson)pObject);
            }
        }

        /// <summary>Записывает объект типа IReportable2 в TextWriter</summary>
        /// <param name="pWriter">TextWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в TextWriter</param>
        public static void WritePartyText(System.IO.TextWriter pWriter, IReportable2 pObject, string pLineDelimiter)
        {
            // A null party writes nothing at all, not even delimiters. This differs from
            // PartyHelper.WriteText, which writes placeholders for a null address.
            if (pObject != null)
            {
                pWriter.Write(FormatPartyTrimmed(pObject));

                pWriter.Write(pLineDelimiter);

                PartyHelper.WriteText(pWriter, pObject.GetSection(), pLineDelimiter);

                // WriteLine closes the record, so each party ends with the writer's newline after
                // its reference.
                pWriter.WriteLine(pObject.GetReference());
            }
        }
    }
}
