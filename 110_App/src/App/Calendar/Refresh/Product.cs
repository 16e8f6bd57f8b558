/*
 * Holds four text fields that start at the value StringTable.ao() returns. CopyTo passes target
 * and this, as the source, to PartyHelper.CopyFields.
 */
using App.Binding;
using App.Resources;
using Contracts.Mapping;
using App.Adapters2;

namespace App.Calendar.Refresh
{
    public class Product : IDetailItem, IContentLink, App.Grid.INameFields
    {
        string code = StringTable.ao();
        string title = StringTable.ao();
        string category = StringTable.ao();
        string content = StringTable.ao();

        public string Code
        {
            get { return code; }
            set { code = value; }
        }

        /// <summary>
        /// Virtual so that AddressBuilder can build a title from its lines when none has been set.
        /// </summary>
        public virtual string Title
        {
            get { return title; }
            set { title = value; }
        }

        public string Category
        {
            get { return category; }
            set { category = value; }
        }

        public string Content
        {
            get { return content; }
            set { content = value; }
        }

        public void CopyTo(IDetailItem target)
        {
            PartyHelper.CopyFields(target, this);
        }
    }
}
