/*
 * A group box that paints its own solid frame in BorderColor and draws its caption on a BackColor
 * patch 6 pixels from the left, so the frame line doesn't show through the text.
 */
using System.Drawing;
using System.Windows.Forms;

namespace Accounting
{
  internal class LabeledGroupBox : GroupBox
  {
    private Color borderColor;

    public Color BorderColor
    {
      get { return this.borderColor; }
      set { this.borderColor = value; }
    }

    public LabeledGroupBox()
    {
      this.BorderColor = Color.Black;
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      var textSize = TextRenderer.MeasureText(this.Text, this.Font);
      Rectangle borderRect = ClientRectangle;
      // Lowering the top edge by half the caption height runs the line through the caption's
      // middle; a 14-pixel-high caption starts the frame at Y + 7.
      borderRect.Y = borderRect.Y + (textSize.Height / 2);
      borderRect.Height = borderRect.Height - (textSize.Height / 2);
      ControlPaint.DrawBorder(e.Graphics, borderRect, this.BorderColor, ButtonBorderStyle.Solid);
      Rectangle textRect = ClientRectangle;
      textRect.X = textRect.X + 6;
      textRect.Width = textSize.Width;
      textRect.Height = textSize.Height;
      // This fill hides the frame line behind the caption.
      e.Graphics.FillRectangle(new SolidBrush(this.BackColor), textRect);
      TextRenderer.DrawText(e.Graphics, this.Text, this.Font, new Point(textRect.X, textRect.Y), this.ForeColor);
    }
  }
}
