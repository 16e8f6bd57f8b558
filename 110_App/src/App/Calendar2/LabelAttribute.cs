/*
 * Attribute that places a label text and a group name on one enum field; both are fixed at
 * construction and read-only afterward.
 */
using System;

namespace App.Calendar2
{
    [AttributeUsage(AttributeTargets.Field, AllowMultiple = false)]
    public class LabelAttribute : Attribute
    {
        public string LabelText
        {
            get { return this.labelText; }
        }

        public string GroupName
        {
            get { return this.groupName; }
        }

        /// <summary>
        /// Neither argument is checked, so either property may return null.
        /// </summary>
        public LabelAttribute(string labelText, string groupName)
        {
            this.labelText = labelText;
            this.groupName = groupName;
        }

        private readonly string labelText;

        private readonly string groupName;
    }
}
