/*
 * Holds a message text with a background colour chosen by ShellLevel and a text colour chosen by
 * Priority. The two-argument constructor has no priority of its own, so it converts the level into
 * a Priority by its integer value.
 */
using System.Drawing;

namespace Accounting
{
    internal class StyledMessage
    {
        /// <summary>
        /// Цвет заднего фона.
        /// </summary>
        public System.Drawing.Color BackColor;

        /// <summary>
        /// Цвет текста.
        /// </summary>
        public System.Drawing.Color TextColor;

        /// <summary>
        /// Сообщение.
        /// </summary>
        public string Message;

        /// <summary>
        /// Background and text colour are chosen independently, so for example a Critical
        /// background can be paired with Normal or High text.
        /// </summary>
        public StyledMessage(ShellLevel level, Priority priority, string message)
        {
            BackColor = this.GetBackColor(level);
            TextColor = this.GetTextColor(priority);
            Message = message;
        }

        public StyledMessage(ShellLevel level, string message)
        {
            BackColor = this.GetBackColor(level);
            // The cast keeps the level's underlying integer value, so the text colour depends on
            // how ShellLevel and Priority values line up. A level with no matching Priority value
            // falls to the default branch and gets Color.Empty text.
            Priority priority = (Priority)level;
            TextColor = this.GetTextColor(priority);
            Message = message;
        }

        /// <summary>
        /// All listed colours use alpha 255, so they are fully opaque; an unlisted level yields
        /// Color.Empty.
        /// </summary>
        private System.Drawing.Color GetBackColor(ShellLevel level)
        {
            switch (level)
            {
                case ShellLevel.Low:
                    return System.Drawing.Color.FromArgb(255, 190, 255, 190);
                case ShellLevel.Medium:
                    return System.Drawing.Color.FromArgb(255, 190, 220, 255);
                case ShellLevel.High:
                    return System.Drawing.Color.FromArgb(255, 255, 190, 190);
                case ShellLevel.Critical:
                    return System.Drawing.Color.FromArgb(255, 190, 190, 255);
                case ShellLevel.Urgent:
                    return System.Drawing.Color.FromArgb(255, 255, 229, 153);
                default:
                    return System.Drawing.Color.Empty;
            }
        }

        /// <summary>
        /// High uses plain black text, and an unlisted priority yields Color.Empty.
        /// </summary>
        private System.Drawing.Color GetTextColor(Priority priority)
        {
            switch (priority)
            {
                case Priority.Lowest:
                    return System.Drawing.Color.FromArgb(255, 60, 120, 60);
                case Priority.Low:
                    return System.Drawing.Color.FromArgb(255, 50, 90, 160);
                case Priority.Normal:
                    return System.Drawing.Color.FromArgb(255, 130, 40, 40);
                case Priority.High:
                    return System.Drawing.Color.Black;
                case Priority.Highest:
                    return System.Drawing.Color.FromArgb(255, 120, 63, 4);
                default:
                    return System.Drawing.Color.Empty;
            }
        }
    }
}
