using System;

namespace Documents
{
    /// <summary>
    /// Caption of a form, sheet or field, optionally with the path of its data in the document
    /// (for example "Счета.Основной"); BeginGroup starts a new group in a list of sheets.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
    public class CaptionAttribute : Attribute
    {
        public CaptionAttribute(string caption, string path = null)
        {
            Caption = caption;
            Path = path;
        }

        public string Caption { get; }

        public string Path { get; }

        public bool BeginGroup { get; set; }
    }
}
