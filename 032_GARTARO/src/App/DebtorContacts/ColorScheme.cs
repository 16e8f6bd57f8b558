/*
 * Turns color choices and a description into concrete display values. Each constructor maps the
 * background choice through GetColor and the foreground choice through GetForeColor, then stores
 * the description unchanged. The public fields are set only by the constructors, and any value
 * that neither switch lists becomes Color.Empty.
 */
using System.Drawing;

namespace App.DebtorContacts
{
    class OperationDescribeModel
    {
        public Color Color;
        public Color ForegroundColor;
        public string Text;

        public OperationDescribeModel(BuildingData.PrimaryColor color, BuildingData.ChartColor foreColor, string description)
        {
            this.Color = GetColor(color);
            this.ForegroundColor = GetForeColor(foreColor);
            this.Text = description;
        }

        /// <summary>
        /// This overload takes no separate foreground choice and derives it from the background
        /// value instead.
        /// </summary>
        public OperationDescribeModel(BuildingData.PrimaryColor color, string description)
        {
            this.Color = GetColor(color);
            // The cast keeps the underlying integer, so the foreground is the ChartColor member
            // with that same number. If GetForeColor has no case for it, ForegroundColor is
            // Color.Empty.
            BuildingData.ChartColor UIFboreColor=(BuildingData.ChartColor) color;
            this.ForegroundColor = GetForeColor(UIFboreColor);
            this.Text = description;
        }

        /// <summary>
        /// Every listed case returns a fully opaque color (alpha 255), and an unlisted value
        /// returns Color.Empty rather than throwing.
        /// </summary>
        Color GetColor(BuildingData.PrimaryColor color)
        {
            switch (color)
            {
                case BuildingData.PrimaryColor.Green:
                    return Color.FromArgb(255, 190, 255, 190);
                case BuildingData.PrimaryColor.Blue:
                    return Color.FromArgb(255, 190, 220, 255);
                case BuildingData.PrimaryColor.Red:
                    return Color.FromArgb(255, 255, 190, 190);
                case BuildingData.PrimaryColor.Violet:
                    return Color.FromArgb(255, 190, 190, 255);
                case BuildingData.PrimaryColor.Yellow:
                    return Color.FromArgb(255, 255, 229, 153);
                default:
                    return Color.Empty;
            }
        }

        /// <summary>
        /// Black is the one case here that returns a named color rather than an ARGB value.
        /// </summary>
        Color GetForeColor(BuildingData.ChartColor color)
        {
            switch (color)
            {
                case BuildingData.ChartColor.Green:
                    return Color.FromArgb(255, 60, 120, 60);
                case BuildingData.ChartColor.Blue:
                    return Color.FromArgb(255, 50, 90, 160);
                case BuildingData.ChartColor.Red:
                    return Color.FromArgb(255, 130, 40, 40);
                case BuildingData.ChartColor.Black:
                    return Color.Black;
                case BuildingData.ChartColor.Yellow:
                    return Color.FromArgb(255, 120, 63, 4);
                default:
                    return Color.Empty;
            }
        }
    }
}
