/*
 * Keeps a WPF popup tied to the application's main Windows Forms window. On load it records the
 * main form and its screen and, if a placement target exists, watches the target's visibility.
 * While the target is visible and the popup has a child, the popup follows the form's moves,
 * closes when the form is deactivated and reopens on the next activation. Each reposition opens
 * the popup and closes it again if the child touches an edge of the recorded screen. A one-time
 * idle handler applies the first visibility after loading.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using AmaCore;

namespace Dialogs2
{
	[ComVisible(true)]
	public class AttachedPopup : System.Windows.Controls.Primitives.Popup
	{
		private System.Windows.Forms.Form mainForm;

		private System.Windows.Forms.Screen screen;

		private FrameworkElement child;

		/// <summary>
		/// Set when an Activated event has reopened the popup and cleared on Deactivate. Only the
		/// first activation after a deactivation updates visibility.
		/// </summary>
		private bool activated;

		public AttachedPopup()
		{
			// Setup runs on Loaded, not in the constructor, because Initialize reads
			// PlacementTarget and Child.
			base.Loaded += delegate(object _, System.Windows.RoutedEventArgs ___)
			{
				this.Initialize();
			};
		}

		private void Initialize()
		{
			this.AllowsTransparency = true;
			this.mainForm = AppContextHolder.Context().MainForm;
			this.screen = System.Windows.Forms.Screen.FromHandle(this.mainForm.Handle);
			if (this.PlacementTarget != null)
			{
				this.PlacementTarget.IsVisibleChanged += new System.Windows.DependencyPropertyChangedEventHandler(this.OnTargetVisibleChanged);
				this.AttachToMainForm();
				// The first visibility update waits for the next Idle event. The handler removes
				// itself, so it runs once.
				System.Windows.Forms.Application.Idle += new EventHandler(this.OnApplicationIdle);
			}
		}

		private void OnApplicationIdle(object _, EventArgs __)
		{
			this.UpdateVisibility();
			System.Windows.Forms.Application.Idle -= new EventHandler(this.OnApplicationIdle);
		}

		private void OnTargetVisibleChanged(object _, DependencyPropertyChangedEventArgs __)
		{
			this.AttachToMainForm();
			this.UpdateVisibility();
		}

		private void OnMainFormLocationChanged(object _, EventArgs __)
		{
			this.Reposition();
		}

		private void OnMainFormDeactivate(object _, EventArgs __)
		{
			// Deactivation closes the popup and clears activated so the next activation can reopen
			// it.
			this.IsOpen = false;
			this.activated = false;
		}

		private void OnMainFormActivated(object _, EventArgs __)
		{
			if (!this.activated)
			{
				this.activated = true;
				this.UpdateVisibility();
			}
		}

		private void AttachToMainForm()
		{
			// The child is cached again each time the target becomes visible. Form events are
			// hooked only if a child exists, and all three are unhooked when the target hides.
			if (this.PlacementTarget.IsVisible)
			{
				this.child = (System.Windows.FrameworkElement)this.Child;
				if (this.child != null)
				{
					this.mainForm.LocationChanged += this.OnMainFormLocationChanged;
					this.mainForm.Activated += this.OnMainFormActivated;
					this.mainForm.Deactivate += this.OnMainFormDeactivate;
				}
			}
			else
			{
				this.mainForm.LocationChanged -= this.OnMainFormLocationChanged;
				this.mainForm.Activated -= this.OnMainFormActivated;
				this.mainForm.Deactivate -= this.OnMainFormDeactivate;
			}
		}

		private void UpdateVisibility()
		{
			// A hidden target closes the popup; otherwise Reposition decides whether it stays
			// open.
			if (this.PlacementTarget.IsVisible)
			{
				this.Reposition();
				return;
			}
			this.IsOpen = false;
		}

		private void Reposition()
		{
			if (this.child != null)
			{
				// Changing HorizontalOffset and restoring it leaves the offset unchanged but makes
				// the popup update its placement.
				this.HorizontalOffset += 1.0;
				this.HorizontalOffset -= 1.0;
				// The popup is opened before measuring, because PointToScreen needs the child
				// connected to a presentation source.
				this.IsOpen = true;
				// Screen coordinates of the child's top-left and bottom-right corners, taken from
				// its rendered size.
				System.Windows.Point point = this.child.PointToScreen(new System.Windows.Point(0.0, 0.0));
				System.Windows.Point point2 = this.child.PointToScreen(new System.Windows.Point(this.child.ActualWidth, this.child.ActualHeight));
				// The screen is the one found at initialization, and its Bounds edges are compared
				// against screen coordinates. The popup closes if any corner reaches an edge,
				// including a corner lying exactly on one.
				if (point.X <= (double)this.screen.Bounds.Left || point.Y <= (double)this.screen.Bounds.Top || point2.X >= (double)this.screen.Bounds.Right || point2.Y >= (double)this.screen.Bounds.Bottom)
				{
					this.IsOpen = false;
				}
			}
		}
	}
}
