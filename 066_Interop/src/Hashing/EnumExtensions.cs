using System;
using System.Linq;
using Declension.Helpers;
using DomainExtensions;
using Newtonsoft.Json;

// ReSharper disable once CheckNamespace
namespace Hashing
{
    internal static class EnumExtensions
    {
        // Сериализация объекта клаины в строку.
        public static string SerializeToJson(this DebtRecord documentInfoRequestBody)
            => JsonConvert.SerializeObject(documentInfoRequestBody);

        // Получить строковое представление атрибута по свойству пареречисления.
        public static string GetEfrsbValue(this Enum enumItem)
            => enumItem.GetAttribute<EfrsbValueAttribute>()?.EfrsbValue ?? string.Empty;

        // Получить атрибут по свойству перечисления.
        public static TAttribute GetAttribute<TAttribute>(this Enum enumItem) where TAttribute : Attribute
            => enumItem.GetType()
                .GetField(enumItem.ToString())
                .GetCustomAttributes(false)
                .OfType<TAttribute>()
                .SingleOrDefault();
    }
}
