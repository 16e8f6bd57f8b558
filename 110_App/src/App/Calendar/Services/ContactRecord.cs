/*
 * Text record whose fields all start as string.Empty, so reads return empty rather than null until
 * a setter stores null. Phone is read-only and returns what the write-only Remarks stored. Title
 * and description go through get/set methods instead of properties.
 */
using App.Controls;
using App.Binding;

namespace App.Calendar.Services
{
    public class ContactRecord : IContactRecord, ITextFields
    {
        string header = string.Empty;
        string footer = string.Empty;
        string subtitle = string.Empty;
        string remarks = string.Empty;
        string notes = string.Empty;
        string title = string.Empty;
        string description = string.Empty;

        public  string Header
        {
            get { return header; }
            set { header = value; }
        }

        public  string Footer
        {
            get { return footer; }
            set { footer = value; }
        }

        public  string Subtitle
        {
            get { return subtitle; }
            set { subtitle = value; }
        }

        /// <summary>
        /// Returns the remarks field; this class has no separate storage for phone.
        /// </summary>
        public  string Phone
        {
            get { return remarks; }
        }

        public  string Remarks
        {
            set { remarks = value; }
        }

        public  string Notes
        {
            get { return notes; }
            set { notes = value; }
        }

        /// <summary>
        /// Pairs with SetTitle over one field, and the description methods below follow the same
        /// pattern.
        /// </summary>
        public  string GetTitle()
        {
            return title;
        }

        public  void SetTitle(string value)
        {
            title = value;
        }

        public  string GetDescription()
        {
            return description;
        }

        public  void SetDescription(string value)
        {
            description = value;
        }
    }
}
