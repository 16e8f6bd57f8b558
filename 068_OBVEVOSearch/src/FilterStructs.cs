/*
 * Declares the managed layouts that IFilter text extraction fills in (chunk descriptors and the
 * property each chunk belongs to), plus the enum that sorts search hits into display groups.
 * PROPSPEC and FULLPROPSPEC identify a property, STAT_CHUNK embeds a FULLPROPSPEC, and the two
 * chunk enums give a chunk's break kind and content flags.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace OBVEVO.Search
{
    /// <summary>
    /// Explicit layout makes propid and lpwstr overlap at offset 4, as in a union, so ulKind
    /// decides which of the two is meaningful to read.
    /// </summary>
    [StructLayout(LayoutKind.Explicit)]
    public struct PROPSPEC
    {    
        [FieldOffset(0x0)]
        public int ulKind;

        [FieldOffset(0x4)]
        public int propid;

        [FieldOffset(0x4)]
        public IntPtr lpwstr;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct FULLPROPSPEC
    {
        public Guid guidPropSet;
        public PROPSPEC psProperty;   
    }

    public enum CHUNKSTATE : int
    {
        /// <summary>
        /// Powers of two, so the values can be combined as bits to say whether a chunk carries
        /// text, a value, or a value owned by the filter.
        /// </summary>
        CHUNK_TEXT = 0x1,
        CHUNK_VALUE = 0x2,
        CHUNK_FILTER_OWNED_VALUE = 0x4
    }

    public enum CHUNK_BREAKTYPE : int
    {
        CHUNK_NO_BREAK,
        CHUNK_EOW,
        CHUNK_EOS,
        CHUNK_EOP,
        CHUNK_EOC
    }

    [StructLayout(LayoutKind.Sequential)]    
    public struct STAT_CHUNK
    {
        public int idChunk;
        /// <summary>
        /// The U4 marshalling keeps each enum field four bytes wide, so the struct matches the
        /// native layout field for field.
        /// </summary>
        [MarshalAs(UnmanagedType.U4)]
        public CHUNK_BREAKTYPE breakType;
        [MarshalAs(UnmanagedType.U4)]
        public CHUNKSTATE flags;
        public int locale;
        public FULLPROPSPEC attribute;
        public int idChunkSource;
        /// <summary>
        /// Start and length, in characters, of this chunk's span within the chunk named by
        /// idChunkSource.
        /// </summary>
        public int cwcStartSource;
        public int cwcLenSource;
    }

    /// <summary>
    /// Stored in a byte, and each member's Description holds its display caption. The 21 concrete
    /// groups run from 0 to 20, while All and Top sit apart at 100 and 101.
    /// </summary>
    public enum SearchResultGroup : byte
    {
        [Description("Документы")]
        Documents,
        [Description("Папки")]
        Folders,
        [Description("Контрагенты")]
        Contacts,
        [Description("Управляющие")]
        Manager,
        [Description("Мероприятия")]
        Action,
        [Description("Процедуры")]
        Procedure,
        [Description("Аналитикс")]
        Analytics,
        [Description("Входящая корреспонденция")]
        MailIn,
        [Description("Исходящая корреспонденция")]
        MailOut,
        [Description("Конкурсная масса")]
        Item,
        [Description("Шаблоны документов")]
        DocTemplate,
        [Description("Реестр кредиторов")]
        Registry,
        [Description("Текущие требования")]
        CurrRegistry,
        [Description("Анализ")]
        Finanalyze,
        [Description("Договоры")]
        Agreement,
        [Description("Приказы")]
        Order,
        [Description("Прочие документы")]
        OtherDoc,
        [Description("Счета")]
        Account,
        [Description("Доходы/Расходы")]
        Transaction,
        [Description("Перенос средств")]
        Transfer,
        [Description("Собрания")]
        Assembly,
        [Description("Все")]
        All = 100,
        [Description("Наилучшее совпадение")]
        Top = 101,
    }
}
