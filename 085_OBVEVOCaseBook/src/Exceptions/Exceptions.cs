using System;
using System.Collections.Generic;
using System.Net;
using System.Xml.Schema;


namespace OBVEVO.CaseBook.Exceptions
{
    /// <summary>
    /// Исключение для неудавшегося HTTP-запроса 
    /// </summary>
    public class BadResponseException : Exception
    {
        /// <summary>
        /// HTTP-код ответа
        /// </summary>
        public HttpStatusCode status;

        /// <summary>
        /// Тело ответа
        /// </summary>
        public String responce_body;
        /// <summary>
        /// The status and raw response body travel with the exception so handlers can inspect them
        /// without reading the response again.
        /// </summary>
        public BadResponseException(string text, HttpStatusCode s, String b):base(text)
        {
            status = s;
            responce_body = b;
        }
        public BadResponseException(string text, HttpStatusCode s, String b, Exception e) : base(text, e)
        {
            status = s;
            responce_body = b;
        }        
    }


    /// <summary>
    /// Исключение, выброшенное во время валидации xml-файла
    /// </summary>
    public class XmlValidateException : ApplicationException
    {
        /// <summary>
        /// Исключение прбивания схемы
        /// </summary>
        public XmlSchemaException ValidationException { get; private set; }

        /// <summary>
        /// Имя элемента, при валидации которого возник конфликт
        /// </summary>
        public string ElementName { get; private set; }

        /// <summary>Исключение, выброшенное во время валидации xml-файла</summary>
        /// <param name="message">Текст исключения</param>
        /// <param name="elementName">Имя элемента</param>
        /// <param name="validateException">Первопричина исключения</param>
        public XmlValidateException(string message, string elementName, XmlSchemaException validateException)
            : base(message, validateException)
        {
            // The schema exception is kept both as InnerException and in this property, so callers
            // can use either.
            ValidationException = validateException;
            ElementName = elementName;
        }
    }

    public class XmlValidationResultException : ApplicationException
    {
        /// <summary>
        /// Ошибки валидации в переданном 
        /// </summary>
        public IEnumerable<XmlValidateException> Errors { get; set; }

        /// <summary>
        /// Collects per-element failures so that all validation errors can be reported together
        /// instead of stopping at the first.
        /// </summary>
        public XmlValidationResultException(string text, IEnumerable<XmlValidateException> xmlValidationErrors) : base(text)
        {
            Errors = xmlValidationErrors; 
        }
    }

}
