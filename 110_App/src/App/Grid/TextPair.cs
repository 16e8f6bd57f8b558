using System.Windows.Forms;
using Xceed.Grid;
using App.Resources;

namespace App.Grid
{
    /// <summary>
    /// Предоставляет информацию о поле (колонке)
    /// </summary>
    public class TextPair
    {
        /// <summary>
        /// Имя поля
        /// </summary>
        public string Key = StringTable.lG();

        /// <summary>
        /// Имя для отображения поля
        /// </summary>
        public string Value = string.Empty;

        /// <summary>
        /// Key starts from a string table default rather than empty; Value starts empty.
        /// </summary>
        public TextPair()
        {
        }
        public TextPair(string name, string title)
        {
            Key = name;
            Value = title;
        }
    }
}
