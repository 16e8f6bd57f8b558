/*
 * Contracts for merge screens: a per-control validation callback, text box length and read-only
 * settings held as nullables, and named, indexed tree children.
 */
using System;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Merger
{
    public delegate void ValidateControl (Control ctl);

    public interface IFormatTextBox
    {
        int? Length { get; }
        bool? ReadOnly { get; }
        ValidateControl ValidateFunc { get; }
    }

    public interface ITreeChild
    {
        string Name { get; }
        int? Index { get; }
        object IsNull { get; }
        bool Nullable { get; }
    }
}
