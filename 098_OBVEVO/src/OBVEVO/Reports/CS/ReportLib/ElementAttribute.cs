using System;

namespace OBVEVO.Reports.CS.ReportLib
{
    /// <summary>
    /// Атрибут элемента, использующий те же теги, что и
    /// те, что используются в структуре XML
    /// </summary>
    [AttributeUsage(AttributeTargets.Field)]
    public class ElementAttribute : System.Attribute
    {
        /// <summary>
        /// Имя атрибута
        /// </summary>
        public string Name;

        /// <summary>
        /// Значение
        /// </summary>
        public object Value;
        
        /// <summary>
        /// Тег
        /// </summary>
        public object Tag = Type.Missing;

        /// <summary>
        /// Атрибут
        /// </summary>
        /// <param name="name">Ключ</param>
        /// <param name="ivalue">Значение</param>
        public ElementAttribute(string name, object ivalue)
        {
            Name = name;
            Value = ivalue;

        }

        /// <summary>
        /// Атрибут
        /// </summary>
        /// <param name="name">Ключ</param>
        /// <param name="ivalue">Значение</param>
        public ElementAttribute(string name, string ivalue)
        {
            Name = name;
            Value = ivalue;
        }
    }
}
