/*
 * A status window for a request to an external service. It starts borderless and invisible, fades
 * in over the first five seconds as the timer ticks, then gets a sizable border and shows the
 * spinner. prep sets the start time every tick measures from, so it belongs before SafeShow.
 * SafeShow and SafeClose share m_Opened, so Close runs only while the form is open; FormClosing
 * clears the flag when the user closes it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace valvinia
{
  public partial class SpinnerForm : Form
  {
    public SpinnerForm()
    {
      InitializeComponent();
      // Clears the designer's sample times before the first tick fills them.
      labelSpan.Text = labelStartTime.Text = labelCurrentTime.Text = "";
      FormBorderStyle = FormBorderStyle.None;
      SetAlpha(0);
    }

    public void prep()
    {
      this.m_started = DateTime.Now;
      this.labelCurrentTime.Text = this.labelStartTime.Text = this.m_started.ToString();
    }

    public string time_started
    {
      get
      {
        return this.m_started.ToString();
      }
    }

    internal DateTime m_started;
    internal bool m_Opened = false;

    private void timer_Tick(object sender, EventArgs e)
    {
      DateTime d = DateTime.Now;
      this.labelCurrentTime.Text = d.ToString();
      TimeSpan t = d - this.m_started;
      // Rounding up means 4.2 s counts as 5, still fading, while 5.01 s counts as 6 and shows the
      // border and spinner.
      int seconds = (int) Math.Ceiling(t.TotalSeconds);
      labelSpan.Text = string.Format("(прошло {0} секунд)", seconds);
      int show_after_seconds = 5;
      if (seconds <= show_after_seconds)
      {
        // At 2500 ms this gives 255 * 2500 / 5000 = 127.5, which rounds to 128.
        int alpha = (int) Math.Round(255 * t.TotalMilliseconds / (show_after_seconds * 1000));
        SetAlpha(alpha);
      }
      if (seconds > show_after_seconds)
        FormBorderStyle = FormBorderStyle.Sizable;
      if (seconds > show_after_seconds)
        this.pictureBox.Visible = true;
    }

    private void SpinnerForm_Load(object sender, EventArgs e)
    {
      this.timer.Start();
    }

    private void SpinnerForm_FormClosing(object sender, FormClosingEventArgs e)
    {
      m_Opened = false;
    }

    public void SafeShow(IWin32Window owner)
    {
      m_Opened = true;
      Show(owner);
    }
    public void SafeClose()
    {
      if (m_Opened)
      {
        m_Opened = false;
        Close();
      }
    }

    private IEnumerable<Control> ControlsToShow()
    {
      yield return labelDescription;
      yield return label1;
      yield return label2;
      yield return label3;
      yield return labelCurrent;
      yield return labelStart;
      yield return labelStartTime;
      yield return labelCurrentTime;
      yield return labelSpan;
      yield return labelPrompt;
    }

    /// <summary>
    /// Filled on the constructor's SetAlpha(0), so later blends start from the designer colours,
    /// not from already faded ones.
    /// </summary>
    private Dictionary<Control, Color> m_colors = new Dictionary<Control, Color>();
    private void SetAlpha(int alpha)
    {
      var back_color = BackColor;
      foreach (var control in ControlsToShow())
      {
        if (!m_colors.TryGetValue(control, out Color orig_color))
        {
          orig_color = control.ForeColor;
          m_colors.Add(control, orig_color);
        }
        // Mixes one channel toward the background; channel 34 over background 255 at alpha 128
        // gives (34*128 + 255*127) / 255 = 144.
        var f = new Func<Func<Color, int>, int>(component => (component(orig_color) * alpha + component(back_color) * (255 - alpha)) / 255);

        control.ForeColor = Color.FromArgb(alpha, f(c => c.R), f(c => c.G), f(c => c.B));
      }
      Opacity = alpha / 255.0;
    }

  }
}
