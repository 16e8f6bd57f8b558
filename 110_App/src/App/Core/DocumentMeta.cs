using System;

namespace App.Core
{
    /// <summary>
    /// Plain value holder. Copies are independent, and a default instance has null strings.
    /// </summary>
    public struct DocumentMeta
    {
        public Guid Identifier;
        public string Title;
        public string Path;
        public string Author;

        public DocumentMeta(Guid aa, string ab, string ac, string ad)
        {
            this.Identifier = aa;
            this.Title = ab;
            this.Path = ac;
            this.Author = ad;
        }
    }
}
