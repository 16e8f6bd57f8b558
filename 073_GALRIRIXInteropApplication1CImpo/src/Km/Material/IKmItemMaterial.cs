/*
 * Read-only material contract, adding the full unit name to the common item members.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Import.Km.Material
{
    public interface IKmItemMaterial : IKmItem, ICloneable
    {
        string FullUnitName { get; }
    }
}
