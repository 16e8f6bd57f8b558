/*
 * Builds or refreshes an Office command bar, and the popups under it, from a list of Action
 * objects. Each control is looked up by its Tag before a new one is added, so running the build
 * again updates existing buttons, popups and combos instead of duplicating them. Menu actions
 * recurse into their sub-actions through a private overload that works on popups and also handles
 * Checked buttons. Each button gets the controller's Click delegate and is recorded in the
 * caller's table by command; combos get the Change delegate and are kept in a static list. Group
 * breaks are marked by hidden buttons tagged with the command plus "Empty".
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Office = Microsoft.Office.Core;
using GALRIRIX.ReportLib;

namespace GALRIRIX.ReportLib.OfficeAddin
{
    public enum ActionTypes
    {
        Empty,
        Default,
        Icon,
        IconText,
        Checked,
        ComboBox,
        Menu,
        TextBox
    }

    public class ToolBarHelper
    {
        /// <summary>
        /// Holds the controller from the latest build; every overload stores the one it is given,
        /// and the controls receive its Click and Change delegates.
        /// </summary>
        private static BaseWordController m_Controller;

        /// <summary>
        /// Keeps the combo wrappers alive so that their Change handlers stay attached.
        /// </summary>
        private static ArrayList m_Combos = new ArrayList();

        /// <summary>
        /// Private constructor: the class offers only static members.
        /// </summary>
        private ToolBarHelper()
        {

        }

        /// <summary>
        /// Returns the first bar whose Name equals PluginConfig.TheInstance.BarName, or null if
        /// none matches.
        /// </summary>
        public static Office.CommandBar FindBar(Office.CommandBars bars)
        {
            foreach (Office.CommandBar b in bars)
            {
                if (b.Name == PluginConfig.TheInstance.BarName)
                {
                    return b;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first control in the given collection whose Tag equals command, or null.
        /// Only that collection is searched, not the controls inside its popups, so each popup
        /// level repeats the lookup on its own Controls.
        /// </summary>
        public static Office.CommandBarControl FindControl(string command, IEnumerable controls)
        {
            foreach (Office.CommandBarControl c in controls)
            {
                if (c.Tag == command)
                {
                    return c;
                }
            }
            return null;
        }

        public static void CreateCommandBarControl(Office.CommandBar commandBar, BaseWordController controller, ArrayList actions, Hashtable buttons)
        {
            // Stored before the loop because every case below subscribes m_Controller's delegates.
            m_Controller = controller;

            // Actions are processed in list order, so new controls are added in that order.
            foreach (Action a in actions)
            {
                switch (a.ActionType)
                {
                    case ActionTypes.Menu:
                        // A Menu action becomes a popup; an existing popup with the same tag is
                        // reused, and its children are built from PrSubAction by the popup
                        // overload.
                        Office.CommandBarPopup pop = FindControl(a.Command, commandBar.Controls) as Office.CommandBarPopup;
                        if (pop == null)
                        {
                            pop = commandBar.Controls.Add(Office.MsoControlType.msoControlPopup) as Office.CommandBarPopup;
                        }
                        pop.Tag = a.Command;
                        pop.Caption = a.Title;
                        CreateCommandBarControl(pop, controller, a.PrSubAction, buttons);
                        pop.BeginGroup = a.BeginGroup;
                        break;
                    case ActionTypes.Icon:
                        Office.CommandBarButton btn = FindControl(a.Command, commandBar.Controls) as Office.CommandBarButton;
                        if (btn == null)
                        {
                            btn = commandBar.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        // The icon-only style shows no caption, so the title also goes into the
                        // tooltip.
                        btn.Style = Office.MsoButtonStyle.msoButtonIcon;
                        btn.Tag = a.Command;
                        btn.Caption = a.Title;
                        btn.TooltipText = a.Title;
                        // PasteFace reads the image from the clipboard, so the image is placed
                        // there first, which replaces whatever was on the clipboard. When no image
                        // loads, the button keeps its current face.
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName));
                            btn.PasteFace();
                        }
                        // OnAction comes from PluginConfig and is the same for every button; the
                        // command itself travels in Tag, which BtnClick reads.
                        btn.OnAction = PluginConfig.TheInstance.OnAction;
                        btn.BeginGroup = a.BeginGroup;
                        // On a rebuild the button is reused, so the handler is removed before it
                        // is added again and a click reaches the controller once.
                        btn.Click -= m_Controller.Click;
                        btn.Click += m_Controller.Click;
                        // The first button registered for a command stays in the table;
                        // Hashtable.Add would throw on a repeated key, so later buttons are
                        // skipped.
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn);
                        }
                        break;
                    case ActionTypes.IconText:
                        Office.CommandBarButton btn2 = FindControl(a.Command, commandBar.Controls) as Office.CommandBarButton;
                        if (btn2 == null)
                        {
                            btn2 = commandBar.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        // With icon and caption style the title is visible, so no tooltip is set
                        // here.
                        btn2.Style = Office.MsoButtonStyle.msoButtonIconAndCaption;
                        btn2.Tag = a.Command;
                        btn2.Caption = a.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName));
                            btn2.PasteFace();
                        }
                        btn2.OnAction = PluginConfig.TheInstance.OnAction;
                        btn2.BeginGroup = a.BeginGroup;
                        btn2.Click -= m_Controller.Click;
                        btn2.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn2);
                        }
                        break;
                    // Default actions are caption-only buttons with no image.
                    case ActionTypes.Default:
                        Office.CommandBarButton btn3 = FindControl(a.Command, commandBar.Controls) as Office.CommandBarButton;
                        if (btn3 == null)
                        {
                            btn3 = commandBar.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        btn3.Style = Office.MsoButtonStyle.msoButtonCaption;
                        btn3.Tag = a.Command;
                        btn3.Caption = a.Title;
                        btn3.OnAction = PluginConfig.TheInstance.OnAction;
                        btn3.BeginGroup = a.BeginGroup;
                        btn3.Click -= m_Controller.Click;
                        btn3.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn3);
                        }
                        break;
                    case ActionTypes.ComboBox:
                        Office.CommandBarComboBox combo = FindControl(a.Command, commandBar.Controls) as Office.CommandBarComboBox;
                        if (combo == null)
                        {
                            // Items are added only when the combo is created, so a rebuild does
                            // not append them again. Office item indexes start at 1, hence IndexOf
                            // + 1: the first sub-action goes to index 1 and the third to index 3.
                            combo = commandBar.Controls.Add(Office.MsoControlType.msoControlDropdown) as Office.CommandBarComboBox;
                            foreach (Action ac in a.SubActions)
                            {
                                combo.AddItem(ac.Title, a.SubActions.IndexOf(ac) + 1);
                            }
                        }
                        combo.Style = Office.MsoComboStyle.msoComboLabel;
                        combo.Tag = a.Command;
                        combo.BeginGroup = a.BeginGroup;
                        combo.Change -= m_Controller.Change;
                        combo.Change += m_Controller.Change;
                        // A reused combo is already in the list, so it is stored only once.
                        if (!m_Combos.Contains(combo))
                        {
                            m_Combos.Add(combo);
                        }
                        combo.DropDownWidth = 150;
                        combo.Width = 250;
                        break;
                    // An Empty action adds only the hidden group marker and no visible control.
                    case ActionTypes.Empty:
                        CreateEndGroup(commandBar, a);
                        break;
                    // Checked, TextBox and any other type add no control at this level.
                    default:
                        break;
                }

                // The marker is added after the action's own control. For an Empty action with
                // EndGroup set, the second call finds the marker from the first call by its tag,
                // so only one marker exists.
                if (a.EndGroup)
                {
                    CreateEndGroup(commandBar, a);
                }
            }
        }

        /// <summary>
        /// Popup counterpart of the public overload: the same cases are applied to the popup's
        /// Controls, and Checked buttons are added as well. Actions arrive as an array, as
        /// PrSubAction supplies them, and nested Menu actions recurse here again to any depth.
        /// </summary>
        private static void CreateCommandBarControl(Office.CommandBarPopup commandBarPopup, BaseWordController controller, Action[] actions, Hashtable buttons)
        {
            m_Controller = controller;

            foreach (Action a in actions)
            {
                switch (a.ActionType)
                {
                    case ActionTypes.Menu:
                        Office.CommandBarPopup pop = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarPopup;
                        if (pop == null)
                        {
                            pop = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlPopup) as Office.CommandBarPopup;
                        }
                        pop.Tag = a.Command;
                        pop.Caption = a.Title;
                        // Nested popups are handled by this same method, one level for each Menu
                        // action.
                        CreateCommandBarControl(pop, controller, a.PrSubAction, buttons);
                        pop.BeginGroup = a.BeginGroup;
                        break;
                    case ActionTypes.Icon:
                        // Lookups search only this popup's controls, so a command used in two
                        // popups yields two buttons, but only the first one reaches the buttons
                        // table.
                        Office.CommandBarButton btn = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarButton;
                        if (btn == null)
                        {
                            btn = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        btn.Style = Office.MsoButtonStyle.msoButtonIcon;
                        btn.Tag = a.Command;
                        btn.Caption = a.Title;
                        btn.TooltipText = a.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName));
                            btn.PasteFace();
                        }
                        btn.OnAction = PluginConfig.TheInstance.OnAction;
                        btn.BeginGroup = a.BeginGroup;
                        btn.Click -= m_Controller.Click;
                        btn.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn);
                        }
                        break;
                    case ActionTypes.IconText:
                        Office.CommandBarButton btn2 = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarButton;
                        if (btn2 == null)
                        {
                            btn2 = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        btn2.Style = Office.MsoButtonStyle.msoButtonIconAndCaption;
                        btn2.Tag = a.Command;
                        btn2.Caption = a.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, a.ImageName));
                            btn2.PasteFace();
                        }
                        btn2.OnAction = PluginConfig.TheInstance.OnAction;
                        btn2.BeginGroup = a.BeginGroup;
                        btn2.Click -= m_Controller.Click;
                        btn2.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn2);
                        }
                        break;
                    case ActionTypes.Default:
                        Office.CommandBarButton btn3 = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarButton;
                        if (btn3 == null)
                        {
                            btn3 = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        btn3.Style = Office.MsoButtonStyle.msoButtonCaption;
                        btn3.Tag = a.Command;
                        btn3.Caption = a.Title;
                        btn3.OnAction = PluginConfig.TheInstance.OnAction;
                        btn3.BeginGroup = a.BeginGroup;
                        btn3.Click -= m_Controller.Click;
                        btn3.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn3);
                        }
                        break;
                    case ActionTypes.ComboBox:
                        Office.CommandBarComboBox combo = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarComboBox;
                        if (combo == null)
                        {
                            combo = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlDropdown) as Office.CommandBarComboBox;
                            foreach (Action ac in a.SubActions)
                            {
                                combo.AddItem(ac.Title, a.SubActions.IndexOf(ac) + 1);
                            }
                        }
                        combo.Style = Office.MsoComboStyle.msoComboLabel;
                        combo.Tag = a.Command;
                        // Inside a popup, the combo also gets the action title as its caption.
                        combo.Caption = a.Title;
                        combo.BeginGroup = a.BeginGroup;
                        combo.Change -= m_Controller.Change;
                        combo.Change += m_Controller.Change;
                        if (!m_Combos.Contains(combo))
                        {
                            m_Combos.Add(combo);
                        }
                        combo.DropDownWidth = 150;
                        combo.Width = 250;
                        break;
                    // Checked actions become plain caption buttons. When their command starts with
                    // BaseWordController.GroupPrefix, InitCheckedGroups groups them, and BtnClick
                    // calls UpdateChecked on each click to set the pressed state.
                    case ActionTypes.Checked:
                        Office.CommandBarButton btn4 = FindControl(a.Command, commandBarPopup.Controls) as Office.CommandBarButton;
                        if (btn4 == null)
                        {
                            btn4 = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
                        }
                        btn4.Style = Office.MsoButtonStyle.msoButtonCaption;
                        btn4.Tag = a.Command;
                        btn4.Caption = a.Title;
                        btn4.OnAction = PluginConfig.TheInstance.OnAction;
                        btn4.BeginGroup = a.BeginGroup;
                        btn4.Click -= m_Controller.Click;
                        btn4.Click += m_Controller.Click;
                        if (!buttons.ContainsKey(a.Command))
                        {
                            buttons.Add(a.Command, btn4);
                        }
                        break;
                    case ActionTypes.Empty:
                        CreateEndGroup(commandBarPopup, a);
                        break;
                    default:
                        break;
                }

                if (a.EndGroup)
                {
                    CreateEndGroup(commandBarPopup, a);
                }
            }
        }

        /// <summary>
        /// Adds or reuses an invisible caption button tagged with the action's command plus "Empty"
        /// (Save gives SaveEmpty) and sets BeginGroup on it. Because the tag is looked up first,
        /// repeated builds keep a single marker per command.
        /// </summary>
        private static void CreateEndGroup(Office.CommandBar commandBar, Action action)
        {
            Office.CommandBarButton btn = FindControl(action.Command + "Empty", commandBar.Controls) as Office.CommandBarButton;
            if (btn == null)
            {
                btn = commandBar.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
            }
            btn.Style = Office.MsoButtonStyle.msoButtonCaption;
            btn.Tag = action.Command + "Empty";
            btn.BeginGroup = true;
            btn.Visible = false;
        }

        /// <summary>
        /// Places the same marker in a popup's Controls, so group breaks inside menus follow the
        /// same tag rule.
        /// </summary>
        private static void CreateEndGroup(Office.CommandBarPopup commandBarPopup, Action action)
        {
            Office.CommandBarButton btn = FindControl(action.Command + "Empty", commandBarPopup.Controls) as Office.CommandBarButton;
            if (btn == null)
            {
                btn = commandBarPopup.Controls.Add(Office.MsoControlType.msoControlButton) as Office.CommandBarButton;
            }
            btn.Style = Office.MsoButtonStyle.msoButtonCaption;
            btn.Tag = action.Command + "Empty";
            btn.BeginGroup = true;
            btn.Visible = false;
        }

    }
}
