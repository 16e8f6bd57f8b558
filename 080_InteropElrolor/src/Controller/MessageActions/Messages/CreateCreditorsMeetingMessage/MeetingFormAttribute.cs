/*
 * Gives a field two fixed strings, one value used for parsing and one text shown in the UI, both
 * set once in the constructor.
 */
namespace Interop.Elrolor.Controller.MessageActions.Messages.CreateCreditorsMeetingMessage
{
    using System;

    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class MeetingFormAttribute : Attribute
    {
        public string ParsedValue { get; }

        public string UiText { get; }

        public MeetingFormAttribute(string parsedValue, string uiText)
        {
            this.ParsedValue = parsedValue;
            this.UiText = uiText;
        }
    }
}
