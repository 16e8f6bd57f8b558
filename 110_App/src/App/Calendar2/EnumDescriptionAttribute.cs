/*
 * Attribute that attaches one fixed text to an enum field; GetDescription reads it back by
 * reflection.
 */
using System;

namespace App.Calendar2
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class EnumDescriptionAttribute : Attribute
    {
        public string Text
        {
            get { return this.text; }
        }

        public EnumDescriptionAttribute(string text)
        {
            this.text = text;
        }

        private readonly string text;
    }
}
