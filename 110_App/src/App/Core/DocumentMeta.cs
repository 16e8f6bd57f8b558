/*
 * Plain value type grouping a document's identifier, title, path and author; the constructor only
 * copies its arguments into the fields.
 */
using System;

namespace App.Core
{
    public struct DocumentMeta
    {
        public Guid Identifier;
        public string Title;
        public string Path;
        public string Author;

        public DocumentMeta(Guid identifier, string title, string path, string author)
        {
            this.Identifier = identifier;
            this.Title = title;
            this.Path = path;
            this.Author = author;
        }
    }
}
