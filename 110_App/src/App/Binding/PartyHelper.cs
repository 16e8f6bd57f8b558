/*
 * Handles the address records (IPartyRecord) that parties carry. Code, category and title are
 * reached through INameFields and content through IContentLink. It copies and compares these four
 * fields and copies the main, postal and actual addresses of parties that have all three. It also
 * reads and writes one address as a named XML element, writes it as delimited text, and joins its
 * present parts into display strings in several orders. PartyDispatcher and both person
 * serializers call these methods, and reader and writer share the StringTable element names, so
 * every field the writer emits is read back into the same field.
 */
using System;
using System.Linq;
using System.Xml;
using System.Text;
using System.IO;

using App.Adapters2;
using App.Formats;
using App.Forms3;
using App.Grid;
using App.Resources;
using Contracts.Mapping;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает выполнять операции с данными адреса</summary>
    public class PartyHelper
    {

        /// <summary>Копирует атрибуты (поля) одного адреса в другой адрес</summary>
        /// <param name="pSrc">Исходный адрес, из которого надо скопировать данные</param>
        /// <param name="pDest">Адрес, в который надо скопировать данные</param>
        public static void CopyFields(IPartyRecord pSrc, IPartyRecord pDest)
        {
            ((INameFields)pDest).Title(((INameFields)pSrc).Title());
            ((INameFields)pDest).Category(((INameFields)pSrc).Category());
            ((IContentLink)pDest).Content(((IContentLink)pSrc).Content());
            ((INameFields)pDest).Code(((INameFields)pSrc).Code());
        }

        /// <summary>Сравнивает атрибуты (поля) одного адреса с другим адресом</summary>
        /// <param name="pSrc">Адрес, атрибуты которого надо сравнить</param>
        /// <param name="pDest">Адрес, с которым надо сравнить</param>
        public static bool FieldsEqual(IPartyRecord pSrc, IPartyRecord pDest)
        {
            // The getters return strings, so == compares values ordinally and case-sensitively,
            // and two nulls count as equal. All four fields must match for true.
            return (((INameFields)pSrc).Title() == ((INameFields)pDest).Title())
                && (((INameFields)pSrc).Category() == ((INameFields)pDest).Category())
                && (((IContentLink)pSrc).Content() == ((IContentLink)pDest).Content())
                && (((INameFields)pSrc).Code() == ((INameFields)pDest).Code());
        }

        /// <summary>Копирует атрибуты (поля) одного объекта в другой объект</summary>
        /// <param name="pSrc">Исходный объект, из которого надо скопировать данные</param>
        /// <param name="pDest">Объект, в который надо скопировать данные</param>
        public static void CopyWithExtras(IGroupedParty pSrc, IGroupedParty pDest)
        {
            // Copies the secondary slot kind first, then CopyPartyBase copies the slot kind and
            // all three addresses.
            pDest.SecondarySlotKind(pSrc.SecondarySlotKind());

            CopyPartyBase((IContactBase)pSrc, (IContactBase)pDest);
        }

        /// <summary>Копирует атрибуты (поля) одного объекта в другой объект</summary>
        /// <param name="pSrc">Исходный объект, из которого надо скопировать данные</param>
        /// <param name="pDest">Объект, в который надо скопировать данные</param>
        public static void CopyPartyBase(IContactBase pSrc, IContactBase pDest)
        {
            // SlotKind receives the source's Finish value. The casts to IContactBase here and to
            // IAddressed on the next line throw InvalidCastException if the objects lack them.
            pDest.SlotKind(pSrc.Finish());
            CopyAddresses((IAddressed)pSrc, (IAddressed)pDest);
        }

        /// <summary>Копирует адреса одного объекта в другой объект</summary>
        /// <param name="pSrc">Исходный объект, из которого надо скопировать данные</param>
        /// <param name="pDest">Объект, в который надо скопировать данные</param>
        public static void CopyAddresses(IAddressed pSrc, IAddressed pDest)
        {
            // CopyFields writes into the destination's existing address objects, so all six
            // address getters must return non-null objects.
            CopyFields(pSrc.MainAddress(), pDest.MainAddress());
            CopyFields(pSrc.PostalAddress(), pDest.PostalAddress());
            CopyFields(pSrc.ActualAddress(), pDest.ActualAddress());
        }

        /// <summary>Загружает объект типа IPartyRecord из XmlReader</summary>
        /// <param name="pReader">XmlReader, из которого надо загрузить объект</param>
        /// <param name="pObject">Объект, который необходимо загрузить из XmlReader</param>
        public static void ReadXmlFields(XmlReader pReader, IPartyRecord pObject, string pRootName)
        {
            // The reader is expected to sit on the opening pRootName element. The loop consumes
            // its children in any order, ignores unrecognised ones, and stops on the matching end
            // element, leaving the reader there for the caller's loop. For example, an element
            // holding only code 1 and title T sets Code to "1" and Title to "T" and leaves content
            // and category unchanged.
            while (pReader.Read())
            {
                if (pReader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (StringTable.CodeElement() == pReader.Name)
                    {
                        // A value is stored only when the next node is text; an element with no
                        // text leaves the field unchanged.
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((INameFields)pObject).Code(pReader.Value);
                        }
                    }
                    else if (StringTable.ContentElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((IContentLink)pObject).Content(pReader.Value);
                        }
                    }
                    else if (StringTable.CategoryElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((INameFields)pObject).Category(pReader.Value);
                        }
                    }
                    else if (StringTable.TitleElement() == pReader.Name)
                    {
                        if (pReader.Read() && pReader.NodeType == System.Xml.XmlNodeType.Text)
                        {
                            ((INameFields)pObject).Title(pReader.Value);
                        }
                    }
                }
                else if (pReader.NodeType == System.Xml.XmlNodeType.EndElement)
                {
                    // Stops at the closing tag whose name is pRootName, which is the name the
                    // caller matched to dispatch here.
                    if (pRootName == pReader.Name)
                    {
                        break;
                    }
                }
            }
        }

        /// <summary>Записывает объект типа IPartyRecord в XmlWriter</summary>
        /// <param name="pWriter">XmlWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в XmlWriter</param>
        public static void WriteXmlFields(XmlWriter pWriter, IPartyRecord pObject, string pRootName)
        {
            // A null record writes nothing at all.
            if (pObject != null)
            {
                // A field counts as present when it is neither null nor equal to
                // StringTable.EmptyValue(). Only present fields are written.
                bool bWriteCode = ((INameFields)pObject).Code() != null && ((INameFields)pObject).Code() != StringTable.EmptyValue();
                bool bWriteContent = ((IContentLink)pObject).Content() != null && ((IContentLink)pObject).Content() != StringTable.EmptyValue();
                bool bWriteCategory = ((INameFields)pObject).Category() != null && ((INameFields)pObject).Category() != StringTable.EmptyValue();
                bool bWriteTitle = ((INameFields)pObject).Title() != null && ((INameFields)pObject).Title() != StringTable.EmptyValue();

                // When no field is present no element is written, so reading the file back leaves
                // the target address untouched.
                if (bWriteCode || bWriteContent || bWriteCategory || bWriteTitle)
                {
                    pWriter.WriteStartElement(pRootName);

                    // The child order is code, content, category, title; ReadXmlFields does not
                    // depend on it.
                    if (bWriteCode)
                    {
                        pWriter.WriteElementString(StringTable.CodeElement(), ((INameFields)pObject).Code());
                    }

                    if (bWriteContent)
                    {
                        pWriter.WriteElementString(StringTable.ContentElement(), ((IContentLink)pObject).Content());
                    }

                    if (bWriteCategory)
                    {
                        pWriter.WriteElementString(StringTable.CategoryElement(), ((INameFields)pObject).Category());
                    }

                    if (bWriteTitle)
                    {
                        pWriter.WriteElementString(StringTable.TitleElement(), ((INameFields)pObject).Title());
                    }


                    pWriter.WriteEndElement();
                }
            }
        }

        /// <summary>Записывает объект типа IPartyRecord в TextWriter</summary>
        /// <param name="pWriter">TextWriter, в который надо записать данные</param>
        /// <param name="pObject">Объект, который надо записать в TextWriter</param>
        public static void WriteText(TextWriter pWriter, IPartyRecord pObject, string pLineDelimiter)
        {
            // Two delimiters keep the column count equal to the non-null path. That path also
            // writes two: one after the code and one after the address line.
            if (pObject == null)
            {
                pWriter.Write(pLineDelimiter);

                pWriter.Write(pLineDelimiter);

                return;
            }

            pWriter.Write(((INameFields)pObject).Code());
            pWriter.Write(pLineDelimiter);
            // Content, category and title are format arguments 0, 1 and 2. Trim removes commas and
            // spaces only at both ends, so ", X," becomes "X" while separators between parts stay.
            pWriter.Write(string.Format(StringTable.AddressLineFormat()
                , ((IContentLink)pObject).Content(), ((INameFields)pObject).Category(), ((INameFields)pObject).Title()).Trim(new char[] { ',', ' ' }));
            pWriter.Write(pLineDelimiter);
        }

        /// <summary>
        /// Appends category and then title, skipping any part equal to EmptyValue. LocalText487
        /// goes in front of a part only when the builder already holds text, so the result never
        /// starts with a separator.
        /// </summary>
        private static void AppendCategoryAndTitle(IPartyRecord pAddress, System.Text.StringBuilder pStrBld)
        {
            string s = ((INameFields)pAddress).Category();
            if (s != StringTable.EmptyValue())
            {
                if (pStrBld.Length != 0)
                    pStrBld.Append(StringTable.LocalText487());
                pStrBld.Append(s);
            }

            string s1 = ((INameFields)pAddress).Title();
            if (s1 != StringTable.EmptyValue())
            {
                if (pStrBld.Length != 0)
                    pStrBld.Append(StringTable.LocalText487());
                pStrBld.Append(s1);
            }
        }

        /// <summary>
        /// Same rule as AppendCategoryAndTitle with title before category; only BuildShortName uses
        /// this order.
        /// </summary>
        private static void AppendTitleAndCategory(IPartyRecord pAddress, System.Text.StringBuilder pStrBld)
        {
            string s = ((INameFields)pAddress).Title();
            if (s != StringTable.EmptyValue())
            {
                if (pStrBld.Length != 0)
                    pStrBld.Append(StringTable.LocalText487());
                pStrBld.Append(s);
            }

            string s1 = ((INameFields)pAddress).Category();
            if (s1 != StringTable.EmptyValue())
            {
                if (pStrBld.Length != 0)
                    pStrBld.Append(StringTable.LocalText487());
                pStrBld.Append(s1);
            }
        }

        /// <summary>Возвращает строку с представлением адресных составляющих</summary>
        public static string BuildFullName(IPartyRecord pAddress)
        {
            System.Text.StringBuilder strBld = new StringBuilder();

            // Content comes first, with no separator because the builder is still empty, followed
            // by category and title. For example, Content "C", Category equal to EmptyValue and
            // Title "T" give "C" + separator + "T".
            string s = ((IContentLink)pAddress).Content();
            if (s != StringTable.EmptyValue())
            {
                strBld.Append(s);
            }
            
            AppendCategoryAndTitle(pAddress, strBld);

            return strBld.ToString();
        }

        /// <summary>Возвращает строку с представлением адресных составляющих</summary>
        public static string BuildDisplayName(IPartyRecord pAddress)
        {
            System.Text.StringBuilder strBld = new StringBuilder();

            // The order is code, content, category, title. For example, Code "1", Content equal to
            // EmptyValue, Category "K" and Title "T" give "1" + separator + "K" + separator + "T".
            string s = ((INameFields)pAddress).Code();
            if (s != StringTable.EmptyValue())
            {
                strBld.Append(s);
            }

            s = ((IContentLink)pAddress).Content();
            if (s != StringTable.EmptyValue())
            {
                if (strBld.Length != 0)
                    strBld.Append(StringTable.LocalText487());
                strBld.Append(s);
            }

            AppendCategoryAndTitle(pAddress, strBld);

            return strBld.ToString();
        }

        /// <summary>Возвращает строку с представлением адресных составляющих в обратном порядке</summary>
        public static string BuildReversedName(IPartyRecord pAddress)
        {
            System.Text.StringBuilder strBld = new StringBuilder();

            // The order is category, title, content, code. The helper keeps category before title,
            // so the result is not an exact mirror of BuildDisplayName.
            AppendCategoryAndTitle(pAddress, strBld);

            string s = ((IContentLink)pAddress).Content();
            if (s != StringTable.EmptyValue())
            {
                if (strBld.Length != 0)
                    strBld.Append(StringTable.LocalText487());
                strBld.Append(s);
            }

            s = ((INameFields)pAddress).Code();
            if (s != StringTable.EmptyValue())
            {
                if (strBld.Length != 0)
                    strBld.Append(StringTable.LocalText487());
                strBld.Append(s);
            }

            return strBld.ToString();
        }

        /// <summary>Возвращает строку с сокращенным представлением адресных составляющих</summary>
        public static string BuildShortName(IPartyRecord pAddress)
        {
            System.Text.StringBuilder strBld = new StringBuilder();

            // The order is title, category, content, and the code is left out entirely.
            AppendTitleAndCategory(pAddress, strBld);

            string s = ((IContentLink)pAddress).Content();
            if (s != StringTable.EmptyValue())
            {
                if (strBld.Length != 0)
                    strBld.Append(StringTable.LocalText487());
                strBld.Append(s);
            }

            return strBld.ToString();
        }
    }
}
