/*
 * Forwards every IItemCollection call to an inner collection, so subclasses such as FilteredSource
 * override only what they change. The inner collection comes from the constructor or SetInner and
 * can be replaced later. After the parameterless constructor it stays null until SetInner runs,
 * and any call before then throws NullReferenceException.
 */
using System.Collections.Generic;

using DB=GARTARO.DBHelpers.DB;
using GARTARO.DBHelpers;

using System.Collections;
using System.Globalization;	//for (number format - floatingpoint number (cultureinfo) format stuff)

using System.Windows.Forms;

using Core=GARTARO.FileStore.Forms.Interfaces;
using ICSharpCode.SharpZipLib.Zip;

namespace App.Forms3
{
    public class SourceWrapper : App.Access.IItemCollection
    {
        protected App.Access.IItemCollection Inner;

        public SourceWrapper()
        {
            this.Inner = null;
        }

        public void SetInner(App.Access.IItemCollection inner)
        {
            this.Inner = inner;
        }

        public SourceWrapper(App.Access.IItemCollection inner)
        {
            this.SetInner(inner);
        }

        /// <summary>
        /// Virtual so that FilteredSource can return a filtered list instead of the inner one.
        /// </summary>
        public virtual System.Collections.IList GetItems()
        {
            return this.Inner.GetItems ();
        }

        public object Key()
        {
            return this.Inner.Key();
        }

        public object Left()
        {
            return this.Inner.Left();
        }

        public object Right()
        {
            return this.Inner.Right();
        }

        public bool IsResolved()
        {
            // The inner set's IsResolved runs TryResolve on its candidates, so this call can also
            // write right values.
            return this.Inner.IsResolved();
        }

        public virtual void ResolveAllRight()
        {
            this.Inner.ResolveAllRight();
        }

        public virtual void ResolveAllLeft()
        {
            this.Inner.ResolveAllLeft();
        }

        /// <summary>
        /// Unlike the resolve methods this is not virtual, so subclasses cannot replace the inner
        /// set's formatting here.
        /// </summary>
        public string FormatKey(object value)
        {
            return this.Inner.FormatKey(value);
        }
    }

}
