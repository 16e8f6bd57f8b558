/*
 * Lets ArbitrManagerType and CourtDecisionType values carry a display text in a field attribute
 * and reads that text back by reflection. If a value has no attribute, its enum name is returned
 * instead.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.ArbitralDecree
{
    using System;
    using System.Reflection;

    /// <summary>
    /// AllowMultiple = false keeps each enum member to one attribute, so GetCustomAttribute below
    /// finds at most one and does not hit an ambiguous match.
    /// </summary>
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class ArbitrManagerUiTextAttribute : Attribute
    {
        public string UiText { get; }

        public ArbitrManagerUiTextAttribute(string uiText)
        {
            this.UiText = uiText;
        }
    }

    public static class ArbitrManagerTypeExtensions
    {
        public static string GetUiText(this ArbitrManagerType type)
        {
            // Looks up the enum member by its name; an undefined numeric value stringifies to
            // digits, so no field matches and field is null.
            var field = type.GetType().GetField(type.ToString());
            // Falls back to the enum name when either the field or the attribute is missing.
            return field?.GetCustomAttribute<ArbitrManagerUiTextAttribute>()?.UiText ?? type.ToString();
        }
    }

    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class CourtDecisionUiTextAttribute : Attribute
    {
        public string UiText { get; }

        public CourtDecisionUiTextAttribute(string uiText)
        {
            this.UiText = uiText;
        }
    }

    public static class CourtDecisionTypeExtensions
    {
        public static string GetUiText(this CourtDecisionType type)
        {
            var field = type.GetType().GetField(type.ToString());
            return field?.GetCustomAttribute<CourtDecisionUiTextAttribute>()?.UiText ?? type.ToString();
        }
    }
}
