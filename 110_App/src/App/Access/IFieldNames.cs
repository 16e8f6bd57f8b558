/*
 * COM-visible set of six parameterless methods, each returning one string such as a title, label
 * or key.
 */
using System.Runtime.InteropServices;

namespace App.Access
{
    [ComVisible(true)]
    public interface IFieldNames
    {
        string Title();

        string Subtitle();

        string Label();

        string Hint();

        string Name();

        string Key();
    }
}
