/*
 * Fills an Xceed SmartToolBar from an array of MenuEntry descriptions and keeps the resulting
 * items in step with an INodeContainer. PopulateToolBar stores the container in the toolbar's Tag,
 * subscribes OnNodeChanged to the container's node, and turns each entry into a tool chosen by its
 * MergeType, recursing into child entries through BuildSubItems and AddComboBoxItems. Every
 * created item keeps its MenuEntry in Tag. Clicks go to OnItemClick, which finds the container
 * through the toolbar's Tag and passes it the entry name. Visibility and check state are
 * recomputed from the container after a click or when the node reports the StringTable.BON()
 * message.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using AmaCore;
using App.Quarters;
using App.Resources;
using App.Search;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.MenuBar;
using Xceed.SmartUI.Controls.ToolBar;

namespace Dialogs2
{
	[ComVisible(true)]
	public class ToolBarBuilder
	{
		public ToolBarBuilder()
		{
		}

		/// <summary>
		/// Does nothing when entries is Nothing. The container is placed on toolBar.Tag before any
		/// items exist, because OnItemClick later reads it from there. Entries whose MergeType
		/// matches no branch yield null and are left out.
		/// </summary>
		public static void PopulateToolBar(SmartToolBar toolBar, MenuEntry[] entries, INodeContainer container, Type resourceType)
		{
			if (!Microsoft.VisualBasic.Information.IsNothing(entries))
			{
				StyleHelper.ApplyToolBarStyle(toolBar);
				toolBar.Tag = container;
				((NotifierBase)container.Node).AddHandler(new ValueChangedHandler(OnNodeChanged));
				for (int index = 0, length = entries.Length; index < length; index += 1)
				{
					MenuEntry entry = entries[index];
					SmartItem smartItem;
					// A styled entry whose GetChildren() is true and whose MergeType is NormalAlt,
					// Extra or ExtraAlt becomes one of the image button kinds; every other entry,
					// styled or not, goes through CreateToolItem.
					if (entry is StyledMenuItem && ((StyledMenuItem)entry).GetChildren() && entry.MergeType == ShapeKind.NormalAlt)
					{
						smartItem = CreateImageButton((StyledMenuItem)entry, resourceType);
					}
					else if (entry is StyledMenuItem && ((StyledMenuItem)entry).GetChildren() && entry.MergeType == ShapeKind.Extra)
					{
						smartItem = ToolBarBuilder.CreateImageButtonMenu(entry, resourceType);
					}
					else if (entry is StyledMenuItem && ((StyledMenuItem)entry).GetChildren() && entry.MergeType == ShapeKind.ExtraAlt)
					{
						smartItem = ToolBarBuilder.CreateImageButtonMixed(entry, resourceType);
					}
					else
					{
						smartItem = ToolBarBuilder.CreateToolItem(entry, resourceType);
					}
					if (entry is StyledMenuItem && smartItem != null)
					{
						// For styled entries, the hint replaces any tooltip that ApplyTextAndFont
						// set from the entry text.
						smartItem.ToolTipText = ((StyledMenuItem)entry).GetHint();
					}

					if (smartItem != null)
					{
						toolBar.Items.Add(smartItem);
					}
				}
			}
		}

		private static SmartItem CreateImageButton(StyledMenuItem entry, Type resourceType)
		{
			return ToolBarBuilder.InitializeImageItem(new ImageButtonTool(entry.GetActive()), entry, resourceType);
		}

		private static SmartItem CreateImageButtonMenu(MenuEntry entry, Type resourceType)
		{
			SmartItem smartItem = ToolBarBuilder.InitializeImageItem(new ImageButtonMenuTool(), entry, resourceType);
			ToolBarBuilder.BuildSubItems(smartItem, entry.GetChildren(), resourceType);

			return smartItem;
		}

		private static SmartItem CreateImageButtonMixed(MenuEntry entry, Type resourceType)
		{
			SmartItem smartItem = ToolBarBuilder.InitializeImageItem(new ImageButtonMixedTool(), entry, resourceType);
			ToolBarBuilder.BuildSubItems(smartItem, entry.GetChildren(), resourceType);

			return smartItem;
		}

		/// <summary>
		/// Shared setup for the three image button kinds: Tag and Key come from the entry, then
		/// text or tooltip and font, then the image named by entry.Hint looked up against
		/// resourceType, then the common click handler. Note that entry.Hint is the image name
		/// here, while a styled entry's tooltip comes from GetHint().
		/// </summary>
		private static SmartItem InitializeImageItem(SmartItem item, MenuEntry entry, Type resourceType)
		{
			item.Tag = entry;
			item.Key = entry.Name;
			ToolBarBuilder.ApplyTextAndFont(item, entry);
			item.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
			item.Click += new SmartItemClickEventHandler(ToolBarBuilder.OnItemClick);
			return item;
		}

		/// <summary>
		/// Maps MergeType to a toolbar tool. Normal becomes a separator with no key, text or click
		/// handler; NormalAlt a text-and-image button; Large a check tool; LargeAlt a combo box
		/// filled by AddComboBoxItems; Extra and ExtraAlt menu-carrying tools filled by
		/// BuildSubItems; Maximum a text box. Any other MergeType returns null.
		/// </summary>
		private static SmartItem CreateToolItem(MenuEntry entry, Type resourceType)
		{
			SmartItem smartItem = null;
			checked
			{
				switch (entry.MergeType)
				{
				case ShapeKind.Normal:
					smartItem = new SeparatorTool();
					smartItem.Tag = entry;
					break;
				case ShapeKind.NormalAlt:
					smartItem = new TextImageTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					ToolBarBuilder.ApplyTextAndFont(smartItem, entry);
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.Click += ToolBarBuilder.OnItemClick;
					break;
				case ShapeKind.Large:
					smartItem = new CheckTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					ToolBarBuilder.ApplyTextAndFont(smartItem, entry);
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.Click += ToolBarBuilder.OnItemClick;
					break;
				case ShapeKind.LargeAlt:
					smartItem = new ComboBoxTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					// The combo box and the text box below take entry.Text directly instead of
					// going through ApplyTextAndFont, so no font style is applied to them.
					smartItem.Text = entry.Text;
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.FitWidthToLayout = true;
					smartItem.FitHeightToLayout = true;
					smartItem.Click += ToolBarBuilder.OnItemClick;
					ToolBarBuilder.AddComboBoxItems(smartItem, entry.GetChildren());
					break;
				case ShapeKind.Extra:
					smartItem = new TextImageMenuTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					ToolBarBuilder.ApplyTextAndFont(smartItem, entry);
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.Click += ToolBarBuilder.OnItemClick;
					ToolBarBuilder.BuildSubItems(smartItem, entry.GetChildren(), resourceType);
					break;
				case ShapeKind.ExtraAlt:
					smartItem = new TextImageMixedTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					ToolBarBuilder.ApplyTextAndFont(smartItem, entry);
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.Click += ToolBarBuilder.OnItemClick;
					ToolBarBuilder.BuildSubItems(smartItem, entry.GetChildren(), resourceType);
					break;
				case ShapeKind.Maximum:
					smartItem = new TextBoxTool();
					smartItem.Tag = entry;
					smartItem.Key = entry.Name;
					smartItem.Text = entry.Text;
					smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
					smartItem.Click += ToolBarBuilder.OnItemClick;
					break;
				}
				return smartItem;
			}
		}

		/// <summary>
		/// Styled entries with GetSecondary() true show their text on the item; every other entry
		/// shows it only as a tooltip. Styled entries also get a copy of the item's font carrying
		/// their own style.
		/// </summary>
		private static void ApplyTextAndFont(SmartItem item, MenuEntry entry)
		{
			bool isStyled = entry is StyledMenuItem;
			if (entry is StyledMenuItem && ((StyledMenuItem)entry).GetSecondary())
			{
				item.Text = entry.Text;
			}
			else
			{
				item.ToolTipText = entry.Text;
			}
			if (isStyled)
			{
				item.Font = new System.Drawing.Font(item.Font, ((StyledMenuItem)entry).GetFontStyle());
			}
		}

		/// <summary>
		/// The container comes from the Tag of the control owning the item, as set by
		/// PopulateToolBar; if that Tag is not an INodeContainer, the click is ignored. The item
		/// Tag is cast directly to MenuEntry, which holds for every item built here. After the name
		/// is passed to container.Children.Path, the parent item's state is recomputed.
		/// </summary>
		private static void OnItemClick(object sender, SmartItemClickEventArgs e)
		{
			INodeContainer container = ((Control)((SmartItemEventArgs)e).Item.ParentSmartControl).Tag as INodeContainer;
			if (container != null)
			{
				container.Children.Path(((MenuEntry)((SmartItemEventArgs)e).Item.Tag).Name);
				if (((SmartItemEventArgs)e).Item != null)
				{
					UpdateItemState(((SmartItemEventArgs)e).Item.ParentItem, container);
				}
			}
		}

		private static void OnNodeChanged(object sender, MessageEventArgs e)
		{
			// Reacts only to the message equal to StringTable.BON(), compared as a binary,
			// case-sensitive string. The toolbar travels as the message value, and sender is
			// expected to be an IDataTableSource whose Source is the container.
			if (Operators.CompareString(e.Message, StringTable.BON(), false) == 0)
			{
				IDataTableSource source = sender as IDataTableSource;
				RefreshToolBarState(e.GetValue() as SmartToolBar, source.Source);
			}
		}

		/// <summary>
		/// A null toolbar is ignored; otherwise its items are re-evaluated and the toolbar is
		/// repainted.
		/// </summary>
		public static void RefreshToolBarState(SmartToolBar toolBar, INodeContainer container)
		{
			if (toolBar != null)
			{
				UpdateItemsVisibility(toolBar.Items, container);
				toolBar.Refresh(true);
			}
		}

		/// <summary>
		/// Visits items depth-first. Children of an item that ends up hidden are not visited, so
		/// they keep their previous Visible value.
		/// </summary>
		public static void UpdateItemsVisibility(IEnumerable items, INodeContainer container)
		{
			IEnumerator enumerator = default(IEnumerator);
			try
			{
				enumerator = items.GetEnumerator();
				while (enumerator.MoveNext())
				{
					SmartItem smartItem = (SmartItem)enumerator.Current;
					smartItem.Visible = UpdateItemState(smartItem, container);
					if (smartItem.Visible)
					{
						UpdateItemsVisibility(smartItem.Items, container);
					}
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					((IDisposable)enumerator).Dispose();
				}
			}
		}

		/// <summary>
		/// Returns whether item should be visible. A null item, or one without a MenuEntry Tag, is
		/// not. Otherwise visibility follows container.Children.Exists for the entry name, and a
		/// CheckTool's Checked is taken from container.Children.Remove for that name. An item with
		/// children stays visible only if at least one child is; for example, a parent whose own
		/// name exists but whose two children's names do not returns false.
		/// </summary>
		public static bool UpdateItemState(SmartItem item, INodeContainer container)
		{
			bool flag = false;
			bool result;
			if (item == null)
			{
				result = flag;
			}
			else
			{
				MenuEntry entry = item.Tag as MenuEntry;
				if (entry != null)
				{
					flag = container.Children.Exists(entry.Name);
					CheckTool checkTool = item as CheckTool;
					if (checkTool != null)
					{
						checkTool.Checked = container.Children.Remove(entry.Name);
					}
				}
				if (!flag)
				{
					result = flag;
				}
				else
				{
					if (item.Items.Count > 0)
					{
						flag = false;
					}
					IEnumerator enumerator = default(IEnumerator);
					try
					{
						enumerator = ((IEnumerable)item.Items).GetEnumerator();
						while (enumerator.MoveNext())
						{
							// Every child is evaluated with no early exit, so each child's check
							// state is refreshed even after a visible child has been found.
							if (ToolBarBuilder.UpdateItemState((SmartItem)enumerator.Current, container))
							{
								flag = true;
							}
						}
					}
					finally
					{
						if (enumerator is IDisposable)
						{
							((IDisposable)enumerator).Dispose();
						}
					}
					result = flag;
				}
			}
			return result;
		}

		/// <summary>
		/// Builds menu items under parent, recursing for Extra and ExtraAlt entries. Only Normal,
		/// NormalAlt, Large, Extra and ExtraAlt are handled; any other MergeType, LargeAlt and
		/// Maximum included, gives null and is skipped. Sub items get no Key, and their text is set
		/// directly rather than through ApplyTextAndFont.
		/// </summary>
		private static void BuildSubItems(SmartItem parent, MenuEntry[] entries, Type resourceType)
		{
			checked
			{
				int length = entries.Length;
				for (int index = 0; index < length; index++)
				{
					MenuEntry entry = entries[index];
					SmartItem smartItem = null;
					switch (entry.MergeType)
					{
					case ShapeKind.Normal:
						smartItem = new SeparatorMenuItem();
						smartItem.Tag = entry;
						break;
					case ShapeKind.NormalAlt:
						smartItem = new Xceed.SmartUI.Controls.MenuBar.MenuItem(entry.Text);
						smartItem.Tag = entry;
						smartItem.ToolTipText = entry.Text;
						smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
						smartItem.Click += ToolBarBuilder.OnItemClick;
						break;
					case ShapeKind.Large:
						// The entry's Checked value is copied into the item's Grouped property.
						smartItem = new CheckMenuItem(entry.Text)
						{
							Grouped = entry.Checked
						};
						smartItem.Tag = entry;
						smartItem.ToolTipText = entry.Text;
						smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
						smartItem.Click += ToolBarBuilder.OnItemClick;
						break;
					case ShapeKind.Extra:
						smartItem = new PopupMenuItem(entry.Text);
						smartItem.Tag = entry;
						smartItem.ToolTipText = entry.Text;
						smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
						smartItem.Click += ToolBarBuilder.OnItemClick;
						BuildSubItems(smartItem, entry.GetChildren(), resourceType);
						break;
					case ShapeKind.ExtraAlt:
					{
						smartItem = new Tool(entry.Text);
						smartItem.Tag = entry;
						smartItem.ToolTipText = entry.Text;
						smartItem.Image = ImageFactory.LoadEmbeddedImage(resourceType, entry.Hint);
						smartItem.Click += ToolBarBuilder.OnItemClick;
						ToolBarBuilder.BuildSubItems(smartItem, entry.GetChildren(), resourceType);
						break;
					}
					}
					// Styled entries get their font style on every kind of sub item, separators
					// included.
					if (entry is StyledMenuItem && smartItem != null)
					{
						smartItem.Font = new System.Drawing.Font(smartItem.Font, ((StyledMenuItem)entry).GetFontStyle());
					}
					if (smartItem != null)
					{
						parent.Items.Add(smartItem);
					}
				}
			}
		}

		/// <summary>
		/// Only NormalAlt entries become combo box items, each keyed by the entry name; every other
		/// entry is skipped.
		/// </summary>
		private static void AddComboBoxItems(SmartItem parent, MenuEntry[] entries)
		{
			checked
			{
				for (int index = 0, length = entries.Length; index < length; index += 1)
				{
					MenuEntry entry = entries[index];
					SmartItem smartItem = null;
					if (entry.MergeType == ShapeKind.NormalAlt)
					{
						smartItem = new ComboBoxItem(entry.Text);
						smartItem.Tag = entry;
						smartItem.Key = entry.Name;
						smartItem.ToolTipText = entry.Text;
						smartItem.Click += OnItemClick;
					}
					if (smartItem != null)
					{
						parent.Items.Add(smartItem);
					}
				}
			}
		}
	}
}
