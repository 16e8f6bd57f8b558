#region Using

using System;
using System.Collections;


#endregion

namespace GALRIRIX.ReportLib
{
    /// <summary>
    /// фабрика, производящая элементы заданных классов по их идентификаторам
    /// </summary>
    public sealed class ElementFactory : IElementFactory
    {
        /// <summary>
        /// карта зарегестрированных типов элементов (имя элемента - сам класс)
        /// </summary>
        private Hashtable _elements;

        /// <summary>
        /// единственный глобальный экземпляр фабрики
        /// </summary>
        public readonly static ElementFactory TheInstance = new ElementFactory();

        /// <summary>
        /// скрытый конструктор
        /// </summary>
        private ElementFactory()
        {
            _elements = new Hashtable();
        }

        /// <summary>
        /// регистрирует класс 'elementType' под именем 'key'
        /// </summary>
        /// <param name="key">имя элемента</param>
        /// <param name="elementType">класс элемента</param>
        public void Register(string key, Type elementType)
        {
            // Keys are case-insensitive, because they are lower-cased here and in Produce.
            _elements[key.ToLower()] = elementType;
        }

        /// <summary>
        /// производит элемент с именем 'key'
        /// </summary>
        /// <param name="key">имя элемента</param>
        /// <returns>созданный элемент</returns>
        public IElement Produce(string key)
        {
            // An unknown key gives a null Type, and CreateInstance throws ArgumentNullException;
            // Document.InitElements relies on that exception to skip the id.
            return (IElement) Activator.CreateInstance(((Type) _elements[key.ToLower()]));
        }
    }
}
