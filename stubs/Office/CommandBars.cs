// Stand-in for the Office core primary interop assembly (office.dll, namespace Microsoft.Office.Core):
// the command bars of an Office host (here the Word stand-in), with only the members the callers
// use. Bars and their controls are kept in memory: controls are added, found, changed and deleted;
// a button's Click and a combo box's Change are raised by Execute, as the host does when the user
// clicks or picks an item. PasteFace keeps the picture that the clipboard holds as the button face.
// Nothing is drawn: there is no Office window.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Microsoft.Office.Core
{
    public enum MsoBarPosition { msoBarLeft, msoBarTop, msoBarRight, msoBarBottom, msoBarFloating, msoBarPopup, msoBarMenuBar }

    public enum MsoControlType { msoControlCustom, msoControlButton, msoControlEdit, msoControlDropdown, msoControlComboBox, msoControlPopup = 10 }

    public enum MsoButtonStyle { msoButtonAutomatic, msoButtonIcon, msoButtonCaption, msoButtonIconAndCaption }

    public enum MsoButtonState { msoButtonUp, msoButtonDown = -1, msoButtonMixed = 2 }

    public enum MsoComboStyle { msoComboNormal, msoComboLabel }

    public delegate void _CommandBarButtonEvents_ClickEventHandler(CommandBarButton Ctrl, ref bool CancelDefault);

    public delegate void _CommandBarComboBoxEvents_ChangeEventHandler(CommandBarComboBox Ctrl);

    public interface _CommandBarButtonEvents_Event
    {
        event _CommandBarButtonEvents_ClickEventHandler Click;
    }

    public interface _CommandBarComboBoxEvents_Event
    {
        event _CommandBarComboBoxEvents_ChangeEventHandler Change;
    }

    /// <summary>The host's bars, found by enumeration; Add makes a new one.</summary>
    public class CommandBars : IEnumerable
    {
        private readonly List<CommandBar> _bars = new List<CommandBar>();

        public int Count => _bars.Count;

        public CommandBar Add(object Name = null, object Position = null, object MenuBar = null, object Temporary = null)
        {
            var bar = new CommandBar(this)
            {
                Name = Name is string name ? name : "Custom " + (_bars.Count + 1),
                Position = Position is MsoBarPosition position ? position : MsoBarPosition.msoBarFloating
            };
            _bars.Add(bar);
            return bar;
        }

        internal void Remove(CommandBar bar) => _bars.Remove(bar);

        public IEnumerator GetEnumerator() => _bars.ToList().GetEnumerator();
    }

    public class CommandBar
    {
        private readonly CommandBars _owner;

        internal CommandBar(CommandBars owner)
        {
            _owner = owner;
        }

        public string Name { get; set; }
        public bool Visible { get; set; }
        public MsoBarPosition Position { get; set; }
        public CommandBarControls Controls { get; } = new CommandBarControls();
        public void Delete() => _owner.Remove(this);
    }

    public class CommandBarControls : IEnumerable
    {
        private readonly List<CommandBarControl> _controls = new List<CommandBarControl>();

        public int Count => _controls.Count;

        /// <summary>Adds a control of the given type: a popup, a combo box (drop-down or combo) or a button; Before is its 1-based place.</summary>
        public CommandBarControl Add(object Type = null, object Id = null, object Parameter = null, object Before = null, object Temporary = null)
        {
            var type = Type is MsoControlType t ? t : MsoControlType.msoControlButton;
            CommandBarControl control;
            switch (type)
            {
                case MsoControlType.msoControlPopup:
                    control = new CommandBarPopup();
                    break;
                case MsoControlType.msoControlDropdown:
                case MsoControlType.msoControlComboBox:
                    control = new CommandBarComboBox();
                    break;
                default:
                    control = new CommandBarButton();
                    break;
            }
            control.Type = type;
            if (Before is int before && before >= 1 && before <= _controls.Count)
                _controls.Insert(before - 1, control);
            else
                _controls.Add(control);
            return control;
        }

        public IEnumerator GetEnumerator() => _controls.ToList().GetEnumerator();
    }

    public class CommandBarControl
    {
        public MsoControlType Type { get; internal set; }
        public string Caption { get; set; } = "";
        public string Tag { get; set; } = "";
        public string TooltipText { get; set; } = "";
        public string OnAction { get; set; } = "";
        public bool BeginGroup { get; set; }
        public bool Visible { get; set; } = true;
        public int Width { get; set; }
    }

    public class CommandBarPopup : CommandBarControl
    {
        public CommandBarControls Controls { get; } = new CommandBarControls();
    }

    public class CommandBarButton : CommandBarControl, _CommandBarButtonEvents_Event
    {
        public event _CommandBarButtonEvents_ClickEventHandler Click;

        public MsoButtonStyle Style { get; set; }
        public MsoButtonState State { get; set; }

        /// <summary>The picture taken from the clipboard by the last PasteFace.</summary>
        public Image Face { get; private set; }

        public void PasteFace()
        {
            Face = System.Windows.Forms.Clipboard.GetImage();
        }

        /// <summary>Clicks the button, as the user does: raises Click and tells whether a handler cancelled the default action.</summary>
        public bool Execute()
        {
            bool cancel = false;
            Click?.Invoke(this, ref cancel);
            return cancel;
        }
    }

    public class CommandBarComboBox : CommandBarControl, _CommandBarComboBoxEvents_Event
    {
        private readonly List<string> _items = new List<string>();

        public event _CommandBarComboBoxEvents_ChangeEventHandler Change;

        public MsoComboStyle Style { get; set; }
        public int DropDownWidth { get; set; }

        /// <summary>The text shown: the picked item.</summary>
        public string Text { get; set; } = "";

        public void AddItem(string Text, object Index = null)
        {
            if (Index is int index && index >= 1 && index <= _items.Count)
                _items.Insert(index - 1, Text);
            else
                _items.Add(Text);
        }

        /// <summary>Picks the item at the 1-based index, as the user does, and raises Change.</summary>
        public void Execute(int Index)
        {
            Text = _items[Index - 1];
            Change?.Invoke(this);
        }
    }
}
