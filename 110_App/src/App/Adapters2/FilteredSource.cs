/*
 * Narrows the candidate list of a wrapped item collection to the candidates whose key and left
 * values fall into categories chosen by four public flags. Every other member passes straight
 * through SourceWrapper to the inner collection.
 */
#region

using System.Collections.Generic;
using DB=GARTARO.DBHelpers.DB;
using System.Collections;
using System.Windows.Forms;
using Core=GARTARO.FileStore.Forms.Interfaces;

#endregion

namespace App.Adapters2
{
    public class FilteredSource : App.Forms3.SourceWrapper
    {
        /// <summary>
        /// All four flags start true. KeepLeftOnly admits an empty key with a non-empty left,
        /// KeepRightOnly the reverse, KeepBoth both empty, and KeepEqual equal non-empty values.
        /// </summary>
        public bool KeepLeftOnly = true;
        public bool KeepRightOnly = true;
        public bool KeepBoth = true;
        public bool KeepEqual = true;

        public FilteredSource()
        {
        }

        public FilteredSource(App.Access.IItemCollection source) : base(source)
        {
        }

        private bool IsEmpty(string value)
        {
            return ((value == null) || (value.Length == 0));
        }

        public override System.Collections.IList GetItems()
        {
            System.Collections.ArrayList result = new System.Collections.ArrayList();
            // Each inner item is cast to Candidate, so any other item type throws
            // InvalidCastException.
            foreach (App.Access.Candidate item in this.Inner.GetItems())
            {
                // Empty means null or zero length. The last term ignores every flag: for example,
                // key "a" with left "b" is kept even when all four flags are false.
                if (((((this.KeepLeftOnly && this.IsEmpty(item.KeyValue())) && !this.IsEmpty(item.LeftValue())) || ((this.KeepRightOnly && this.IsEmpty(item.LeftValue())) && !this.IsEmpty(item.KeyValue()))) || ((this.KeepBoth && this.IsEmpty(item.KeyValue())) && this.IsEmpty(item.LeftValue()))) || (((this.KeepEqual && (item.KeyValue() == item.LeftValue())) && !this.IsEmpty(item.KeyValue())) || ((!(item.KeyValue() == item.LeftValue()) && !this.IsEmpty(item.KeyValue())) && !this.IsEmpty(item.LeftValue()))))
                {
                    result.Add(item);
                }
            }
            // A new list is returned each time, so adding to or removing from it leaves the inner
            // collection as it was.
            return result;
        }
    }
}
