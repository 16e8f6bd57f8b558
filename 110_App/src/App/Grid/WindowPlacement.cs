/*
 * Keeps a form's size, position and window state in a placement row. Unset size and position
 * columns read as zero, and CopyFrom captures all five values from a Form.
 */
using System.Windows.Forms;

namespace App.Grid
{
	public class WindowPlacement
	{
		private StoreDataSet.ICollectionHost lGeometry;

		public string Name
		{
			get
			{
				return lGeometry.GetName();
			}
		}

		public string Key
		{
			get
			{
				return lGeometry.GetKey();
			}
		}

		public int Height
		{
			get
			{
				if(lGeometry.IsHeightNull())
				{
					return 0;
				}
				else
				{
					return lGeometry.GetHeight();
				}
			}
			set
			{
				lGeometry.SetHeight(value);
			}
		}

		public int Width
		{
			get
			{
				if(lGeometry.IsWidthNull())
				{
					return 0;
				}
				else
				{
					return lGeometry.GetWidth();
				}
			}
			set
			{
				lGeometry.SetWidth(value);
			}
		}

		public int X
		{
			get
			{
				if(lGeometry.IsXNull())
				{
					return 0;
				}
				else
				{
					return lGeometry.GetX();
				}
			}
			set
			{
				lGeometry.SetX(value);
			}
		}

		public int Y
		{
			get
			{
				if(lGeometry.IsYNull())
				{
					return 0;
				}
				else
				{
					return lGeometry.GetY();
				}
			}
			set
			{
				lGeometry.SetY(value);
			}
		}

		public FormWindowState State
		{
			get
			{
				// Stored as the integer of the FormWindowState value; for example, Maximized is 2.
				return (FormWindowState)lGeometry.GetState();
			}
			set
			{
				lGeometry.SetState((int) value);
			}
		}

		internal void Remove()
		{
			lGeometry.Table.Rows.Remove(lGeometry);
		}

		internal WindowPlacement(StoreDataSet.ICollectionHost newRow)
		{
			lGeometry = newRow;
		}

		/// <summary>
		/// Size and position come from Height, Width and Location, the bounds the form reports in
		/// whatever state it is in at that moment.
		/// </summary>
		public void CopyFrom( Form form )
		{
			this.Height = form.Height;
			this.Width = form.Width;
			this.X = form.Location.X;
			this.Y = form.Location.Y;
			this.State = form.WindowState;
		}
	}
}
