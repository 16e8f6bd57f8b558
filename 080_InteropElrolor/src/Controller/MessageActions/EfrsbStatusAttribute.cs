/*
 * Attaches a text code and a success flag to each enum field. A static constructor reads these
 * attributes once through reflection into a dictionary, and both extension methods answer from
 * that dictionary.
 */
using System;
using System.Collections.Generic;
using System.Reflection;

namespace Interop.Elrolor.Controller.MessageActions
{
    /// <summary>
    /// Описывает EFRSB-код статуса результата действия.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class EfrsbStatusAttribute : Attribute
    {
        public string Code { get; }
        public bool IsSuccess { get; }

        public EfrsbStatusAttribute(string code, bool isSuccess = false)
        {
            Code = code;
            IsSuccess = isSuccess;
        }
    }

    /// <summary>
    /// Расширения для EfrsbActionStatus: получение кода и проверки успешности.
    /// </summary>
    public static class EfrsbActionStatusExtensions
    {
        private static readonly Dictionary<EfrsbActionStatus, EfrsbStatusAttribute> _cache;

        static EfrsbActionStatusExtensions()
        {
            _cache = new Dictionary<EfrsbActionStatus, EfrsbStatusAttribute>();
            foreach (EfrsbActionStatus status in Enum.GetValues(typeof(EfrsbActionStatus)))
            {
                // Looks up the field by the value's name. If the field or its attribute is
                // missing, the value is simply left out of the cache.
                var attr = typeof(EfrsbActionStatus).GetField(status.ToString())
                    ?.GetCustomAttribute<EfrsbStatusAttribute>();
                if (attr != null)
                    _cache[status] = attr;
            }
        }

        /// <summary>Возвращает EFRSB-код для статуса.</summary>
        public static string GetCode(this EfrsbActionStatus status)
        {
            // Values with no cached attribute fall back to ToString, so an undefined
            // (EfrsbActionStatus)42 yields "42".
            return _cache.TryGetValue(status, out var attr) ? attr.Code : status.ToString();
        }

        /// <summary>Возвращает true, если статус означает успешное завершение.</summary>
        public static bool IsSuccess(this EfrsbActionStatus status)
        {
            // A missing attribute counts as failure. None is annotated without a flag, so it also
            // gives false.
            return _cache.TryGetValue(status, out var attr) && attr.IsSuccess;
        }
    }
}
