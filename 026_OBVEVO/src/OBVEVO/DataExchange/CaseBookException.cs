using System;
using System.Net;

namespace OBVEVO.DataExchange
{
    /// <summary>
    /// Исключение при работе с сервисом картотеки дел.
    /// </summary>
    public class CaseBookException : Exception
    {
        /// <summary>
        /// Код ошибки.
        /// </summary>
        public HttpStatusCode? Code { get; set; }

        /// <summary>
        /// Имя ошибки.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="errorMessage">Сообщение об ошибке.</param>
        /// <param name="innerException">Оригинальное исключение.</param>
        public CaseBookException(string errorMessage, Exception innerException) : this(errorMessage, innerException, null, null)
        { }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="errorMessage">Сообщение об ошибке.</param>
        /// <param name="code">Код ошибки.</param>
        /// <param name="name">Имя ошибки.</param>
        public CaseBookException(string errorMessage, HttpStatusCode code, string name) : this(errorMessage, null, code, name)
        { }

        /// <summary>
        /// Конструктор.
        /// </summary>
        /// <param name="errorMessage">Сообщение об ошибке.</param>
        /// <param name="innerException">Оригинальное исключение.</param>
        /// <param name="code">Код ошибки.</param>
        /// <param name="name">Имя ошибки.</param>
        public CaseBookException(string errorMessage, Exception innerException, HttpStatusCode? code, string name) : base(errorMessage, innerException)
        {
            // Code and Name stay null when the exception wraps another error instead of carrying
            // an HTTP response, so a null Code means the failure was not an HTTP status.
            Code = code;
            Name = name;
        }
    }
}
