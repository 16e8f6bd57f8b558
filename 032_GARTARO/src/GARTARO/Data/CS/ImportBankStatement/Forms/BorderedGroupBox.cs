using System.Windows.Forms;
using System.Drawing;

namespace GARTARO.Data.CS.ImportBankStatement.Forms
{
    internal class BorderedGroupBox : System.Windows.Forms.GroupBox
    {
        private Color _borderColor;

        /// <summary>
        /// Цвет рамки
        /// </summary>
        public Color BorderColor
        {
            get
            {
                return _borderColor;
            }
            set
            {
                _borderColor = value;
            }
        }

        public BorderedGroupBox()
            : base()
        {
            // Black by default so the frame is visible without any setup.
            this.BorderColor = Color.Black;
        }

        /// <summary>
        /// Событие прорисовки. Перекрыто, чтобы изменить вид рамки и гарантировать, что заголовок будет корректно отображен на определённом цвете
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            // Получим размер текста
            Size textSize = TextRenderer.MeasureText(this.Text, this.Font);
            Rectangle rect = this.ClientRectangle;
            // Скорректируем ректанглу
            rect.Y += textSize.Height / 2;
            // Moving the top edge down by half the caption height makes the frame line run through
            // the middle of the caption. For example, a 14 px caption moves the top down by 7 px
            // and shortens the height by 7 px.
            rect.Height -= textSize.Height / 2;
            // Нарисуем рамку под текстом
            ControlPaint.DrawBorder(e.Graphics, rect, this.BorderColor, ButtonBorderStyle.Solid);
            rect = this.ClientRectangle;
            // Закрасим часть рамки цветом фона, на котором поверх будет написан заголовок
            rect.X += 6;
            rect.Width = textSize.Width;
            rect.Height = textSize.Height;
            // Painting the background over the frame under the caption keeps the line out of the
            // text. The 6 px offset leaves a short piece of frame to the left of the caption.
            e.Graphics.FillRectangle(new SolidBrush(this.BackColor), rect);
            // Отрисуем заголовок
            TextRenderer.DrawText(e.Graphics, this.Text, this.Font, new Point(rect.X, rect.Y), this.ForeColor);
        }
    }
}
