using System;
using System.Windows.Forms;
using App.Resources;

namespace gartaro.datamart
{
    /// <summary>
    /// Настройки статической страницы
    /// </summary>
    public class StaticHtmlSettings
    {
        /// <summary>
        /// Holds the default background until UpdateBackgroundColor replaces it with the form's
        /// RGB.
        /// </summary>
        public String background_color = StringTable.bes();

        /// <summary>
        /// Задать цвет подложки страницы
        /// </summary>
        /// <param name="form">Форма, цвет которой будет использован как подложка</param>
        public void UpdateBackgroundColor(Form form)
        {
            // Uses only R, G and B; alpha is dropped.
            background_color = String.Format(StringTable.beS(), form.BackColor.R, form.BackColor.G, form.BackColor.B);
        }
    }

}
