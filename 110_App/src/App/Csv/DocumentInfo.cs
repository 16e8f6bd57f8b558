using System;
using System.Collections;
using App.Resources;
using Contracts;

namespace App.Csv
{

    /// <summary>
    /// Plain holder of six strings. Setter names do not match getter names, so go by the field each
    /// one writes: Code sets Author, Owner sets Author2, Category sets Subject, Comment sets
    /// Subject2 and Status sets Title2.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DocumentInfo : IDocumentPart
    {
        private string title;

        private string author;

        private string author2;

        private string subject;

        private string subject2;

        private string title2;

        [System.Runtime.CompilerServices.SpecialName]
        public string Title()
        {
            return title;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Title(string value)
        {
            title = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Author()
        { 
            return author;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Code(string value)
        { 
            author = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Author2()
        {
            return author2;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Owner(string value)
        {
            author2 = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Subject()
        {
            return subject;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Category(string value)
        {
            subject = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Subject2()
        {
            return subject2;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Comment(string value)
        { 
            subject2 = value;
        } 

        [System.Runtime.CompilerServices.SpecialName]
        public string Title2()
        { 
            return title2;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Status(string value)
        { 
            title2 = value;
        }

    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class DocumentLoader : ResultPublisher, IDocumentEvents
    {
        protected DocumentLoader(DateTime start)
        {
            periodStart = start;
        }

        public DocumentLoader(ref IList list, DateTime start) : this(start)
        {
            items = list;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string get_Enabled()
        { 
            return StringTable.dNN();
        }

        /// <summary>
        /// Returns before any notification if already cancelled, so neither started nor finished is
        /// raised in that case.
        /// </summary>
        public void Execute(IRangeSource source)
        {
            if (this.get_Label()) 
            {
                return; 
            }
            base.OnStarted();
            cursor = source.Worksheets();
            // Start and end are both periodStart, so only that single date is queried.
            cursor.Within(periodStart, periodStart, StringTable.aXt());
            cursor.Margin();
            // Each pass while IsPrinted() is true adds one entry and raises one item-added
            // notification before the next check.
            while (cursor.IsPrinted())
            {
                global::App.Processing.LedgerEntry entry = new global::App.Processing.LedgerEntry();
                ((LedgerEntry)entry).SetCode(StringTable.dNq());
                ((LedgerEntry)entry).SetAmount(cursor.Bottom());
                entry.SetName(StringTable.CachedString993());
                ((LedgerEntry)entry).SetName(StringTable.ao());
                // Parent and Category here are this class's setters for margins and orientation;
                // Category takes an Alignment, unlike the string setters of the same name
                // elsewhere.
                entry.Parent((IHeaderInfo)null);
                entry.Category(Alignment.Left);
                this.AddEntry((IRowInfo)entry);
                this.OnItemAdded((IRowInfo)entry);
            }
            base.OnFinished();
        }
    }
}
namespace App.Processing
{
    /// <summary>
    /// Page-layout entry: SetName writes Header, SetCode writes Footer, Parent writes Margins,
    /// Category writes Orientation.
    /// </summary>
    internal class LedgerEntry : global::App.Csv.LedgerEntry, IPageInfo
    {
        private Alignment orientation;

        private string header;

        private string footer;

        private IHeaderInfo margins;

        [System.Runtime.CompilerServices.SpecialName]
        public override ContentKind Kind()
        {
            return ContentKind.TextAlt;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public Alignment Orientation()
        {
            return orientation;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public void Category(Alignment value)
        { 
            orientation = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Header()
        {
            return header;
        }
        [System.Runtime.CompilerServices.SpecialName]
        public void SetName(string value)
        { 
            header = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public IHeaderInfo Margins()
        {
            return margins;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void Parent(IHeaderInfo value)
        {
            margins = value;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public string Footer()
        { 
            return footer;
        }

        [System.Runtime.CompilerServices.SpecialName]
        public void SetCode(string value)
        {
            footer = value;
        }
    }
}
