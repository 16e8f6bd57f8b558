using System;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
    /// <summary> Делегат для события AppendEnumItem.
    /// </summary>
    public delegate void AppendEnumItem(object sender, AppendEnumItemArgs args);

    /// <summary>
    /// Элемент перечисления.
    /// </summary>
    public interface IEnumItem
    {
        /// <summary>
        /// Read-only for consumers.
        /// </summary>
        string Identifier { get; }
        string Present { get; }
        string Description { get; }
    }
}
