/*
 * Describes a toolbar or menu entry as an attribute, and builds a tree of such entries by
 * reflection. A class marked with Action becomes a menu, and each of its instance fields marked
 * with Action becomes a child entry. A field whose type, or one of its base types, is marked
 * becomes a nested menu built by the same recursion. Each child's Command is the dotted path of
 * its parents' commands, and leaf commands are also gathered upper-cased into a shared list.
 * ToolBarHelper walks the resulting tree to create the Office controls.
 */
using System;
using System.Collections;
using System.Reflection;

namespace OBVEVO.Reports.CS.ReportLib.OfficeAddin
{
    [AttributeUsage(AttributeTargets.All)]
    public class Action : System.Attribute
    {
        private bool _beginGroup;
        private bool _endGroup;

        /// <summary>
        /// Typed copy of SubActions for the recursive toolbar builder; ToArray throws if any
        /// element of the list is not an Action.
        /// </summary>
        public Action[] PrSubAction
        {
            get
            {
                return (Action[]) SubActions.ToArray(typeof (Action));
            }
        }

        private string _command = string.Empty;
        private string _title = string.Empty;
        private string _imageName = string.Empty;

        /// <summary>
        /// Public field, so an attribute usage can set it by name; unless it is set, the entry
        /// becomes a caption-only button.
        /// </summary>
        public ActionTypes ActionType = ActionTypes.Default;
        /// <summary>
        /// Activator fills this with child entries in the order reflection returns the fields;
        /// ComboBox actions also read it to fill their list items.
        /// </summary>
        public ArrayList SubActions = new ArrayList();

        public Action(string title)
        {
            Title = title;
        }

        public Action(string title, bool beginGroup)
        {
            Title = title;
            BeginGroup = beginGroup;
        }

        public Action(string title, string command)
        {
            Title = title;
            Command = command;
        }

        public Action(string title, string command, bool beginGroup, bool endGroup, ActionTypes actionType)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
            ActionType = actionType;
        }

        public Action(string title, string command, ActionTypes actionType)
        {
            Title = title;
            Command = command;
            ActionType = actionType;
        }

        public Action(string title, string command, bool beginGroup, bool endGroup, ActionTypes actionType, string imageName)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
            ImageName = imageName;
            ActionType = actionType;
        }

        public override string ToString()
        {
            return Title;
        }

        public string Command
        {
            get
            {
                return _command;
            }
            set
            {
                _command = value;
            }
        }

        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
            }
        }

        public string ImageName
        {
            get
            {
                return _imageName;
            }
            set
            {
                _imageName = value;
            }
        }

        public bool BeginGroup
        {
            get
            {
                return _beginGroup;
            }
            set
            {
                _beginGroup = value;
            }
        }

        public bool EndGroup
        {
            get
            {
                return _endGroup;
            }
            set
            {
                _endGroup = value;
            }
        }

        /// <summary>
        /// Returns null when the type carries no Action attribute. Example with prefix "App": the
        /// class command "Report" becomes "App.Report" and the type is forced to Menu. A field
        /// marked Action with an empty command and an ElementAttribute named "Print" becomes
        /// "App.Report.Print", and "APP.REPORT.PRINT" is added to allActions once.
        /// </summary>
        public static Action Activator(Type type, string prefix, ArrayList allActions)
        {
            Action result = null;
            // Public and private instance fields are both scanned, so a marked private field still
            // yields an entry.
            FieldInfo[] fileds = type.GetFields(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
            foreach (System.Attribute customAttr in type.GetCustomAttributes(typeof(Action), true))
            {
                if (customAttr is Action)
                {
                    result = (Action) customAttr;
                    // The parent prefix and this command are joined with a dot, and the result is
                    // stored back on the attribute object that reflection returned.
                    result.Command = prefix + "." + result.Command;
                    result.ActionType = ActionTypes.Menu;
                }
            }
            if (result == null)
                return null;
            foreach (FieldInfo field in fileds)
            {
                ElementAttribute eAttribute = null;
                Action subAction = null;
                object[] attrs = field.GetCustomAttributes(typeof(ElementAttribute), true);
                if (attrs.Length != 0)
                {
                    eAttribute = (ElementAttribute) attrs[0];
                }
                attrs = field.GetCustomAttributes(typeof(Action), true);
                if (attrs.Length != 0)
                {
                    subAction = (Action) attrs[0];
                }

                if (subAction != null)
                {
                    // The element name fills in only an empty command; a command given in the
                    // attribute is kept.
                    if (eAttribute != null && subAction.Command == "")
                        subAction.Command = eAttribute.Name;
                    subAction.Command = result.Command + "." + subAction.Command;
                    result.SubActions.Add(subAction);
                    // Only leaf commands are recorded here, upper-cased, and duplicates are
                    // skipped; menu commands never reach allActions.
                    if (!allActions.Contains(subAction.Command.ToUpper()))
                        allActions.Add(subAction.Command.ToUpper());
                }
                else
                {
                    // A field without its own Action attribute counts as a nested menu if its
                    // declared type or any base type is marked. The first marked type up the chain
                    // is used, and the search stops there.
                    for (Type subType = field.FieldType; subType != null; subType = subType.BaseType)
                    {
                        if (subType.GetCustomAttributes(typeof (Action), true).Length != 0)
                        {
                            result.SubActions.Add(Activator(subType, result.Command, allActions));
                            break;
                        }
                    }
                }
            }
            return result;
        }
    }
}
