/*
 * Chooses a UI style resource assembly from the operating system version and the active Windows
 * theme, then applies it to toolbars, status bars and task panes, and also binds and groups Xceed
 * grids from a GridLayout. LoadStyleAssembly calls GetOsVersion and, on XP or the 6.x family,
 * ReadHostModuleInfo; it returns the assembly from StringTable.StyleAssemblyFile next to the
 * executing assembly, or null. Each Apply*Style method calls LoadStyleAssembly again, so every
 * call re-reads the theme and reloads the file, and a null result leaves the control's style
 * unchanged. The grid helpers expect BindColumns before ConfigureGrid, which sets visibility, sort
 * order and then group templates.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Text;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.SmartUI.Controls.ExplorerTaskPane;
using Xceed.SmartUI.Controls.StatusBar;
using Xceed.SmartUI.Controls.ToolBar;
using AmaCore;
using App.Grid;
using App.Resources;

namespace Dialogs2
{
	[System.Runtime.InteropServices.ComVisible(true)]
	public class StyleHelper
	{
		public StyleHelper()
		{
		}

		/// <summary>
		/// 根据操作系统的不同，加载界面样式资源
		/// </summary>
		public static Assembly LoadStyleAssembly()
		{
			// CodeBase is a URI, so it goes through Uri.LocalPath to get a file path whose
			// directory holds the style assembly.
			string assPath = System.IO.Path.GetDirectoryName(new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
			string excelExeName = string.Empty;
			string excelVersion = string.Empty;

			switch (GetOsVersion())
			{
				case OsVersion.WindowsXP:
					ReadHostModuleInfo(ref excelExeName, ref excelVersion);
					if (!string.IsNullOrEmpty(excelExeName))
					{
						// On XP the style assembly loads at once when the theme's file name
						// differs from the StringTable value; both sides are upper-cased, so case
						// does not matter.
						if (excelExeName != StringTable.ThemeFileName().ToUpper())
						{
							return Assembly.LoadFrom(System.IO.Path.Combine(assPath, StringTable.StyleAssemblyFile()));
						}
						// This comparison combines string results from StringTable and compares
						// them with the colour name as strings.
						bool isOtherVersion = excelVersion != StringTable.ThemeColorPrefix().ToUpper() + excelVersion;
						if ((isOtherVersion != (excelVersion == StringTable.ThemeColorPrefix2().ToUpper() + excelVersion)) != (excelVersion == StringTable.ThemeColorFlag().ToUpper()))
						{
							return Assembly.LoadFrom(System.IO.Path.Combine(assPath, StringTable.StyleAssemblyFile()));
						}
					}
					break;
				case OsVersion.WindowsVista:
					ReadHostModuleInfo(ref excelExeName, ref excelVersion);
					// On 6.x any non-empty theme path is enough to load the style assembly; with
					// no theme, and on every other OS version, the result is null.
					if (!string.IsNullOrEmpty(excelExeName))
					{
						return Assembly.LoadFrom(System.IO.Path.Combine(assPath, StringTable.StyleAssemblyFile()));
					}
					break;
			}

			return null;
		}

		/// <summary>
		/// 读取当前 Windows 主题的文件名与配色名称
		/// </summary>
		public static void ReadHostModuleInfo(ref string excelExeName, ref string excelVersion)
		{
			StringBuilder sbStr = new StringBuilder(260);
			StringBuilder sbStr2 = new StringBuilder(260);
			StringBuilder sbStr3 = new StringBuilder(260);
			// Three 260-character buffers are passed, but only the first two are read below.
			NativeMethods.GetCurrentThemeName(sbStr, 260, sbStr2, 260, sbStr3, 260);

			if (string.IsNullOrEmpty(sbStr.ToString()))
			{
				// With an empty theme path only excelExeName is reset; excelVersion keeps whatever
				// the caller passed in.
				excelExeName = string.Empty;
				return;
			}
			// Only the file name of the theme path is kept, upper-cased, and the colour name is
			// upper-cased too, so callers compare in upper case.
			excelExeName = System.IO.Path.GetFileName(sbStr.ToString()).ToUpper();
			excelVersion = sbStr2.ToString().ToUpper();
		}

		/// <summary>
		/// 获取 Windows 操作系统的版本
		/// </summary>
		private static OsVersion GetOsVersion()
		{
			OperatingSystem os = Environment.OSVersion;

			switch (os.Platform)
			{
				case PlatformID.Win32Windows:
					switch (os.Version.Minor)
					{
						case 0:
							return OsVersion.Windows95;
						case 10:
							// Minor version 10 splits into 98 and 98 SE by the revision number
							// compared as a string with a StringTable value.
							if (os.Version.Revision.ToString() == StringTable.CachedString1058())
							{
								return OsVersion.Windows98SE;
							}
							return OsVersion.Windows98;
						case 90:
							return OsVersion.WindowsME;
					}
					break;
				case PlatformID.Win32NT:
					switch (os.Version.Major)
					{
						case 3:
							return OsVersion.WindowsNT3;
						case 4:
							return OsVersion.WindowsNT4;
						case 5:
							switch (os.Version.Minor)
							{
								case 0:
									return OsVersion.Windows2000;
								case 1:
									return OsVersion.WindowsXP;
								case 2:
									return OsVersion.Windows2003;
							}
							break;
						case 6:
							// Every major version 6 reports as WindowsVista; any platform or
							// version not matched here ends in the exception below.
							return OsVersion.WindowsVista;
					}
					break;
			}

			throw new Exception(StringTable.UnknownOsMessage());
		}

		public static void ApplyToolBarStyle(SmartToolBar RibbonToolBar)
		{
			Assembly excelCtlRes = LoadStyleAssembly();
			if (excelCtlRes != null)
			{
				RibbonToolBar.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
				RibbonToolBar.UIStyleResourceAssembly = excelCtlRes;
			}
		}

		public static void ApplyStatusBarStyle(SmartStatusBar Alarm)
		{
			Assembly excelCtlRes = LoadStyleAssembly();
			if (excelCtlRes != null)
			{
				Alarm.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
				Alarm.UIStyleResourceAssembly = excelCtlRes;
			}
		}

		public static void ApplyTaskPaneStyle(SmartExplorerTaskPane TaskPane)
		{
			Assembly excelCtlRes = LoadStyleAssembly();
			if (excelCtlRes != null)
			{
				TaskPane.UIStyle = Xceed.SmartUI.UIStyle.UIStyle.Office2003;
				TaskPane.UIStyleResourceAssembly = excelCtlRes;
			}
		}

		public static void InitializeGrid(Xceed.Grid.GridControl grid, GridLayout layout)
		{
			GridColumnBuilder.BuildColumns(grid, layout);
		}

		/// <summary>
		/// 根据 DataSource 生成网格 单类
		/// </summary>
		public static void BindColumns(Xceed.Grid.GridControl grid, GridLayout layout, object DataSource)
		{
			GridColumnBuilder.SetDataSource(grid, DataSource);
			// The columns are copied into an ArrayList first, because removing from grid.Columns
			// while enumerating it would break the enumeration.
			ArrayList cols = new ArrayList(grid.Columns);
			foreach (Xceed.Grid.Column col in cols)
			{
				if (col.CellViewer is Xceed.Grid.Editors.GridCheckBox)
				{
					col.CellViewer = new CheckBoxCellViewer();
				}
				// Columns that come from the data source but have no field in the layout are
				// dropped, so the grid shows only layout columns.
				if (layout.FindColumn(col.FieldName) == null)
				{
					grid.Columns.Remove(col);
				}
			}
		}

		public static void ConfigureGrid(Xceed.Grid.GridControl grid, GridLayout layout, double Multiple = 1)
		{
			GridColumnBuilder.ApplyColumnVisibility(grid, layout);
			GridColumnBuilder.ApplySortOrder(grid, layout);
			ApplyGroupTemplates(grid, layout, Multiple);
			GridColumnBuilder.RefreshGroupTitles(grid);
		}

		private static void ApplyGroupTemplates(Xceed.Grid.GridControl grid, GridLayout layout, double Multiple = 1)
		{
			// The layout's sort order is applied before GetSortedColumns is read, and the old
			// templates are cleared, so each call rebuilds grouping from scratch with one group
			// per sorted column; all of them share one Font instance.
			layout.ApplySortOrder();
			grid.GroupTemplates.Clear();
			Font blueFont = new Font(StringTable.GroupFontName(), 12f, FontStyle.Bold);
			foreach (GridRowProxy list in layout.GetSortedColumns())
			{
				AddGroupTemplate(grid, list, Color.White, blueFont, Multiple);
			}
			grid.UpdateGrouping();
		}

		private static void AddGroupTemplate(Xceed.Grid.GridControl grid, GridRowProxy value, Color color, Font font, double Multiple = 1)
		{
			Xceed.Grid.Group group;
			GroupHeaderRow templates = new GroupHeaderRow();
			// Multiple scales the 33 px header height; Convert.ToInt32 rounds halves to even, so
			// 1.5 gives 49.5, which becomes 50.
			templates.Height = Convert.ToInt32(33 * Multiple);
			// The header row can be neither selected nor made current, so clicks and keyboard
			// moves pass over it.
			templates.CanBeSelected = false;
			templates.CanBeCurrent = false;
			templates.TitleFormat = StringTable.GroupTitleFormat();
			templates.BackColor = color;
			templates.Font = font;

			Xceed.Grid.GroupMargin groupstyle = new Xceed.Grid.GroupMargin();
			groupstyle.BackColor = color;

			group = new Xceed.Grid.Group(groupstyle);
			group.GroupBy = value.Name;
			group.HeaderRows.Add(templates);
			group.BackColor = color;
			// GroupByRowTitle is set only for a non-empty Description; otherwise the group keeps
			// its default title.
			if (!string.IsNullOrEmpty(value.Description))
			{
				group.GroupByRowTitle = value.Description;
			}

			grid.GroupTemplates.Add(group);
		}

		private enum OsVersion
		{
			Windows95 = 0,
			Windows98 = 1,
			Windows98SE = 2,
			WindowsME = 3,
			WindowsNT3 = 4,
			WindowsNT4 = 5,
			Windows2000 = 6,
			WindowsXP = 7,
			Windows2003 = 8,
			WindowsVista = 9,
		}
	}
}
