using System;
using System.Collections;

namespace OBVEVO.Reports.CS.ReportLib 
{
	/// <summary>
	/// Фабрика содержит реестр элементов,
	/// а также известна как абстрактная фабрика.
	/// </summary>
	public sealed class ElementFactory : IElementFactory 
	{
		
		/// <summary>
		/// Реестр элементов
		/// </summary>
		private Hashtable _elements;

		/// <summary>
		/// Фабрика элементов
		/// </summary>
		private ElementFactory()
		{
			_elements = new Hashtable();
		}

		/// <summary>
        /// Выполняем регистрацию элемента.
		/// </summary>
        /// <param name="key">Ключ элемента</param>
        /// <param name="elementType">Тип элемента</param>
        public void Register(string key, Type elementType) 
		{
            // Keys are stored in lower case, so lookups ignore case.
            _elements[key.ToLower()] = elementType;
		}

		/// <summary>
		/// Фабричный метод. Производит экземпляр элемента.
		/// </summary>
        /// <param name="key">Ключ элемента</param>
        public IElement Produce(string key) 
		{
            // An unregistered key passes a null type to CreateInstance, which throws
            // ArgumentNullException. Document.InitElements catches that exception to skip the
            // element.
            return (IElement) Activator.CreateInstance((Type)_elements[key.ToLower()]);
		}
    
        /// <summary>
        /// Возвращаем экземпляр фабрики элементов
        /// </summary>
        public static readonly ElementFactory TheInstance = new ElementFactory();
        
    }
}
