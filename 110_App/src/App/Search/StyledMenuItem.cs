/*
 * Extends a menu entry with primary, secondary and active flags, a font style and a hint string,
 * each held in a field with get and set methods. Every constructor passes its arguments to the
 * matching base constructor and sets active to true, so new items start active while primary and
 * secondary start false.
 */
using System.Drawing;
using System.Runtime.InteropServices;
using App.Quarters;

namespace App.Search
{
	[ComVisible(true)]
	public class StyledMenuItem : MenuEntry
	{
		private bool primary;

		private bool secondary;

		private bool active;

		private FontStyle fontStyle;

		/// <summary>
		/// The hint argument of the constructors goes to the base class and does not set this
		/// field; only SetHint does.
		/// </summary>
		private string hint;

		/// <summary>
		/// Returns the primary flag written by SetPrimary. The new modifier hides the base member
		/// of the same name.
		/// </summary>
		public new bool GetChildren()
		{
			return this.primary;
		}

		public void SetPrimary(bool value)
		{
			this.primary = value;
		}

		public bool GetSecondary()
		{
			return this.secondary;
		}

		public void SetSecondary(bool value)
		{
			this.secondary = value;
		}

		public bool GetActive()
		{
			return this.active;
		}

		public void SetActive(bool value)
		{
			this.active = value;
		}

		public FontStyle GetFontStyle()
		{
			return this.fontStyle;
		}

		public void SetFontStyle(FontStyle value)
		{
			this.fontStyle = value;
		}

		public string GetHint()
		{
			return this.hint;
		}

		public void SetHint(string value)
		{
			this.hint = value;
		}

		public StyledMenuItem(string text) : base(text)
		{
			this.active = true;
		}

		public StyledMenuItem(string text, string name) : base(text, name)
		{
			this.active = true;
		}

		public StyledMenuItem(string text, string name, string hint) : base(text, name, hint)
		{
			this.active = true;
		}

		public StyledMenuItem(string text, string name, string hint, ShapeKind kind) : base(text, name, hint, kind)
		{
			this.active = true;
		}

		public StyledMenuItem(string text, string name, string hint, ShapeKind kind, MenuEntry[] children) : base(text, name, hint, kind, children)
		{
			this.active = true;
		}

		public StyledMenuItem(string text, string name, string hint, System.Windows.Forms.Shortcut shortcut) : base(text, name, hint, shortcut)
		{
			this.active = true;
		}
	}
}
