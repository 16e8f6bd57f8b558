/*
 * Turns a tree of Action entries into Office command bar controls and wires their events to a
 * controller. CreateCommandBarControl walks the actions for a top-level bar and recurses through a
 * private overload for pop-up menus. For each entry it first looks for an existing control whose
 * Tag equals the action's command, and adds a new control only when none is found, so rebuilding
 * the same bar refreshes controls in place. Created buttons are recorded in a caller-supplied
 * table keyed by command, their clicks go to the controller, and group edges get hidden
 * placeholder buttons.
 */
using Microsoft.Office.Core;
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    public class ToolBarHelper
    {
        /// <summary>
        /// Overwritten at the start of every build call, so the Click and Change handlers
        /// subscribed during a call come from the controller passed to that call.
        /// </summary>
        private static BaseWordController m_Controller;
        
        private ToolBarHelper()
        {
        }

        /// <summary>
        /// Linear scan of all command bars by name; returns the first match, or null so that the
        /// caller can create the bar.
        /// </summary>
        public static CommandBar FindBar(CommandBars bars)
        {
            foreach (CommandBar bar in bars)
            {
                if (bar.Name == PluginConfig.TheInstance.BarName)
                {
                    return bar;
                }
            }
            return null;
        }

        /// <summary>
        /// Matches on Tag, which the builders set to the action's full dotted command, and returns
        /// the first match or null. Callers cast the result directly, so a control found under a
        /// command has to be of the kind that action expects.
        /// </summary>
        public static CommandBarControl FindControl(string command, IEnumerable controls)
        {
            foreach (CommandBarControl controlL in controls)
            {
                if (controlL.Tag == command)
                {
                    return controlL;
                }
            }
            return null;
        }

        /*Метод необходим для создания кнопок на ленте*/
        public static void CreateCommandBarControl(CommandBar commandBar, BaseWordController controller, ArrayList actions, Hashtable buttons)
        {
            /*Статическая переменная, содержащая ссылку на контроллер*/
            m_Controller = controller;
            /*Цикл перебирает все действия, которые будут добавляться на ленту*/
            foreach (Action action in actions)
            {
                // The top-level bar handles Menu, Icon, IconText, Default, ComboBox and Empty.
                // There is no Checked case here, so a Checked action placed directly on the bar
                // creates no control, though its EndGroup flag is still honoured below.
                switch (action.ActionType)
                {
                    case ActionTypes.Menu:
                        //если действие является типом Меню
                        CommandBarPopup commandBarPopup = (CommandBarPopup) FindControl(action.Command, commandBar.Controls);
                        //если pop-up меню не является частью бара, то оно создаётся
                        if (commandBarPopup == null)
                          commandBarPopup = (CommandBarPopup) commandBar.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, Missing.Value);

                        //задаются тег и заголовок меню, затем создаются вложенные действия
                        commandBarPopup.Tag = action.Command;
                        // Tag and Caption are set before the children are built, and BeginGroup
                        // only after the recursion returns.
                        commandBarPopup.Caption = action.Title;
                        // Recurses through the pop-up overload with the typed sub-action array.
                        // Look-ups there search only this pop-up's controls, so the same command
                        // under two different menus yields two separate controls.
                        CreateCommandBarControl(commandBarPopup, controller, action.PrSubAction, buttons);
                        commandBarPopup.BeginGroup = action.BeginGroup;
                        break;
                    case ActionTypes.Icon:
                        //если действие Icon, создается кнопка с иконкой
                        CommandBarButton commandBarButton = (CommandBarButton) FindControl(action.Command, commandBar.Controls);
                        if (commandBarButton == null)
                            commandBarButton =
                                (CommandBarButton)
                                commandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
                        // Icon-only style; the title is still kept in Caption and TooltipText.
                        commandBarButton.Style = MsoButtonStyle.msoButtonIcon;
                        commandBarButton.Tag = action.Command;
                        commandBarButton.Caption = action.Title;
                        commandBarButton.TooltipText = action.Title;
                        //проверка, есть ли иконка среди ресурсов сборки надстройки
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            // The image is loaded a second time and put on the clipboard because
                            // PasteFace takes the button face from the clipboard; whatever the
                            // clipboard held before is replaced. With no matching resource, the
                            // button keeps its default face.
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            commandBarButton.PasteFace();
                        }
                        // Every button gets the same OnAction value pointing at the add-in's
                        // ProgId; buttons are told apart only by their Tag.
                        commandBarButton.OnAction = PluginConfig.TheInstance.OnAction;
                        commandBarButton.BeginGroup = action.BeginGroup;
                        //обработчик контроллера подписывается на нажатие кнопки
                        ((_CommandBarButtonEvents_Event)commandBarButton).Click += m_Controller.Click;
                        //кнопка добавляется в таблицу кнопок, если её там ещё нет
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, commandBarButton);
                        break;
                    // Same steps as Icon, but icon and caption are shown together and no tooltip
                    // is set.
                    case ActionTypes.IconText:
                        CommandBarButton button = (CommandBarButton) FindControl(action.Command, commandBar.Controls);
                        if (button == null)
                            button =
                                (CommandBarButton)
                                commandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value, Missing.Value);
                        button.Style = MsoButtonStyle.msoButtonIconAndCaption;
                        button.Tag = action.Command;
                        button.Caption = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            button.PasteFace();
                        }
                        button.OnAction = PluginConfig.TheInstance.OnAction;
                        button.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)button).Click += m_Controller.Click;
                        // Keyed by the full command, so when a command repeats, the first control
                        // registered for it stays in the table.
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, button);
                        break;
                    // Caption-only button with no image look-up.
                    case ActionTypes.Default:
                        CommandBarButton defaultButton = (CommandBarButton) FindControl(action.Command, commandBar.Controls);
                        if (defaultButton == null)
                            defaultButton =
                                (CommandBarButton)
                                commandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value,
                                                       Missing.Value);
                        defaultButton.Style = MsoButtonStyle.msoButtonCaption;
                        defaultButton.Tag = action.Command;
                        defaultButton.Caption = action.Title;
                        defaultButton.OnAction = PluginConfig.TheInstance.OnAction;
                        defaultButton.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)defaultButton).Click += m_Controller.Click;
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, defaultButton);
                        break;
                    case ActionTypes.ComboBox:
                        CommandBarComboBox commandBarComboBox = (CommandBarComboBox) FindControl(action.Command, commandBar.Controls);
                        // List items are added only when the dropdown is first created, so an
                        // existing dropdown is not refilled on a rebuild. Item indexes start at 1
                        // in sub-action order: three sub-actions become items 1, 2 and 3.
                        if (commandBarComboBox == null)
                        {
                            commandBarComboBox =
                                (CommandBarComboBox)
                                commandBar.Controls.Add(MsoControlType.msoControlDropdown, Missing.Value, Missing.Value,
                                                       Missing.Value, Missing.Value);
                            foreach (Action subAction in action.SubActions)
                                commandBarComboBox.AddItem(subAction.Title, action.SubActions.IndexOf(subAction) + 1);
                        }
                        // On the top-level bar no Caption is set for the combo box, unlike inside
                        // pop-ups. The widths of 250 for the box and 150 for its list are applied
                        // on every build.
                        commandBarComboBox.Style = MsoComboStyle.msoComboLabel;
                        commandBarComboBox.Tag = action.Command;
                        commandBarComboBox.BeginGroup = action.BeginGroup;
                        ((_CommandBarComboBoxEvents_Event)commandBarComboBox).Change += m_Controller.Change;
                        commandBarComboBox.DropDownWidth = 150;
                        commandBarComboBox.Width = 250;
                        break;
                    // Empty creates nothing but the hidden group marker.
                    case ActionTypes.Empty:
                        CreateEndGroup(commandBar, action);
                        break;
                }
                // Checked after the switch for every action, so an Empty action that also has
                // EndGroup set calls CreateEndGroup twice; the second call finds the marker by its
                // tag and reuses it.
                if (action.EndGroup)
                    CreateEndGroup(commandBar, action);
            }
        }
        
        /// <summary>
        /// Same steps as the public overload, but controls go into a pop-up's Controls, combo boxes
        /// also get a caption, and Checked entries are handled. It is reached only through Menu
        /// actions.
        /// </summary>
        private static void CreateCommandBarControl(CommandBarPopup commandBarPopup, BaseWordController controller, Action[] actions, Hashtable buttons)
        {
            m_Controller = controller;
            foreach (Action action in actions)
            {
                switch (action.ActionType)
                {
                    case ActionTypes.Menu:
                        CommandBarPopup bar = (CommandBarPopup) FindControl(action.Command, commandBarPopup.Controls);
                        if (bar == null)
                            bar = (CommandBarPopup) commandBarPopup.Controls.Add(MsoControlType.msoControlPopup, Missing.Value, Missing.Value, Missing.Value, Missing.Value);

                        bar.Tag = action.Command;
                        bar.Caption = action.Title;
                        // Nested menus recurse again, so the menu depth follows the depth of the
                        // Action tree built by Action.Activator.
                        CreateCommandBarControl(bar, controller, action.PrSubAction, buttons);
                        bar.BeginGroup = action.BeginGroup;
                        break;
                    case ActionTypes.Icon:
                        CommandBarButton commandBarButton = (CommandBarButton) FindControl(action.Command, commandBarPopup.Controls);
                        if (commandBarButton == null)
                            commandBarButton =
                                (CommandBarButton)
                                commandBarPopup.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value,
                                                            Missing.Value, Missing.Value);
                        commandBarButton.Style = MsoButtonStyle.msoButtonIcon;
                        commandBarButton.Tag = action.Command;
                        commandBarButton.Caption = action.Title;
                        commandBarButton.TooltipText = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            commandBarButton.PasteFace();
                        }
                        commandBarButton.OnAction = PluginConfig.TheInstance.OnAction;
                        commandBarButton.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)commandBarButton).Click += m_Controller.Click;
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, commandBarButton);
                        break;
                    case ActionTypes.IconText:

                        CommandBarButton button = (CommandBarButton) FindControl(action.Command, commandBarPopup.Controls);
                        if (button == null)
                            button =
                                (CommandBarButton)
                                commandBarPopup.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value,
                                                            Missing.Value, Missing.Value);
                        button.Style = MsoButtonStyle.msoButtonIconAndCaption;
                        button.Tag = action.Command;
                        button.Caption = action.Title;
                        if (ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName) != null)
                        {
                            Clipboard.SetDataObject(ImageHelper.LoadImageFromResurce(PluginConfig.TheInstance.AddinType, action.ImageName));
                            button.PasteFace();
                        }
                        button.OnAction = PluginConfig.TheInstance.OnAction;
                        button.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)button).Click += m_Controller.Click;
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, button);
                        break;
                    case ActionTypes.Default:
                        CommandBarButton defaultButton = (CommandBarButton) FindControl(action.Command, commandBarPopup.Controls);
                        if (defaultButton == null)
                            defaultButton =
                                (CommandBarButton)
                                commandBarPopup.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value,
                                                            Missing.Value, Missing.Value);
                        defaultButton.Style = MsoButtonStyle.msoButtonCaption;
                        defaultButton.Tag = action.Command;
                        defaultButton.Caption = action.Title;
                        defaultButton.OnAction = PluginConfig.TheInstance.OnAction;
                        defaultButton.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)defaultButton).Click += m_Controller.Click;
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, defaultButton);
                        break;
                    case ActionTypes.ComboBox:
                        // The look-up and the one-time filling of the list items work as they do
                        // on the top-level bar.
                        CommandBarComboBox comboBox = (CommandBarComboBox) FindControl(action.Command, commandBarPopup.Controls);
                        if (comboBox == null)
                        {
                            comboBox =
                                (CommandBarComboBox)
                                commandBarPopup.Controls.Add(MsoControlType.msoControlDropdown, Missing.Value, Missing.Value,
                                                            Missing.Value, Missing.Value);
                            foreach(Action subAction in action.SubActions)
                                comboBox.AddItem(subAction.Title, action.SubActions.IndexOf(subAction) + 1);
                        }
                        comboBox.Style = MsoComboStyle.msoComboLabel;
                        comboBox.Tag = action.Command;
                        comboBox.Caption = action.Title;
                        comboBox.BeginGroup = action.BeginGroup;
                        ((_CommandBarComboBoxEvents_Event)comboBox).Change += m_Controller.Change;
                        comboBox.DropDownWidth = 150;
                        comboBox.Width = 250;
                        break;
                    // Checked entries are built here as plain caption buttons; nothing in this
                    // method sets a pressed state, and their clicks reach the controller like any
                    // other button's.
                    case ActionTypes.Checked:
                        CommandBarButton checkedButton = (CommandBarButton) FindControl(action.Command, commandBarPopup.Controls);
                        if (checkedButton == null)
                            checkedButton =
                                (CommandBarButton)
                                commandBarPopup.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value,
                                                            Missing.Value, Missing.Value);
                        checkedButton.Style = MsoButtonStyle.msoButtonCaption;
                        checkedButton.Tag = action.Command;
                        checkedButton.Caption = action.Title;
                        checkedButton.OnAction = PluginConfig.TheInstance.OnAction;
                        checkedButton.BeginGroup = action.BeginGroup;
                        ((_CommandBarButtonEvents_Event)checkedButton).Click += m_Controller.Click;
                        if (!buttons.ContainsKey(action.Command))
                            buttons.Add(action.Command, checkedButton);
                        break;
                    case ActionTypes.Empty:
                        CreateEndGroup(commandBarPopup, action);
                        break;
                }
                if (action.EndGroup)
                    CreateEndGroup(commandBarPopup, action);
            }
        }

        /// <summary>
        /// Marks a group edge with an invisible caption button tagged with the command plus
        /// "Empty", so "App.Report.Print" gives "App.Report.PrintEmpty". BeginGroup is set on it,
        /// and the tag lets a rebuild find and reuse the same marker instead of adding another one.
        /// </summary>
        private static void CreateEndGroup(CommandBar commandBar, Action action)
        {
            CommandBarButton sep = (CommandBarButton) FindControl(action.Command + "Empty", commandBar.Controls);
            if (sep == null)
                sep =
                    (CommandBarButton)
                    commandBar.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value, Missing.Value,
                                           Missing.Value);
            sep.Style = MsoButtonStyle.msoButtonCaption;
            sep.Tag = action.Command + "Empty";
            sep.BeginGroup = true;
            sep.Visible = false;
        }

        /// <summary>
        /// Pop-up version of the bar method above; the look-up by tag is limited to this pop-up's
        /// own controls.
        /// </summary>
        private static void CreateEndGroup(CommandBarPopup commandBarPopup, Action action)
        {
            CommandBarButton sep = (CommandBarButton) FindControl(action.Command + "Empty", commandBarPopup.Controls);
            if (sep == null)
                sep =
                    (CommandBarButton)
                    commandBarPopup.Controls.Add(MsoControlType.msoControlButton, Missing.Value, Missing.Value,
                                                Missing.Value, Missing.Value);
            sep.Style = MsoButtonStyle.msoButtonCaption;
            sep.Tag = action.Command + "Empty";
            sep.BeginGroup = true;
            sep.Visible = false;
        }
    }
}
