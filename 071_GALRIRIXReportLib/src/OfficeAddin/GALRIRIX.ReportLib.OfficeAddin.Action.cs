using System;
using System.Collections;
using System.Reflection;

namespace GALRIRIX.ReportLib.OfficeAddin
{
    /// <summary>
    /// This class represents an action of the plug-ins.
    /// </summary>
    [AttributeUsage(AttributeTargets.All)]
    public class Action : Attribute
    {
        private string _command = string.Empty;
        private string _title = string.Empty;
        private bool _beginGroup = false;
        private bool _endGroup = false;
        private string _imageName = string.Empty;

        /// <summary>
        /// Returns a snapshot copy of SubActions as a typed array.
        /// </summary>
        public Action[] PrSubAction { get { return (Action[])SubActions.ToArray(typeof(Action)); } }
        /// <summary>
        /// Action type. Defines the action control type.
        /// </summary>
        public ActionTypes ActionType = ActionTypes.Default;

        public ArrayList SubActions = new ArrayList();

        /// <summary>
        /// This constructor creates and new instance of the Action class.
        /// </summary>
        /// <param name="title">Title for the current action.</param>
        public Action(string title)
        {
            Title = title;
        }

        public Action(string title, bool beginGroup)
        {
            Title = title;
            BeginGroup = beginGroup;
        }
        
        public Action(string title, bool beginGroup, bool endGroup)
        {
            Title = title;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
        }

        public Action(string title, string command)
        {
            Title = title;
            Command = command;
        }

        public Action(string title, string command, bool beginGroup)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
        }

        public Action(string title, string command, bool beginGroup, bool endGroup)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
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

        public Action(string title, string command, bool beginGroup, bool endGroup, string imageName)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
            ImageName = imageName;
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

        public Action(string title, string command, bool beginGroup, bool endGroup, Action[] subActions)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
            if (subActions != null)
                SubActions.AddRange(subActions);
        }

        public Action(string title, string command, bool beginGroup, bool endGroup, Action[] subActions, string imageName)
        {
            Title = title;
            Command = command;
            BeginGroup = beginGroup;
            EndGroup = endGroup;
            ImageName = imageName;
            if (subActions != null)
            {
                SubActions.AddRange(subActions);
                // Supplying sub-actions turns the item into a menu. The other constructors with
                // subActions leave ActionType unchanged.
                ActionType = ActionTypes.Menu;
            }
        }
        
        public static Action NewSeparator(string name)
        {
            // A separator uses its name both as title and command, with ActionTypes.Empty.
            return new Action(name, name, false, false, ActionTypes.Empty);
        }
        
        public override string ToString()
        {
            return Title;
        }

        /// <summary>
        /// Gets or sets the command string for the current action.
        /// </summary>
        public string Command
        {
            get { return _command; }
            set { _command = value; }
        }

        /// <summary>
        /// Gets or sets the title of the current action.
        /// </summary>
        public string Title
        {
            get { return _title; }
            set { _title = value; }
        }

        /// <summary>
        /// Gets or sets the name of the image associated with current action. 
        /// </summary>
        public string ImageName
        {
            get { return _imageName; }
            set { _imageName = value; }
        }

        /// <summary>
        /// Gets or sets the value indicating whether there is a separator before the current action item.
        /// </summary>
        public bool BeginGroup
        {
            get { return _beginGroup; }
            set { _beginGroup = value; }
        }

        /// <summary>
        /// Gets or sets the value indicating whether there is a separator after the current action item.
        /// </summary>
        public bool EndGroup
        {
            get { return _endGroup; }
            set { _endGroup = value; }
        }

        /// <summary>
        /// Демонстрация того как можно взять все комманды из файла и использовать их
        /// для генерации структуры комманд для приложения. С остальными типами сбора
        /// все аналогично
        /// </summary>
        /// <param name="type">Класс из которого собирается</param>
        /// <param name="prefix">Префикс</param>
        /// <param name="allActions">Массив всех генерируемый комманд</param>
        /// <returns>Объект комманды</returns>
        public static Action Activator(Type type, string prefix, ArrayList allActions )
        {
			Action ret = null;
			// If several Action attributes are present, the last one wins. The attribute instance
			// is mutated, so the command prefix is prepended again on every call for the same
			// type.
			foreach (Attribute a in type.GetCustomAttributes(typeof(Action), true))
			{
				if (a is Action)
				{
					ret = (Action)a;
					ret.Command = prefix + '.' + ret.Command;
					ret.ActionType = ActionTypes.Menu;
				}
			}
            if (ret == null)
                return null;

			// Walks public and non-public instance fields. A field with an Action attribute
			// becomes a leaf. Otherwise its type's base chain is searched for an Action attribute,
			// which becomes a submenu.
			foreach (FieldInfo field in type.GetFields(BindingFlags.Public | BindingFlags.Instance | BindingFlags.NonPublic))
			{
                ElementAttribute ea = null;
                Action act       = null;
                object[] objs = field.GetCustomAttributes( typeof(ElementAttribute), true );
                if (objs.Length != 0)
                    ea = (ElementAttribute)objs[0];
                objs = field.GetCustomAttributes( typeof(Action), true );
                if (objs.Length != 0)
                    act = (Action)objs[0];
                
                if( act != null )
                {
                    // A leaf with no command takes its name from the ElementAttribute. Full
                    // commands are dotted paths, for example "prefix.Type.Field".
                    if( ea != null && act.Command == string.Empty )
                        act.Command = ea.Name;
                    act.Command = ret.Command + "." + act.Command;
                    ret.SubActions.Add( act );
                    // Commands are collected uppercased and without duplicates.
                    if (!allActions.Contains(act.Command.ToUpper()))
                        allActions.Add(act.Command.ToUpper());
                }
                else
                {
                    for ( Type c = field.FieldType; c != null; c = c.BaseType )
                    {
                        Object[] classAttrs = c.GetCustomAttributes(typeof(Action), true);
                        if( classAttrs.Length != 0 )
                        {
                            // Recursion uses the parent's full command as prefix. The recursion
                            // has no guard against cyclic type references.
                            ret.SubActions.Add(Activator(c, ret.Command, allActions));
                            break;
                        }
                    }
                }
			}

            return ret;
        }

    }
}
