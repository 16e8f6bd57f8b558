/*
 * Plain data holder for one asset: label, size, area, width, height, kind identifier, active and
 * public flags and a description, with no logic.
 */
using System;

namespace App.Shared
{
    public class AssetEntry
    {
        public string Label { get; set; }
        public double Size { get; set; }
        public double Area { get; set; }
        public Guid KindId { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public bool IsActive { get; set; }
        public bool IsPublic { get; set; }
        public string Description { get; set; }
    }
}
