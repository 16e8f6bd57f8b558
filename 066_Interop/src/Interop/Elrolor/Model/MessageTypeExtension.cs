using System;
using System.Linq;
using Interop.Elrolor.Model;

namespace Interop.Elrolor.Model
{
    /// <summary>
    /// Расширения для типа сообщения типа перечисления <see cref="MessageType"/>.
    /// </summary>
    public static class MessageTypeExtension
    {
        /// <summary>
        /// Получение атрибута из Enum.
        /// </summary>
        /// <typeparam name="TAttribute">Тип атрибута.</typeparam>
        /// <param name="val">Исходный объект.</param>
        /// <returns>Атрибут.</returns>
        public static TAttribute GetAttribute<TAttribute>(this MessageType val) where TAttribute : Attribute
            => val.GetType()
                .GetField(val.ToString())
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();

        /// <summary>
        /// Получить наименование соообщения.
        /// </summary>
        public static string GetMessageName(this MessageType val) => GetAttribute<EfrsbMessageAttribute>(val)?.MessageName ?? string.Empty;
        /// <summary>
        /// Получить падежное наименование соообщения.
        /// </summary>
        public static string GetGenitiveName(this MessageType val) => GetAttribute<EfrsbMessageAttribute>(val)?.GenitiveName ?? string.Empty;
    }
}
